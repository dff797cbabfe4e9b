' Copies a Vault file handled by a job to a disc location built from the job configuration.
' EntityToDisc downloads the file to a temporary folder, moves it to TargetFileFullName, deletes
' that folder and then queues follow-up jobs. TargetFileFullName is built once from the naming and
' path schemes, optionally from a parent file named in the job parameters, and then cached.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Namespace Services
Public Class JobProcessorCopyFileToDiscService
    Inherits JobProcessorServiceBase
    Public Shadows ReadOnly Property JobConfiguration As Zalnomex.Common.Vault.Models.JobProcessorCopyFileToDisc
        Get
            Return MyBase.JobConfiguration
        End Get
    End Property
    Private Property _targetFileFullName As String
    Public Property TargetFileFullName As String
        Get
            ' The name is built only while the cache is empty, so an assigned value is returned
            ' unchanged, and assigning Nothing or an empty string makes the next read rebuild it.
            If String.IsNullOrEmpty(_targetFileFullName) Then
                If JobConfiguration.PathScheme Is Nothing Then Throw New Exception("No path-scheme set in configuration for jobprocessor")
                'Get parent or self FileIteration
                Dim fileIterations = Enumerable.Empty(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration)()
                ' When no ParentFileId parameter exists, FirstOrDefault yields a default entry
                ' whose Key is Nothing, so the check below falls back to the job's own entity.
                Dim fileId = JobData.Job.Params.FirstOrDefault(Function(x) x.Key = "ParentFileId")
                If (Not fileId.Key Is Nothing) Then
                    fileIterations = JobData.VaultService.Connection.WebServiceManager.DocumentService.GetFileById(fileId.Value).ToFileIteration.ToSingleArray()
                Else
                    fileIterations = {JobData.Entity}
                End If
                'Rename 
                If JobConfiguration.NamingScheme Is Nothing Then
                    _targetFileFullName = JobData.Entity.EntityName
                Else
                    ' The naming scheme is given the entity's own name, with the parent or self
                    ' iteration as context.
                    _targetFileFullName = NamingSchemeService.GetNameByNameScheme(JobConfiguration.NamingScheme, JobData.Entity.EntityName, fileIterations.FirstOrDefault)
                End If

                'Get parent directory

                Dim directory = PathSchemeService.GetPathByPathScheme(JobConfiguration.PathScheme, fileIterations.First)
                ' Only the file-name part of the scheme result is kept, so the file always lands
                ' in the path-scheme directory.
                _targetFileFullName = IO.Path.Combine(directory, IO.Path.GetFileName(_targetFileFullName))
            End If

            Return _targetFileFullName
        End Get
        Set(value As String)
            _targetFileFullName = value
        End Set
    End Property
    Public Sub New(jobConfiguration As Object, jobData As JobData)
        MyBase.New(jobConfiguration, jobData)
    End Sub
    Public Sub EntityToDisc()
        'Only files for now, maybe in future folders too
        If 1 <> If(JobData.Entity.EntityClass.ServerId = "FILE", 1, 0) Then Throw New Exception("Unsupported entity class id for copy to disc, job not supported")
        Dim result = JobProcessor.Instance.JobData.VaultService.DownloadFilesToTempProgress(JobProcessor.Instance.JobData.Entity.ToSingleArray()).FileResults.First
        FileService.MoveFile(result.LocalPath.FullPath, TargetFileFullName, JobConfiguration.SetAllUsersFullAccess)
        ' Deletes the temporary download folder once the file has been moved out of it.
        FileService.DeleteDir(IO.Path.GetDirectoryName(result.LocalPath.FullPath))
        QueueJobsAfterJob()
    End Sub
End Class
End Namespace
