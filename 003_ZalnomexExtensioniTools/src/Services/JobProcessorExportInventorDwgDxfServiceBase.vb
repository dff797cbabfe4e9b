' Shared base for Inventor DWG and DXF exports, both driven by an export configuration text stored
' in the job. Options writes that text to a temporary .ini file and points the translator at it.
' SaveCopy runs the translator, then moves each produced file to the target location and records
' it in TargetFileFullNames. Translate uploads those files one by one.
Imports System.IO
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Zalnomex.Common
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports VaultMarshal = Autodesk.Connectivity.WebServices.Marshal

Namespace Services

	Public MustInherit Class JobProcessorExportInventorDwgDxfServiceBase
		Inherits JobProcessorExportInventorServiceBase

#Region "Properties"

		Public Shadows ReadOnly Property JobConfiguration() As JobProcessorExportInventorDwgDxfBase
			Get
				Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorDwgDxfBase)
			End Get
		End Property

		Private Shadows Property _options As Inventor.NameValueMap

		Public Overrides Property Options() As Inventor.NameValueMap
			Get
				If (_options Is Nothing) Then
					_options = MyBase.Options

					' An empty or missing configuration stops the job here, before any file is
					' written.
					If String.IsNullOrEmpty(JobConfiguration.Configuration) Then
						Throw New Exception("Export configuration missing")
					End If

					' The .ini is named after the full target file name, so target part.dwg gives
					' part.dwg.ini; it is written as UTF-8 without a byte order mark.
					Dim confFile = Path.Combine(FileService.CreateTempDir(False), String.Format("{0}.ini", Path.GetFileName(TargetFileFullName)))
					Dim utf8Encoder As System.Text.Encoding = New System.Text.UTF8Encoding(False)

					IO.File.WriteAllText(confFile, JobConfiguration.Configuration, utf8Encoder)

					_options.Value("Export_Acad_IniFile") = confFile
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

#Region "Methods"

		Public Overrides Sub SaveCopy()
			TranslatorAddIn.SaveCopyAs(InventorDocument, Context, Options, DataMedium)

			' Counts every file in the folder of DataMedium.FileName, so anything else in that
			' folder is moved and numbered too; an empty folder makes First() throw.
			Dim targetDirFiles = System.IO.Directory.GetFiles(Path.GetDirectoryName(DataMedium.FileName))

			If (targetDirFiles.Count() > 1) Then
				For index As Integer = 0 To targetDirFiles.Count - 1
					Dim fileExt As String = System.IO.Path.GetExtension(TargetFileFullName)
					Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(TargetFileFullName)
					Dim subExt As String = Path.GetExtension(fileName)

					fileName = Path.GetFileNameWithoutExtension(fileName)
					' Files are numbered in the order GetFiles returns them: target
					' C:\out\part.dwg gives part_1.dwg and part_2.dwg, while a double extension
					' such as part.a.dwg is kept, giving part_1.a.dwg.
					fileName = String.Format("{0}_{1}{2}{3}", fileName, index + 1, subExt, fileExt)
					fileName = Path.Combine(Path.GetDirectoryName(TargetFileFullName), fileName)

					FileService.MoveFile(targetDirFiles(index), fileName, False)
					Me.TargetFileFullNames.Add(fileName)
				Next
			Else
				FileService.MoveFile(targetDirFiles.First(), TargetFileFullName, False)
				Me.TargetFileFullNames.Add(TargetFileFullName)
			End If
		End Sub

		Public Overrides Sub Translate()
			Me.SaveCopy()

			For Each file In Me.TargetFileFullNames
				Upload(file, JobConfiguration)
			Next
		End Sub

#End Region

	End Class

End Namespace
