' Vault combo-box data card property. It registers with the type key "VaultComboBox" from a
' display name or a property definition, and it adds a binding order.
Namespace Models

    Public Class DataCardPropertyVaultComboBox
        Inherits Models.DataCardPropertyVaultBase

#Region "Properties"

        ''' <summary>
        ''' Holds -1 until a caller assigns another order.
        ''' </summary>
        Public Property BindingOrder As Integer = -1

#End Region

#Region "Constructors"

        Public Sub New()

        End Sub

        Public Sub New(propertyDefintionDisplayName As String)

            MyBase.New(propertyDefintionDisplayName, "VaultComboBox")

        End Sub

        Public Sub New(propertyDefintion As Autodesk.Connectivity.WebServices.PropDef)

            MyBase.New(propertyDefintion, "VaultComboBox")

        End Sub

#End Region

    End Class

End Namespace
