' Vault date-picker data card property. Its constructors pass the type key "VaultDatePicker" to
' the base class along with a display name or a property definition.
Namespace Models

    Public Class DataCardPropertyVaultDatePicker
        Inherits Models.DataCardPropertyVaultBase

#Region "Constructors"

        Public Sub New()

        End Sub

        Public Sub New(propertyDefintionDisplayName As String)

            MyBase.New(propertyDefintionDisplayName, "VaultDatePicker")

        End Sub

        Public Sub New(propertyDefintion As Autodesk.Connectivity.WebServices.PropDef)

            MyBase.New(propertyDefintion, "VaultDatePicker")

        End Sub

#End Region

    End Class

End Namespace
