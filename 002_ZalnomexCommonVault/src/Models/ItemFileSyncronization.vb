' Pairs two Vault property definitions with a direction, item-to-file by default, forming one
' synchronization mapping.
Namespace Models
Public Class ItemFileSyncronization


    Public Property PropertyDefinition1 As Autodesk.Connectivity.WebServices.PropDef

    Public Property PropertyDefinition2 As Autodesk.Connectivity.WebServices.PropDef

    Public Property Direction As Enums.ItemFileSynchronizationDirection = Enums.ItemFileSynchronizationDirection.ItemToFile
End Class
End Namespace
