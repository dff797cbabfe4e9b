' Groups the command classes for AutoCAD, Inventor and the job processor. On the Inventor side, a
' button created at construction opens the vault data card for the active document. On the job
' processor side, ExecuteJob reads the current job's type string and hands the job to a matching
' service. It does this once for each active configuration that passes the common criteria.
' Inventor export jobs go through ExportInventor, which opens the document once and exports it one
' or more times depending on the configuration's model state settings, with PublishModelSpace
' filtering states by an iProperty. Every job path ends in FinalizeJob, which receives the
' exception when one escapes.
Imports Microsoft.VisualBasic
Imports System.Linq
Imports System.IO
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Inventor
Imports Zalnomex.Common
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Services

Namespace Commands
#Region "Autocad"
  Public Class AutocadCommands
    Inherits AutocadCommandsBase

  End Class
  Public MustInherit Class AutocadCommandsBase
  End Class
#End Region

#Region "Inventor"
  Public Class InventorCommands
    Inherits InventorCommandsBase

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on EditProperties receives this button's OnExecute
    ''' event; reassigning the field moves the handler to the new object.
    ''' </summary>
    Private WithEvents _editPropertiesButton As ButtonDefinition

    ''' <summary>
    ''' The command goes on the quick-access bars of the document ribbons. The host has made the
    ''' Inventor service with its environment before the entry is loaded.
    ''' </summary>
    Public Sub New()
      ' Registers the button under the command name and id from Constants, typed as a file
      ' property edit command, with the GUID of Entries.Inventor in braces ("B" format) as its
      ' client id.
      _editPropertiesButton = InventorService.InventorApplication.CommandManager.ControlDefinitions.AddButtonDefinition(Constants.InventorCommandNames.EditPropertiesCommandName, Constants.InventorCommandNames.EditPropertiesCommandId, CommandTypesEnum.kFilePropertyEditCmdType, GetType(Entries.Inventor).GUID.ToString("B"))
      ' Without this call the definition is only registered; placing it on the mixed quick-access
      ' panel is what exposes it to the user.
      InventorService.EnvironmentService.AddButtonToQuickAccessPanel(_editPropertiesButton, InventorService.EnvironmentService.RibbonPanelNameMixed)
    End Sub

    ''' <summary>
    ''' Opens the data card of the active document's vault file.
    ''' </summary>
    Private Sub EditProperties(context As NameValueMap) Handles _editPropertiesButton.OnExecute
      ' Any exception from resolving the document, looking it up in the vault or showing the card
      ' becomes an error message box instead of propagating into Inventor's event call.
      Try
        Dim document = InventorService.InventorApplication.ActiveDocument
        ' The active document's full path on disk is mapped back to its vault file through the
        ' work folder, then converted to the file iteration the data card takes.
        Dim file = DataCardService.VaultService.GetVaultFileByWorkFolderName(document.FullFileName).ToFileIteration()
        ' ShowDialog blocks until the card closes; the Inventor document is passed along with the
        ' vault file.
        DataCardService.CreateDataCardWindow(file, document).ShowDialog()
      Catch ex As Exception
        Zalnomex.Common.Services.ProcessService.ShowErrorMessagebox(ex.Message.ToErrorDescription)
      End Try
    End Sub

  End Class
  Public MustInherit Class InventorCommandsBase

    ''' <summary>
    ''' Overridable so a derived class can supply another service; by default every command object
    ''' shares the singleton instance and so the same Inventor application and environment.
    ''' </summary>
    Public Overridable ReadOnly Property InventorService As Zalnomex.Common.Inventor.Services.InventorService
      Get
        Return Zalnomex.Common.Inventor.Services.InventorService.Instance
      End Get
    End Property


  End Class

#End Region

#Region "JobProcessor"
  Public Class JobProcessorCommands
    Inherits JobProcessorCommandsBase

    ''' <summary>
    ''' The job type string selects the work. Route and purge jobs run without InitializeJob or
    ''' configuration filtering, while every other type initializes first and then loops over the
    ''' active configurations.
    ''' </summary>
    Public Overrides Sub ExecuteJob()

      Try

        ' Select Case True runs only the first case whose condition is True, so the order of the
        ' cases matters.
        Select Case True

          Case JobProcessor.JobData.Job.JobType = "Scheduled.Job.Route"
            RouteJobsService.RouteJobs()
          Case JobProcessor.JobData.Job.JobType = "Scheduled.Job.Purge"
            PurgeJobsService.PurgeJobs()
          Case Else

            InitializeJob()

            ' A single job can be handled several times, once per active configuration that passes
            ' ValidateCommonCriterias; a configuration failing the check is skipped without error.
            For Each jobConfiguration As JobProcessorBase In ActiveJobProcessorConfigurations

              If Not ValidateCommonCriterias(jobConfiguration) Then Continue For

              Select Case True

                ' Must stay above the StartsWith("Autocad.Create") case: for
                ' "Autocad.Create.ElectricalProject.pdf" both conditions are True, and only the
                ' first matching case runs, so this one takes it instead of ProcessAutocadJob.
                Case JobProcessor.JobData.Job.JobType = "Autocad.Create.ElectricalProject.pdf"
                  Dim translator = New JobProcessorExportAutocadElectricalProjectPdfService(jobConfiguration, JobProcessor.JobData, Nothing)
                  translator.SaveCopy(Me)

                ' Any type beginning with "Inventor.Create" goes through ExportInventor;
                ' exact-match cases further down never see such types.
                Case JobProcessor.JobData.Job.JobType.StartsWith("Inventor.Create")
                  ExportInventor(jobConfiguration)

                Case JobProcessor.JobData.Job.JobType.StartsWith("Autocad.Create")
                  ProcessAutocadJob(jobConfiguration)

                Case JobProcessor.JobData.Job.JobType = "Inventor.print"
                  ProcessInventorJob(jobConfiguration, Nothing, Nothing)

                Case JobProcessor.JobData.Job.JobType = "Inventor.iLogic"

                  Dim templateDocument As Document = Nothing
                  ' CType throws if the configuration is not a JobProcessorInventoriLogic, and
                  ' that exception ends in FinalizeJob.
                  Dim iLogicConfiguration = CType(jobConfiguration, JobProcessorInventoriLogic)

                  ' A template document is opened only when a rule file path is configured;
                  ' otherwise ProcessInventorJob receives Nothing for it.
                  If Not String.IsNullOrEmpty(iLogicConfiguration.RunRulesOnFile) Then

                    ' The path resolves to its latest vault version; First() throws if the service
                    ' returns no entries.
                    Dim templateFile = JobProcessor.JobData.VaultService.Connection.WebServiceManager.DocumentService _
                                         .FindLatestFilesByPaths({iLogicConfiguration.RunRulesOnFile}).First().ToFileIteration()

                    ' An iteration id of -1 is treated as not found, and the resulting exception
                    ' is passed to FinalizeJob by the outer handler.
                    If templateFile Is Nothing OrElse templateFile.EntityIterationId = -1 Then
                      Throw New Exception($"Template file not found {iLogicConfiguration.RunRulesOnFile}")
                    End If

                    ' FastOpen downloads just this file and forces it to overwrite any local copy;
                    ' otherwise DownloadEntities runs with the configured version gathering
                    ' option.
                    If iLogicConfiguration.FastOpen Then
                      JobProcessor.JobData.VaultService.DownloadFile(templateFile, Nothing, AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll)
                    Else
                      JobProcessor.JobData.VaultService.DownloadEntities(templateFile, iLogicConfiguration.VersionGatheringOption)
                    End If

                    ' UseInventor opens the file through the object returned by this class's
                    ' default property called with True; otherwise the job data's InventorServer
                    ' opens it. Either way, the second argument requests a visible open.
                    If iLogicConfiguration.UseInventor Then
                      templateDocument = Me(True).Documents.Open(templateFile.ToWorkFolderFullName(), True)
                    Else
                      templateDocument = JobProcessor.JobData.InventorServer.Documents.Open(templateFile.ToWorkFolderFullName(), True)
                    End If

                  End If

                  ProcessInventorJob(jobConfiguration, templateDocument, Nothing)

                Case JobProcessor.JobData.Job.JobType = "Image.Create"

                  Dim translator = New JobProcessorExportImageService(jobConfiguration, JobProcessor.JobData)
                  translator.Translate()


                Case JobProcessor.JobData.Job.JobType = "Word.Create.pdf"

                  ' The Office pdf cases download the entity before building their translator; the
                  ' image, copy and remaining cases here do not.
                  JobProcessor.JobData.DownloadEntity(jobConfiguration)
                  Dim translator = New JobProcessorExportWordPdfService(jobConfiguration, JobProcessor.JobData)
                  translator.Translate()


                Case JobProcessor.JobData.Job.JobType = "Excel.Create.pdf"

                  JobProcessor.JobData.DownloadEntity(jobConfiguration)
                  Dim translator = New JobProcessorExportExcelPdfService(jobConfiguration, JobProcessor.JobData)
                  translator.Translate()


                Case JobProcessor.JobData.Job.JobType = "Visio.Create.pdf"

                  JobProcessor.JobData.DownloadEntity(jobConfiguration)
                  Dim translator = New JobProcessorExportVisioPdfService(jobConfiguration, JobProcessor.JobData)
                  translator.Translate()


                Case JobProcessor.JobData.Job.JobType = "Powerpoint.Create.pdf"

                  JobProcessor.JobData.DownloadEntity(jobConfiguration)
                  Dim translator = New JobProcessorExportPowerpointPdfService(jobConfiguration, JobProcessor.JobData)
                  translator.Translate()

                Case JobProcessor.JobData.Job.JobType = "EntityToDisc.File"
                  Dim translator = New JobProcessorCopyFileToDiscService(jobConfiguration, JobProcessor.JobData)
                  translator.EntityToDisc()

                Case JobProcessor.JobData.Job.JobType = "Watermark.pdf"
                  Dim watermarkPdfService As New JobProcessorWatermarkPdfService(jobConfiguration, JobProcessor.JobData)
                  watermarkPdfService.WatermarkPdf()

                Case JobProcessor.JobData.Job.JobType = "EntityDelete.Attachment"
                  Dim deleteAttachmentService As New JobProcessorDeleteAttachmentService(jobConfiguration, JobProcessor.JobData)
                  deleteAttachmentService.DeleteAttachments()

                Case JobProcessor.JobData.Job.JobType = "PreProcessFile"
                  Dim preProcessService As New JobProcessorPreProcessFileService(jobConfiguration, JobProcessor.JobData)
                  preProcessService.PreProcess()

                Case JobProcessor.JobData.Job.JobType = "PreProcessItem"
                  Dim preProcessService As New JobProcessorPreProcessItemService(jobConfiguration, JobProcessor.JobData)
                  preProcessService.PreProcess()

                Case JobProcessor.JobData.Job.JobType = "PreProcessChangeOrder"
                  Dim preProcessService As New JobProcessorPreProcessChangeOrderService(jobConfiguration, JobProcessor.JobData)
                  preProcessService.PreProcess()

                Case JobProcessor.JobData.Job.JobType = "PreProcessCustomObject"
                  Dim preProcessService As New JobProcessorPreProcessCustomObjectService(jobConfiguration, JobProcessor.JobData)
                  preProcessService.PreProcess()

                Case JobProcessor.JobData.Job.JobType = "Item.Update"
                  Dim updateItemService As New JobProcessorItemUpdateService(jobConfiguration, JobProcessor.JobData)
                  updateItemService.UpdateItem()

                Case JobProcessor.JobData.Job.JobType = "Item.Update.Definition"
                  Dim updateItemDefinitionService As New JobProcessorItemUpdateDefinitionService(jobConfiguration, JobProcessor.JobData)
                  updateItemDefinitionService.UpdateItemDefinition()

                Case JobProcessor.JobData.Job.JobType = "DetachAttachmentsFromItem"
                  Dim detachAttachmentFromItemService As New JobProcessorDetachAttachmentFromItemService(jobConfiguration, JobProcessor.JobData)
                  detachAttachmentFromItemService.DetachAttachmentFromItem()

                Case JobProcessor.JobData.Job.JobType = "DetachAttachmentsFromFile"
                  Dim detachAttachmentFromFileService As New JobProcessorDetachAttachmentFromFileService(jobConfiguration, JobProcessor.JobData)
                  detachAttachmentFromFileService.DetachAttachmentFromFile()

                Case JobProcessor.JobData.Job.JobType = "SynchronizeAttachmentWithItem"
                  Dim synchronizeAttachmentFromItemService As New JobProcessorSynchronizeAttachmentWithItemService(jobConfiguration, JobProcessor.JobData)
                  synchronizeAttachmentFromItemService.SynchronizeAttachmentWithItem()

                Case JobProcessor.JobData.Job.JobType = "QueueJobGroup"
                  Dim queueJobGroupService As New JobProcessorQueueJobGroupService(jobConfiguration, JobProcessor.JobData)
                  queueJobGroupService.QueueJobGroups()

              End Select

            Next

        End Select

        ' Reached after any branch finishes, including Route, Purge and types that match no case;
        ' it is called with Nothing when no exception escaped.
        FinalizeJob(Nothing)

      Catch ex As Exception
        ' Any exception from initialization or a service stops the remaining configurations and is
        ' handed to FinalizeJob.
        FinalizeJob(ex)
      End Try

    End Sub

    ''' <summary>
    ''' Exports through createPdf either once with an empty model state name or once per selected
    ''' model state, reusing the single opened document.
    ''' </summary>
    Public Sub ExportInventor(jobProcessorBase As JobProcessorBase)

      Dim doc = OpenInventorDocument(jobProcessorBase)

      ' The lambda captures doc and the configuration, so each call varies only the model state
      ' name passed to ProcessInventorJob.
      Dim createPdf = New Action(Of String)(
            Sub(modelStateName) ProcessInventorJob(jobProcessorBase, doc, modelStateName)
            )

      ' Configurations not derived from JobProcessorExportInventorModelBase, or with
      ' IncludeModelStates off, get a single export with an empty state name.
      If TypeOf jobProcessorBase Is JobProcessorExportInventorModelBase Then
        Dim jobProcessorExportInventorModel = CType(jobProcessorBase, JobProcessorExportInventorModelBase)

        If jobProcessorExportInventorModel.IncludeModelStates Then

          Select Case True

            Case jobProcessorExportInventorModel.IncludeAllModelStates

              ' Each state is activated before its export so the document reflects it; the last
              ' state in the collection is left active.
              For Each currentModelState As ModelState In doc.ComponentDefinition.ModelStates
                currentModelState.Activate()
                createPdf(currentModelState.Name)
              Next

            ' Parent-item matching applies only if the job carries a ParentItemId parameter and an
            ' item number iProperty is configured; otherwise the Case Else filter runs.
            Case Not jobProcessorExportInventorModel.IncludeAllModelStates AndAlso
                            JobProcessor.JobData.Job.Params.Any(Function(x) x.Key = "ParentItemId") AndAlso
                            Not String.IsNullOrEmpty(jobProcessorExportInventorModel.ItemNumberiProperty)

              Dim parentItem = JobProcessor.JobData.VaultService.GetParentItemByJob(JobProcessor.JobData.Job, True)

              For Each currentModelState As ModelState In doc.ComponentDefinition.ModelStates
                currentModelState.Activate()
                ' A state is exported when its item number iProperty equals the parent item's name
                ' and it also passes PublishModelSpace. Exit For stops at the first such state, so
                ' at most one export happens, or none if no state matches.
                If CObj(InventorService.Instance.GetPropertyValue(doc.PropertySets, jobProcessorExportInventorModel.ItemNumberiProperty)) = parentItem.EntityName AndAlso
                                  PublishModelSpace(doc, jobProcessorExportInventorModel) Then
                  createPdf(currentModelState.Name)
                  Exit For
                End If
              Next

            Case Else
              For Each currentModelState As ModelState In doc.ComponentDefinition.ModelStates
                currentModelState.Activate()

                ' Every state passing the publish filter is exported; if none pass, nothing is
                ' exported and no error is raised.
                If PublishModelSpace(doc, jobProcessorExportInventorModel) Then
                  createPdf(currentModelState.Name)
                End If

              Next

          End Select
        Else
          createPdf(String.Empty)
        End If
      Else
        createPdf(String.Empty)
      End If

    End Sub
    ''' <summary>
    ''' Decides whether the active model state is published by comparing a configured iProperty with
    ''' a configured value, ignoring case.
    ''' </summary>
    Private Function PublishModelSpace(doc As Document, jobProcessorExportInventorModel As JobProcessorExportInventorModelBase) As Boolean
      ' Both settings must be non-empty; otherwise this throws, which aborts the whole export loop
      ' rather than skipping the state.
      If String.IsNullOrEmpty(jobProcessorExportInventorModel.IncludeModelStateiPropertyName) _
                    OrElse String.IsNullOrEmpty(jobProcessorExportInventorModel.IncludeModelStateiPropertyValue) Then
        Throw New Exception("iProperty name and/or value for model state identification for publish is empty")
      End If
      Dim iPropertyValue = CObj(Zalnomex.Common.Inventor.Services.InventorService.Instance.GetPropertyValue(doc.PropertySets, jobProcessorExportInventorModel.IncludeModelStateiPropertyName))
      ' Both sides are upper-cased, so a property value "yes" matches a configured "YES". A
      ' Nothing property value leaves the left side Nothing, which VB compares as an empty string,
      ' so it cannot equal the non-empty configured value.
      Return iPropertyValue?.ToString().ToUpper() = jobProcessorExportInventorModel.IncludeModelStateiPropertyValue?.ToUpper()
    End Function

  End Class
#End Region

End Namespace
