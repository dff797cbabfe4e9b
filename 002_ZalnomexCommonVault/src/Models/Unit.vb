' Wraps a Vault unit of measure, copying its UnitName into Name at construction for display.
Namespace Models
    Public Class Unit
        Public Property Name As String
        Public Property Unit As Autodesk.Connectivity.WebServices.UnitOfMeasure

        Sub New(unit As Autodesk.Connectivity.WebServices.UnitOfMeasure)
            Me.Unit = unit
            Me.Name = unit.UnitName
        End Sub
    End Class
End Namespace
