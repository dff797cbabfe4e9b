' Represents an assembly drawing in a bill of materials. All Vault data handling is inherited from
' the shared base, and this class adds only constructors.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Models
    Public Class BillOfMaterialDrawing
        Inherits BillOfMaterialDrawingParentBase
        Public Sub New(drawing As FileIteration)
            MyBase.New(drawing)
        End Sub

        Public Sub New(drawing As File)
            MyBase.New(drawing)
        End Sub
    End Class
End Namespace
