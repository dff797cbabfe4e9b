' Pairs a Vault property definition with the value to assign; both start as Nothing.
Imports Connectivity = Autodesk.Connectivity.WebServices

Namespace Models
Public Class SetProperty

    Public Property PropertyDefinition As Connectivity.PropDef

    Public Property PropertyValue As Object

#Region "Constructors"
    Public Sub New()
    End Sub
#End Region
End Class
End Namespace
