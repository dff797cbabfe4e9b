' Wraps a single Vault property definition and has no other state.
Imports Autodesk.Connectivity.WebServices

Namespace Models
Public Class MergePdfSorter

	Public Property PropertyDefinition As PropDef

End Class
End Namespace
