' Provides the shared flow for export jobs that write a file, register it in Vault and queue
' follow-up jobs. Translate calls SaveCopy, which is empty here and is overridden to write the
' export, then resets the file's attributes, records its path and uploads it. The target path
' comes from TargetFileFullName, which builds a name from the configuration's naming scheme or
' from the entity name plus attachment type, places it in a new temp directory and caches it.
' SaveCopy must leave a file at that path, because SetAttributes touches it next.
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Utils

Namespace Services
Public MustInherit Class JobProcessorExportServiceBase : Inherits JobProcessorServiceBase

#Region " Properties "
    ''' <summary>
    ''' Gets one entry for each Translate run that reaches SetAttributes; created empty in the
    ''' constructor.
    ''' </summary>
    Public Property TargetFileFullNames As List(Of String)

    Private Property _targetFileFullName As String
    ''' <summary>
    ''' Computed only while the backing field is blank, so a value assigned through the setter is
    ''' returned unchanged, and assigning a blank value makes the next read rebuild the path.
    ''' </summary>
    Public Overridable Property TargetFileFullName As String
        Get
            If String.IsNullOrWhiteSpace(_targetFileFullName) Then
                Dim entityName As String = Me.JobData.Entity.EntityName

                If Me.JobConfiguration.NamingScheme Is Nothing Then
                    ' For example, entity name "Bracket" with attachment type "pdf" gives
                    ' "Bracket.pdf".
                    Me._targetFileFullName = String.Format("{0}.{1}", entityName, Me.JobConfiguration.AttachmentType)
                Else
                    Dim parentItem As IEntity = Nothing
                    ' The parent item is fetched only when the scheme contains a parent-item
                    ' element, so schemes without one make no extra Vault call.
                    If DirectCast(Me.JobConfiguration.NamingScheme, NamingSchemeBase).SchemeItems.Any(Function(x) TypeOf x Is NamingSchemeItemPropertyVaultParentItem) Then
                        parentItem = Me.JobData.VaultService.GetParentItemByJob(Me.JobData.Job, True)
                    End If

                    Me._targetFileFullName = NamingSchemeService.GetNameByNameScheme(DirectCast(Me.JobConfiguration.NamingScheme, NamingSchemeBase), String.Format("{0}.{1}", Me.JobData.Entity, Me.JobConfiguration.AttachmentType), Me.JobData.Entity, parentItem, String.Empty)
                End If

                ' Each rebuild calls CreateTempDir, so the cached path points into a fresh temp
                ' directory.
                Me._targetFileFullName = IO.Path.Combine(FileService.CreateTempDir(False), String.Format("{0}", Me._targetFileFullName))
            End If

            Return Me._targetFileFullName
        End Get
        Set(value As String)
            Me._targetFileFullName = value
        End Set
    End Property
#End Region

    Public Sub New(jobConfiguration As Object, jobData As JobData)
        MyBase.New(jobConfiguration, jobData)

        Me.TargetFileFullNames = New List(Of String)
    End Sub

    Public Function AddFileAsDesignRepresentation(targetFileFullName As String, jobConfiguration As JobProcessorExportBase) As IEntity
        Dim folder As Autodesk.Connectivity.WebServices.Folder = jobConfiguration.TargetFolder

        ' With no configured target folder, the new file goes into the same folder as the source
        ' file.
        If folder Is Nothing Then folder = Me.JobData.VaultService.Connection.WebServiceManager.DocumentService.GetFolderById(Me.JobData.Entity.ToFileIteration.FolderId)

        Dim newEntity As IEntity = Me.JobData.VaultService.AddFileAsDesignRepresentation(targetFileFullName, "Added by jobprocessor", folder, jobConfiguration.Hidden, Me.JobData.Entity, jobConfiguration.SyncState, jobConfiguration.SyncRevision, jobConfiguration.AttachToParent, jobConfiguration.Category)

        If jobConfiguration.CopyProperties.Any Then
            Dim copyProperties = Me.JobData.VaultService.GetCopyProperties(Me.JobData.Entity, jobConfiguration.CopyProperties)

            ' Property definitions are added to the new entity before their values are set, so
            ' each copied property exists on it when SetPropertyValue runs.
            newEntity = Me.JobData.VaultService.UpdatePropertyDefinitions(New IEntity() {newEntity}, copyProperties.Keys.ToArray, AddOrRemove.Add).First
            newEntity = Me.JobData.VaultService.SetPropertyValue(newEntity, copyProperties).First
        End If

        If jobConfiguration.AttachToItem Then
            Dim parentItem As IEntity = Me.JobData.VaultService.GetParentItemByJob(Me.JobData.Job, True)
            ' When the job has no parent item, the attachment step is skipped without error.
            If parentItem IsNot Nothing Then Me.JobData.VaultService.UpdateItemAttachments(parentItem.ToItemRevision, {newEntity}, AttachDetach.Attach, jobConfiguration.AttachToItemPin)
        End If

        Return newEntity
    End Function

    Public Overridable Sub Upload(fileFullName As String, jobConfiguration As JobProcessorExportBase)
        Dim newEntity As IEntity = Me.AddFileAsDesignRepresentation(fileFullName, jobConfiguration)

        ' Queues the configured jobs against the newly added file, reusing the current job's
        ' parameters and passing the source entity's iteration id.
        DirectCast(Me.JobData.VaultService, VaultService).QueueJobs({newEntity}, jobConfiguration.Jobs, Me.JobData.Job.Params, -1L, Me.JobData.Entity.EntityIterationId, -1L, -1L, Nothing)
    End Sub

    Private Sub SetAttributes()
        ' Setting Normal clears read-only and hidden flags before upload; this fails if SaveCopy
        ' did not create the file.
        IO.File.SetAttributes(Me.TargetFileFullName, IO.FileAttributes.Normal)
        Me.TargetFileFullNames.Add(Me.TargetFileFullName)
    End Sub

    Public Overridable Sub SaveCopy()
    End Sub

    ''' <summary>
    ''' The order is required: the file must exist before its attributes are changed and before it
    ''' is uploaded.
    ''' </summary>
    Public Overridable Sub Translate()
        Me.SaveCopy()
        Me.SetAttributes()
        Me.Upload(Me.TargetFileFullName, Me.JobConfiguration)
    End Sub

End Class
End Namespace
