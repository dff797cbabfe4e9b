' Represents the top assembly of a bill of materials as a Vault file, with all behaviour inherited
' from the shared base class.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Models
    Public Class BillOfMaterialParent
        Inherits BillOfMaterialDrawingParentBase
        Public Sub New(drawing As FileIteration)
            MyBase.New(drawing)
        End Sub

        Public Sub New(drawing As File)
            MyBase.New(drawing)
        End Sub
    End Class
End Namespace
