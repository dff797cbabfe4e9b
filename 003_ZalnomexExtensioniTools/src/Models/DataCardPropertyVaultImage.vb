' Vault image data card property. It uses the type key "VaultImage" and keeps its own size.
Namespace Models

    Public Class DataCardPropertyVaultImage
        Inherits Models.DataCardPropertyVaultBase

#Region "Properties"

        ''' <summary>
        ''' Height and Width both start at 200 unless they are assigned.
        ''' </summary>
        Public Property Height As Integer = 200

        Public Property Width As Integer = 200

#End Region

#Region "Constructors"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Both parameterised constructors pass the same type key, so the two ways of creating it
        ''' differ only in the identifying argument.
        ''' </summary>
        Public Sub New(propertyDefintionDisplayName As String)

            MyBase.New(propertyDefintionDisplayName, "VaultImage")

        End Sub

        Public Sub New(propertyDefintion As Autodesk.Connectivity.WebServices.PropDef)

            MyBase.New(propertyDefintion, "VaultImage")

        End Sub

#End Region

    End Class

End Namespace
