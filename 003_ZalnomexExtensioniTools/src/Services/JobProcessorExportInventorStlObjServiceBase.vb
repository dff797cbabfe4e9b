' Shared base for mesh exports that run through an Inventor translator add-in. Options starts from
' the base options, adds the mesh settings from the job configuration once, and caches the result.
' Setting Options replaces both this cache and the base value. Translate calls SaveCopy, which
' runs the translator and records the output files, and then uploads each recorded file.
Imports System.IO
Imports Zalnomex.Extension
Imports Zalnomex.Common.Vault.Models
Imports Inventor
Imports Zalnomex.Common.Resources
Imports Zalnomex.Common.Vault.Services

Namespace Services

  Public Class JobProcessorExportInventorStlObjServiceBase
    Inherits JobProcessorExportInventorModelServiceBase

    Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorStlObjBase
      Get
        Return CType(MyBase.JobConfiguration, JobProcessorExportInventorStlObjBase)
      End Get
    End Property

    Private WithEvents _options As NameValueMap

    Public Overrides Property Options() As NameValueMap
      Get
        ' The map is built on the first read only, so later configuration changes are not applied
        ' unless Options is set.
        If _options Is Nothing Then
          _options = MyBase.Options
          _options.Value("ExportUnits") = JobConfiguration.ExportUnits
          _options.Value("ExportFileStructure") = JobConfiguration.ExportFileStructure
          _options.Value("Resolution") = JobConfiguration.Resolution
          _options.Value("SurfaceDeviation") = JobConfiguration.SurfaceDeviation
          _options.Value("NormalDeviation") = JobConfiguration.NormalDeviation
          _options.Value("MaxEdgeLength") = JobConfiguration.MaxEdgeLength
          _options.Value("AspectRatio") = JobConfiguration.AspectRatio
        End If
        Return _options
      End Get
      Set(value As NameValueMap)
        MyBase.Options = value
        _options = value
      End Set
    End Property

    Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document, activeModelStateName As String)
      MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
    End Sub

    Public Overrides Sub SaveCopy()
      TranslatorAddIn.SaveCopyAs(InventorDocument, Context, Options, DataMedium)
      Dim files = Directory.GetFiles(Path.GetDirectoryName(DataMedium.FileName))
      ' Every file in the output folder counts, not only this export's files. With one file or
      ' none, only the expected target name is recorded.
      If files.Count > 1 Then
        TargetFileFullNames.AddRange(files)
      Else
        TargetFileFullNames.Add(TargetFileFullName)
      End If
    End Sub

    Public Overrides Sub Translate()
      SaveCopy()

      ' TargetFileFullNames is filled by the SaveCopy call above, so the upload must come after
      ' it.
      For Each file In TargetFileFullNames
        Me.Upload(file, JobConfiguration)
      Next
    End Sub

  End Class

End Namespace
