' STL variant of the mesh export. It supplies the translator add-in ID and adds the STL-specific
' settings on top of the shared mesh options.
Imports Zalnomex.Common.Vault.Models
Imports Inventor
Imports Zalnomex.Extension

Namespace Services

  Public Class JobProcessorExportInventorStlService
    Inherits JobProcessorExportInventorStlObjServiceBase

    Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorStl
      Get
        Return CType(MyBase.JobConfiguration, JobProcessorExportInventorStl)
      End Get
    End Property

    Public Overrides ReadOnly Property TranslatorAddInId As String
      Get
        Return "{533E9A98-FC3B-11D4-8E7E-0010B541CD80}"
      End Get
    End Property

    Private WithEvents _options As NameValueMap

    Public Overrides Property Options() As NameValueMap
      Get
        If _options Is Nothing Then
          ' MyBase.Options runs the mesh base getter, so this map holds the base options, then the
          ' mesh settings, then these three values. It is cached in this class's own field.
          _options = MyBase.Options
          _options.Value("OutputFileType") = JobConfiguration.OutputFileType
          _options.Value("AllowMoveMeshNode") = JobConfiguration.AllowMoveMeshNode
          _options.Value("ExportColor") = JobConfiguration.ExportColor
        End If
        Return _options
      End Get
      Set(value As NameValueMap)
        ' The value also goes through the base setter, which keeps the base class's cache in step
        ' with this one.
        MyBase.Options = value
        _options = value
      End Set
    End Property

    Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document, activeModelStateName As String)
      MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
    End Sub

  End Class
End Namespace
