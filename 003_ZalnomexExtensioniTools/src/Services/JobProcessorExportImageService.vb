Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Utils
Namespace Services
''' <summary>
''' Exports a vault entity's thumbnail as an image file: the base class keeps the job configuration
''' and job data, and SaveCopy fetches the thumbnail at the configured width and height, then writes
''' it to the target path.
''' </summary>
Public Class JobProcessorExportImageService
    Inherits JobProcessorExportServiceBase
    ''' <summary>
    ''' Shadows the base property so callers get the image export settings type, which carries Width
    ''' and Height.
    ''' </summary>
    Public Shadows ReadOnly Property JobConfiguration As Zalnomex.Common.Vault.Models.JobProcessorExportImage
        Get
            Return MyBase.JobConfiguration
        End Get
    End Property
    Public Sub New(jobConfiguration As Object, jobData As JobData)
        MyBase.New(jobConfiguration, jobData)
    End Sub
    Public Overrides Sub SaveCopy()
        ' Size comes from the job configuration.
        Dim thumb = VaultService.Instance.GetThumbnail(JobData.Entity, JobConfiguration.Width, JobConfiguration.Height)

        ' A missing thumbnail fails the job instead of leaving no output file.
        If Not thumb Is Nothing Then
            thumb.Save(TargetFileFullName)
        Else
            Throw New Exception("No thumbnail image in vault")
        End If
    End Sub
End Class
End Namespace
