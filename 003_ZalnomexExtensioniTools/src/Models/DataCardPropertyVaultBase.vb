Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Utils

Namespace Models
    ''' <summary>
    ''' Base of the data card fields that show one vault property. Name is the field's type key
    ''' (e.g. "VaultTexBox"), DisplayName the property's display name.
    ''' </summary>
    Public MustInherit Class DataCardPropertyVaultBase
        Inherits DataCardPropertyBase

        Public Property PropertyDefinition As PropDef

#Region "Constructors"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The definition is looked up in the vault by display name (or system name); an unknown
        ''' name throws.
        ''' </summary>
        Public Sub New(propertyDefintionDisplayName As String, name As String)
            Me.New(propertyDefintionDisplayName.ToPropertyDefinition(), name)
        End Sub

        Public Sub New(propertyDefintion As PropDef, name As String)
            Me.Name = name
            Me.DisplayName = propertyDefintion.DispName
            Me.PropertyDefinition = propertyDefintion
        End Sub
#End Region

    End Class
End Namespace
