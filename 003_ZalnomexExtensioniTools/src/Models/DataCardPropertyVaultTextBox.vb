' Vault text-box data card property. It is created with the type key "VaultTexBox" from a display
' name or property definition and can be set to span several rows.
Namespace Models

    Public Class DataCardPropertyVaultTextBox
        Inherits DataCardPropertyVaultBase

#Region "Properties"

        ''' <summary>
        ''' Defaults to False, meaning a single row.
        ''' </summary>
        Public Property MultiRow As Boolean

#End Region

#Region "Constructors"

        Public Sub New()

        End Sub

        Public Sub New(propertyDefintionDisplayName As String)

            MyBase.New(propertyDefintionDisplayName, "VaultTexBox")

        End Sub

        Public Sub New(propertyDefintion As Autodesk.Connectivity.WebServices.PropDef)

            MyBase.New(propertyDefintion, "VaultTexBox")

        End Sub

#End Region

    End Class

End Namespace
