' Adsk export job whose SaveCopy comes from the BIM base, writing the document's building
' component to the target file; this class adds only a configuration view cast to
' JobProcessorExportInventorAdsk.
Imports Zalnomex.Common.Vault.Models

Namespace Services

	Public Class JobProcessorExportInventorAdskService
		Inherits JobProcessorExportInventorBimServiceBase

#Region "Properties"

		Public Shadows ReadOnly Property JobConfiguration() As JobProcessorExportInventorAdsk
			Get
				Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorAdsk)
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New(ByVal jobConfiguration As Object, ByVal jobData As JobData, ByVal inventorDocument As Inventor.Document, ByVal activeModelStateName As String)
			MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
		End Sub

#End Region


	End Class

End Namespace
