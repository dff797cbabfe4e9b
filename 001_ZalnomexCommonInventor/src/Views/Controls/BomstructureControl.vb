' Lets the user pick a BOM structure and writes it back to Inventor. Initialize sorts the incoming
' document into a part or an assembly by type cast and keeps the occurrence. It then fills the
' view model with the allowed structures and the previous choice, and CommitValue applies the view
' model's selection to one target.
Imports Zalnomex.Common.Inventor.ViewModels
Imports Inventor

Namespace Views.Controls

    Public Class BomstructureControl
        Implements Interfaces.IInventorControlExtension2

        Friend Document As Global.Inventor.PartDocument
        Friend ComponentOccurence As Global.Inventor.ComponentOccurrence
        Private _assemblyDocument As Global.Inventor.AssemblyDocument

        Public Property ViewModel As BomstructureControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New BomstructureControlViewModel
            DataContext = ViewModel
        End Sub

        Public Sub Initialize(doc As Global.Inventor.Document, componentOccurrence As Global.Inventor.ComponentOccurrence, bomStructures As IEnumerable(Of BOMStructureEnum), previousSelectedBomstructure As BOMStructureEnum, isVirtualComponent As Boolean)
            ' TryCast gives Nothing on a type mismatch, so at most one of Document and
            ' _assemblyDocument is set; any other document type leaves both Nothing.
            Document = TryCast(doc, Global.Inventor.PartDocument)
            _assemblyDocument = TryCast(doc, Global.Inventor.AssemblyDocument)
            ComponentOccurence = componentOccurrence
            ViewModel.Initialize(Me, previousSelectedBomstructure, bomStructures, isVirtualComponent)
        End Sub

        Public Sub CommitValue() Implements Interfaces.IInventorControlExtension2.CommitValue
            ' A virtual-component occurrence wins even when a document was also passed, because
            ' its BOM structure lives on the virtual definition; with no usable target nothing is
            ' written.
            If ComponentOccurence IsNot Nothing AndAlso TypeOf ComponentOccurence.Definition Is VirtualComponentDefinition Then
                DirectCast(ComponentOccurence.Definition, VirtualComponentDefinition).BOMStructure = ViewModel.SelectedBomStructureEnum
            ElseIf Document IsNot Nothing Then
                Document.ComponentDefinition.BOMStructure = ViewModel.SelectedBomStructureEnum
            ElseIf _assemblyDocument IsNot Nothing Then
                _assemblyDocument.ComponentDefinition.BOMStructure = ViewModel.SelectedBomStructureEnum
            End If
        End Sub

    End Class

End Namespace
