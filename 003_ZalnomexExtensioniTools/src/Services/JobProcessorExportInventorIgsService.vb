' Exports Inventor models to IGES: the configured geometry type name becomes the numeric
' GeometryType option. That option is added to the base option map and used with the translator
' add-in id this class returns.
Imports Zalnomex.Common.Vault.Models

Namespace Services

	Public Class JobProcessorExportInventorIgsService
		Inherits JobProcessorExportInventorModelServiceBase

#Region "Properties"

		Public Shadows ReadOnly Property JobConfiguration() As JobProcessorExportInventorIgs
			Get
				Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorIgs)
			End Get
		End Property

		Private Shadows Property _options As Inventor.NameValueMap

		Public Overrides Property Options() As Inventor.NameValueMap
			Get
				' Built on first read and cached until the setter replaces it.
				If (_options Is Nothing) Then
					_options = MyBase.Options

					' Surfaces, Solids and Wireframe map to 0, 1 and 2; any other name, including
					' Nothing, falls to 1, the same as Solids.
					Select Case JobConfiguration.GeometryType
						Case "Surfaces"
							_options.Value("GeometryType") = 0
						Case "Solids"
							_options.Value("GeometryType") = 1
						Case "Wireframe"
							_options.Value("GeometryType") = 2
						Case Else
							_options.Value("GeometryType") = 1
					End Select
				End If

				Return _options
			End Get
			Set(ByVal Value As Inventor.NameValueMap)
				_options = Value
			End Set
		End Property

		Public Overrides ReadOnly Property TranslatorAddInId As String
			Get
				Return "{90AF7F44-0C01-11D5-8E83-0010B541CD80}"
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
