' Publishes Inventor documents as DWF or DWFX: the attachment type picks the translator add-in id,
' and Options extends the base option map with viewer, publish mode and sheet settings.
Imports Zalnomex.Common.Vault.Models

Namespace Services

	Public Class JobProcessorExportInventorDwfService
		Inherits JobProcessorExportInventorServiceBase

#Region "Properties"

		Public Shadows ReadOnly Property JobConfiguration() As JobProcessorExportInventorDwf
			Get
				Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorDwf)
			End Get
		End Property

		Public Overrides ReadOnly Property TranslatorAddInId As String
			Get
				Dim addInId As String

				' DWF and DWFX map to different add-in ids; any other attachment type leaves
				' addInId unset, so Nothing is returned.
				Select Case JobConfiguration.AttachmentType
					Case Common.Vault.Enums.AttachmentType.DWF
						addInId = "{0AC6FD95-2F4D-42CE-8BE0-8AEA580399E4}"
					Case Common.Vault.Enums.AttachmentType.DWFX
						addInId = "{0AC6FD97-2F4D-42CE-8BE0-8AEA580399E4}"
				End Select

				Return addInId
			End Get
		End Property

		Private Shadows Property _options As Inventor.NameValueMap

		Public Overrides Property Options() As Inventor.NameValueMap
			Get
				' Built once and cached; assigning Nothing through the setter makes the next read
				' rebuild it from MyBase.Options.
				If (_options Is Nothing) Then
					_options = MyBase.Options

					_options.Value("Launch_Viewer") = 0

					'publish mode options
					_options.Value("Publish_Mode") = JobConfiguration.PublishMode

					'publish sheets
					If InventorDocument.DocumentType = Inventor.DocumentTypeEnum.kDrawingDocumentObject Then
						_options.Value("Publish_All_Sheets") = JobConfiguration.PublishAllSheets
					End If
				End If

				Return _options
			End Get
			Set(ByVal Value As Inventor.NameValueMap)
				_options = Value
			End Set
		End Property

#End Region

#Region "Constructors"

		Public Sub New(ByVal jobConfiguration As Object, ByVal jobData As JobData, ByVal inventorDocument As Inventor.Document)
			MyBase.New(jobConfiguration, jobData, inventorDocument)
		End Sub

#End Region

	End Class

End Namespace
