' Exports Inventor model geometry to DWG: the job configuration decides which of solids, surfaces
' and sketches are written and which DWG version is targeted, layered on top of the base option
' map.
Imports Zalnomex.Common.Vault.Models

Namespace Services

	Public Class JobProcessorExportInventorDwg3dService
		Inherits JobProcessorExportInventorModelServiceBase

#Region "Properties"

		Public Shadows ReadOnly Property JobConfiguration() As JobProcessorExportInventorDwg3d
			Get
				Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorDwg3d)
			End Get
		End Property

		Private Shadows Property _options As Inventor.NameValueMap

		Public Overrides Property Options() As Inventor.NameValueMap
			Get
				' Filled once and cached; setting Nothing through the setter makes the next read
				' rebuild it.
				If (_options Is Nothing) Then
					_options = MyBase.Options

					_options.Value("Solid") = JobConfiguration.ExportSolids
					_options.Value("Surface") = JobConfiguration.ExportSurfaces
					_options.Value("Sketch") = JobConfiguration.ExportSketches
					' ChangeType with the value's own TypeCode hands the map a plain value; for an
					' enum this is its underlying integer rather than the enum object.
					_options.Value("DwgVersion") = Convert.ChangeType(JobConfiguration.DwgVersion, JobConfiguration.DwgVersion.GetTypeCode())
				End If

				Return _options
			End Get
			Set(ByVal Value As Inventor.NameValueMap)
				_options = Value
			End Set
		End Property

		Public Overrides ReadOnly Property TranslatorAddInId As String
			Get
				Return "{C24E3AC2-122E-11D5-8E91-0010B541CD80}"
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
