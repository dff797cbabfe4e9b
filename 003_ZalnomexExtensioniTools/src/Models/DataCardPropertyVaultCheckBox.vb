' Vault check-box data card property. Its constructors hand the base class the type key
' "VaultCheckBox" along with either a display name or a property definition.
Namespace Models

    Public Class DataCardPropertyVaultCheckBox
        Inherits Models.DataCardPropertyVaultBase

#Region "Constructors"

        ''' <summary>
        ''' Passes no type key to the base class.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(propertyDefintionDisplayName As String)

            MyBase.New(propertyDefintionDisplayName, "VaultCheckBox")

        End Sub

        Public Sub New(propertyDefintion As Autodesk.Connectivity.WebServices.PropDef)

            MyBase.New(propertyDefintion, "VaultCheckBox")

        End Sub

#End Region

    End Class

End Namespace
