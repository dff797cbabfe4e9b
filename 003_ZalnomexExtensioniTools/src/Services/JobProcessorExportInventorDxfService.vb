' DXF export service that supplies only its translator add-in id; options, handling of the output
' files and upload come from JobProcessorExportInventorDwgDxfServiceBase.
Imports Zalnomex.Common.Vault.Models

Namespace Services

	Public Class JobProcessorExportInventorDxfService
		Inherits JobProcessorExportInventorDwgDxfServiceBase

#Region "Properties"

		Public Overrides ReadOnly Property TranslatorAddInId As String
			Get
				Return "{C24E3AC4-122E-11D5-8E91-0010B541CD80}"
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New(ByVal jobConfiguration As Object, ByVal jobData As JobData, ByVal inventorDocument As Inventor.Document)
			MyBase.New(jobConfiguration, jobData, inventorDocument)
		End Sub

#End Region

	End Class

End Namespace
