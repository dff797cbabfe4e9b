' Base for BIM exports whose SaveCopy writes the document's building component straight to
' TargetFileFullName.
Imports Zalnomex.Common.Vault.Models

Namespace Services

	Public MustInherit Class JobProcessorExportInventorBimServiceBase
		Inherits JobProcessorExportInventorModelServiceBase

#Region "Constructors"

		Public Sub New(ByVal jobConfiguration As Object, ByVal jobData As JobData, ByVal inventorDocument As Inventor.Document, ByVal activeModelStateName As String)
			MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
		End Sub

#End Region

#Region "Methods"

		Public Overrides Sub SaveCopy()
			' CObj makes the call late-bound, so a document lacking
			' ComponentDefinition.BIMComponent fails only at run time.
			CObj(InventorDocument).ComponentDefinition.BIMComponent.ExportBuildingComponent(TargetFileFullName)
		End Sub

#End Region

	End Class

End Namespace
