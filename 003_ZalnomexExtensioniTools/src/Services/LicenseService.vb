' Registers the product with the Protect licensing API and reports whether a normal or floating
' license is valid. ReleaseLicense gives back a floating license under the same product name.
Imports Cadcraft.CLS.Code
Imports Cadcraft.CLS

Namespace Services

    Public Class LicenseService

        Public Shared ReadOnly Property ProductName As String
            Get
                Return "ITOOLS_VAULT"
            End Get
        End Property

        Public Shared ReadOnly Property ProductKey As Integer
            Get
                Return 150
            End Get
        End Property

        Public Shared ReadOnly Property ProductDescription As String
            Get
                Return "iTools Vault"
            End Get
        End Property

        Public Shared Function ValidateLicense() As Boolean
            Protect.RegisterProduct(ProductName, ProductKey, ProductDescription, False)
            ' On a first failure the license information is shown, and the second Validate then
            ' reports the state after that dialog.
            Select Case Protect.Validate(ProductName)
                Case ValidResult.LicenseIsNormal, ValidResult.LicenseIsFloating
                    'valid
                Case Else
                    Protect.ShowLicenseInfo()
            End Select
            ' Normal and floating licenses are valid; every other result returns False.
            Select Case Protect.Validate(ProductName)
                Case ValidResult.LicenseIsNormal, ValidResult.LicenseIsFloating
                    Return True
                Case Else
                    Return False
            End Select
        End Function
        ''' <summary>
        ''' Releases the floating license held under ProductName.
        ''' </summary>
        Public Shared Sub ReleaseLicense()

            Protect.ReleaseFloatingLicense(ProductName)

        End Sub
    End Class

End Namespace
