' Base class shared by the Xb and Xt services. It adds the sketch-inclusion and version settings
' from the job configuration to the base options and caches the map. Each subclass supplies only
' its translator add-in ID.
Imports Zalnomex.Common.Vault.Models
Imports Inventor
Imports Zalnomex.Extension

Namespace Services

  Public MustInherit Class JobProcessorExportInventorXbXtServiceBase
    Inherits JobProcessorExportInventorModelServiceBase

    Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorXbXtBase
      Get
        Return CType(MyBase.JobConfiguration, JobProcessorExportInventorXbXtBase)
      End Get
    End Property

    Private WithEvents _options As NameValueMap

    Public Overrides Property Options() As NameValueMap
      Get
        ' Built once, from the base options plus IncludeSketches and Version. A setter call
        ' replaces the cached map in both classes.
        If _options Is Nothing Then
          _options = MyBase.Options
          _options.Value("IncludeSketches") = JobConfiguration.IncludeSketches
          _options.Value("Version") = JobConfiguration.Version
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

  End Class
End Namespace
