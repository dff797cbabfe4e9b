' DWG export service that supplies only the translator add-in id; option building, moving of the
' output files and upload come from JobProcessorExportInventorDwgDxfServiceBase.
Imports Inventor
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Zalnomex.Common
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports VaultMarshal = Autodesk.Connectivity.WebServices.Marshal

Namespace Services

	Public Class JobProcessorExportInventorDwgService
		Inherits JobProcessorExportInventorDwgDxfServiceBase

#Region "Properties"

		''' <summary>
		''' Returns the same id as JobProcessorExportInventorDwg3dService, so both exports use one
		''' translator with different options.
		''' </summary>
		Public Overrides ReadOnly Property TranslatorAddInId As String
			Get
				Return "{C24E3AC2-122E-11D5-8E91-0010B541CD80}"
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
