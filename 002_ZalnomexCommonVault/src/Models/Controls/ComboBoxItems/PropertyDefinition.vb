' Wraps a Vault PropDef for display in a combo box.
Imports Autodesk.Connectivity.WebServices

Namespace Models.Controls.ComboBoxItems
    Public Class PropertyDefinition
        Public PropertyDefiniton As PropDef
        Public Property DisplayName As String
        Public Sub New(propertyDefiniton As PropDef)
            Me.PropertyDefiniton = propertyDefiniton
            ' Reads DispName once, so a Nothing argument throws.
            Me.DisplayName = propertyDefiniton.DispName
        End Sub
    End Class
End Namespace
