' STEP export through an Inventor translator add-in. The only setting it adds to the base options
' is the application protocol type taken from the job configuration.
Imports Zalnomex.Common.Vault.Models
Imports Inventor
Imports Zalnomex.Extension

Namespace Services

  Public Class JobProcessorExportInventorStpService
    Inherits JobProcessorExportInventorModelServiceBase

    Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorStp
      Get
        Return CType(MyBase.JobConfiguration, JobProcessorExportInventorStp)
      End Get
    End Property

    Public Overrides ReadOnly Property TranslatorAddInId As String
      Get
        Return "{90AF7F40-0C01-11D5-8E83-0010B541CD80}"
      End Get
    End Property
    Private WithEvents _options As NameValueMap

    Public Overrides Property Options() As NameValueMap
      Get
        ' The map is filled once on the first read and cached. Later reads return the same map,
        ' even if the configuration has changed.
        If _options Is Nothing Then
          _options = MyBase.Options
          _options.Value("ApplicationProtocolType") = JobConfiguration.ApplicationProtocolType
        End If
        Return _options
      End Get
      Set(value As NameValueMap)
        ' The new map is stored in both the base and this cache, so a later read does not rebuild
        ' it.
        MyBase.Options = value
        _options = value
      End Set
    End Property

    Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document, activeModelStateName As String)
      MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
    End Sub

  End Class
End Namespace
