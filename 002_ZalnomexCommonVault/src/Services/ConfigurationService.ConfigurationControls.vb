Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Constants
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Interfaces
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Properties
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Services
    Partial Public Class ConfigurationService
        Inherits Zalnomex.Common.Services.ConfigurationService

        ''' <summary>
        ''' Get neccessary controls for a given Configuration
        ''' </summary>
        ''' <param name="configuration">Configuration to get it's needed controls for UI</param>
        ''' <returns></returns>
        Public Shared Function ToCommonConfigurationControls(ByVal configuration As Object) As System.Collections.Generic.IEnumerable(Of Object)
            ' Each check below is a separate If, not an ElseIf, so one object can match several
            ' types. It gets one control per matching type, in the order the checks appear, so
            ' moving a line changes where its control sits in the result. A Nothing configuration
            ' matches no TypeOf check and yields only what event handlers add.
            Dim configurationControls = New List(Of Object)

            ' TryCast cannot return Nothing on these lines, because the TypeOf check just before
            ' it has already passed.
            If TypeOf configuration Is JobProcessorBase Then configurationControls.Add(New JobProcessorBaseConfigurationControl(TryCast(configuration, JobProcessorBase)))
            ' When an object passes both the JobProcessorBase check and this one, the result holds
            ' two controls in that order, for example [JobProcessorBaseConfigurationControl,
            ' JobProcessorInventorBaseConfigurationControl]. A matching line only appends to the
            ' list and never replaces a control added earlier.
            If TypeOf configuration Is JobProcessorInventorBase Then configurationControls.Add(New JobProcessorInventorBaseConfigurationControl(TryCast(configuration, JobProcessorInventorBase)))
            ' The watermark check does not depend on the Inventor check above. An object gets this
            ' control whenever its own TypeOf passes, whether or not the Inventor check matched.
            If TypeOf configuration Is JobProcessorWatermarkBase Then configurationControls.Add(New JobProcessorWatermarkBaseConfigurationControl(TryCast(configuration, JobProcessorWatermarkBase)))

            ' Unlike most groups here, the item-file check comes before the pre-processor base
            ' check. An object matching both gets the item-file control first and the base control
            ' second.
            If TypeOf configuration Is JobProcessorPreProcessorItemFileBase Then configurationControls.Add(New JobProcessorPreProcessorItemFileBaseConfigurationControl(TryCast(configuration, JobProcessorPreProcessorItemFileBase)))
            ' The base pre-processor control is appended after any item-file control. So its
            ' position in the result depends on whether the check above also matched.
            If TypeOf configuration Is JobProcessorPreProcessorBase Then configurationControls.Add(New JobProcessorPreProcessorBaseConfigurationControl(TryCast(configuration, JobProcessorPreProcessorBase)))
            ' The file, item, change-order and custom-object checks each stand alone. An object
            ' matching one of them and the pre-processor base ends up with the base control ahead
            ' of its own.
            If TypeOf configuration Is JobProcessorPreProcessorFile Then configurationControls.Add(New JobProcessorPreProcessorFileConfigurationControl(TryCast(configuration, JobProcessorPreProcessorFile)))
            If TypeOf configuration Is JobProcessorPreProcessorItem Then configurationControls.Add(New JobProcessorPreProcessorItemConfigurationControl(TryCast(configuration, JobProcessorPreProcessorItem)))
            If TypeOf configuration Is JobProcessorPreProcessorChangeOrder Then configurationControls.Add(New JobProcessorPreProcessorChangeOrderConfigurationControl(TryCast(configuration, JobProcessorPreProcessorChangeOrder)))
            If TypeOf configuration Is JobProcessorPreProcessorCustomObject Then configurationControls.Add(New JobProcessorPreProcessorCustomObjectConfigurationControl(TryCast(configuration, JobProcessorPreProcessorCustomObject)))

            ' The export checks start here. An export configuration that also passes the
            ' JobProcessorBase check already has that control at the head of the list before any
            ' export control is added.
            If TypeOf configuration Is JobProcessorExportBase Then configurationControls.Add(New JobProcessorExportBaseConfigurationControl(TryCast(configuration, JobProcessorExportBase)))
            ' The control type here is named without "Base", while the checked type has it. A
            ' search that follows the usual type-plus-ConfigurationControl pattern will not find
            ' this pairing.
            If TypeOf configuration Is JobProcessorExportFileBase Then configurationControls.Add(New JobProcessorExportFileConfigurationControl(TryCast(configuration, JobProcessorExportFileBase)))

            ' The version-gated model-base line comes right after this check and before the image
            ' check. When the gate lets it through, its control lands between these two. When the
            ' gate blocks it, any image control directly follows this one.
            If TypeOf configuration Is JobProcessorExportInventorBase Then configurationControls.Add(New JobProcessorExportInventorBaseConfigurationControl(TryCast(configuration, JobProcessorExportInventorBase)))
            ' The model-base control is added only when the connected product version is 2022 or
            ' later. On older versions a matching configuration gets no such control. The version
            ' is read from VaultService.Instance on every call, so the instance must be set up
            ' before this runs.
            If VaultService.Instance.ProductVersion >= 2022 Then If TypeOf configuration Is JobProcessorExportInventorModelBase Then configurationControls.Add(New JobProcessorExportInventorModelBaseConfigurationControl(TryCast(configuration, JobProcessorExportInventorModelBase)))
            ' The image check is not gated by the product version, unlike the model-base line just
            ' above. It is tested for every configuration.
            If TypeOf configuration Is JobProcessorExportImage Then configurationControls.Add(New JobProcessorExportImageConfigurationControl(TryCast(configuration, JobProcessorExportImage)))

            ' The AutoCAD base and its PDF/DWF base are tested before the copy-to-disc and Office
            ' checks. An object matching several of these gets the AutoCAD controls first.
            If TypeOf configuration Is JobProcessorExportAutocadBase Then configurationControls.Add(New JobProcessorExportAutocadBaseConfigurationControl(TryCast(configuration, JobProcessorExportAutocadBase)))
            If TypeOf configuration Is JobProcessorExportAutocadPdfDwfBase Then configurationControls.Add(New JobProcessorExportAutocadPdfDwfBaseConfigurationControl(TryCast(configuration, JobProcessorExportAutocadPdfDwfBase)))

            ' Copy-to-disc sits among the export checks but follows the same rule. A match appends
            ' its control, and the scan then carries on to every later check.
            If TypeOf configuration Is JobProcessorCopyFileToDisc Then configurationControls.Add(New JobProcessorCopyFileToDiscConfigurationControl(TryCast(configuration, JobProcessorCopyFileToDisc)))

            ' The base that includes Powerpoint is tested before the Word/Excel/Visio base. An
            ' object matching both gets the two controls in that order.
            If TypeOf configuration Is JobProcessorExportWordExcelVisioPowerpointPdfBase Then configurationControls.Add(New JobProcessorExportWordExcelVisioPowerpointPdfBaseConfigurationControl(TryCast(configuration, JobProcessorExportWordExcelVisioPowerpointPdfBase)))
            If TypeOf configuration Is JobProcessorExportWordExcelVisioPdfBase Then configurationControls.Add(New JobProcessorExportWordExcelVisioPdfBaseConfigurationControl(TryCast(configuration, JobProcessorExportWordExcelVisioPdfBase)))

            ' Each Inventor format check that follows adds one format-specific control. A class
            ' that passes several of these TypeOf checks receives one control for each of them, in
            ' the order listed.
            If TypeOf configuration Is JobProcessorExportInventorPdf Then configurationControls.Add(New JobProcessorExportInventorPdfConfigurationControl(TryCast(configuration, JobProcessorExportInventorPdf)))
            If TypeOf configuration Is JobProcessorExportInventorPdf3d Then configurationControls.Add(New JobProcessorExportInventorPdf3dConfigurationControl(TryCast(configuration, JobProcessorExportInventorPdf3d)))
            If TypeOf configuration Is JobProcessorExportInventorDwf Then configurationControls.Add(New JobProcessorExportInventorDwfConfigurationControl(TryCast(configuration, JobProcessorExportInventorDwf)))
            If TypeOf configuration Is JobProcessorExportInventorRfa Then configurationControls.Add(New JobProcessorExportInventorRfaConfigurationControl(TryCast(configuration, JobProcessorExportInventorRfa)))
            If TypeOf configuration Is JobProcessorExportInventorStp Then configurationControls.Add(New JobProcessorExportInventorStpConfigurationControl(TryCast(configuration, JobProcessorExportInventorStp)))
            If TypeOf configuration Is JobProcessorExportInventorSat Then configurationControls.Add(New JobProcessorExportInventorSatConfigurationControl(TryCast(configuration, JobProcessorExportInventorSat)))
            If TypeOf configuration Is JobProcessorExportInventorIgs Then configurationControls.Add(New JobProcessorExportInventorIgsConfigurationControl(TryCast(configuration, JobProcessorExportInventorIgs)))
            If TypeOf configuration Is JobProcessorExportInventorJt Then configurationControls.Add(New JobProcessorExportInventorJtConfigurationControl(TryCast(configuration, JobProcessorExportInventorJt)))
            If TypeOf configuration Is JobProcessorExportInventorXt Then configurationControls.Add(New JobProcessorExportInventorXtConfigurationControl(TryCast(configuration, JobProcessorExportInventorXt)))
            If TypeOf configuration Is JobProcessorExportInventorXb Then configurationControls.Add(New JobProcessorExportInventorXbConfigurationControl(TryCast(configuration, JobProcessorExportInventorXb)))
            ' The STL/OBJ base is checked ahead of the STL line. A configuration matching both
            ' gets the shared base control before its own STL control.
            If TypeOf configuration Is JobProcessorExportInventorStlObjBase Then configurationControls.Add(New JobProcessorExportInventorStlObjBaseConfigurationControl(TryCast(configuration, JobProcessorExportInventorStlObjBase)))
            If TypeOf configuration Is JobProcessorExportInventorStl Then configurationControls.Add(New JobProcessorExportInventorStlConfigurationControl(TryCast(configuration, JobProcessorExportInventorStl)))
            ' The sheet-metal DXF check is tested on its own, apart from the plain Inventor DXF
            ' check further down. Each one adds its control only when its own TypeOf passes.
            If TypeOf configuration Is JobProcessorExportInventorSheetMetalDxf Then configurationControls.Add(New JobProcessorExportInventorSheetMetalDxfConfigurationControl(TryCast(configuration, JobProcessorExportInventorSheetMetalDxf)))
            If TypeOf configuration Is JobProcessorExportInventorImage Then configurationControls.Add(New JobProcessorExportInventorImageConfigurationControl(TryCast(configuration, JobProcessorExportInventorImage)))
            ' The print and item-update checks sit between the Inventor exports and iLogic. For an
            ' object matching several, their controls take that position in the result.
            If TypeOf configuration Is JobProcessorInventorPrint Then configurationControls.Add(New JobProcessorInventorPrintConfigurationControl(TryCast(configuration, JobProcessorInventorPrint)))
            ' The item-update check and the update-definition check are tested separately. An
            ' object matching both gets the update control first.
            If TypeOf configuration Is JobProcessorItemUpdate Then configurationControls.Add(New JobProcessorItemUpdateConfigurationControl(TryCast(configuration, JobProcessorItemUpdate)))
            If TypeOf configuration Is JobProcessorItemUpdateDefinition Then configurationControls.Add(New JobProcessorItemUpdateDefinitionConfigurationControl(TryCast(configuration, JobProcessorItemUpdateDefinition)))

            ' This is the only iLogic check. Its control follows any print or item-update controls
            ' the same object matched.
            If TypeOf configuration Is JobProcessorInventoriLogic Then configurationControls.Add(New JobProcessorInventoriLogicConfigurationControl(TryCast(configuration, JobProcessorInventoriLogic)))

            ' The DWG, 3D DWG and DXF checks are tested in that fixed order. This order decides
            ' their order in the result when more than one matches.
            If TypeOf configuration Is JobProcessorExportInventorDwg Then configurationControls.Add(New JobProcessorExportInventorDwgConfigurationControl(TryCast(configuration, JobProcessorExportInventorDwg)))
            If TypeOf configuration Is JobProcessorExportInventorDwg3d Then configurationControls.Add(New JobProcessorExportInventorDwg3dConfigurationControl(TryCast(configuration, JobProcessorExportInventorDwg3d)))
            If TypeOf configuration Is JobProcessorExportInventorDxf Then configurationControls.Add(New JobProcessorExportInventorDxfConfigurationControl(TryCast(configuration, JobProcessorExportInventorDxf)))
            ' This AutoCAD DWG/DXF base is tested after the Inventor DWG/DXF checks, not with the
            ' AutoCAD bases near the top. An object matching it and an earlier AutoCAD base gets
            ' this control much later in the list.
            If TypeOf configuration Is JobProcessorExportAutocadDwgDxfBase Then configurationControls.Add(New JobProcessorExportAutocadDwgDxfBaseConfigurationControl(TryCast(configuration, JobProcessorExportAutocadDwgDxfBase)))

            ' The AutoCAD PDF, Electrical project PDF and DWF checks come after the DWG/DXF base.
            ' Their controls follow the base control when an object matches both.
            If TypeOf configuration Is JobProcessorExportAutocadPdf Then configurationControls.Add(New JobProcessorExportAutocadPdfConfigurationControl(TryCast(configuration, JobProcessorExportAutocadPdf)))
            If TypeOf configuration Is JobProcessorExportAutocadElectricalProjectPdf Then configurationControls.Add(New JobProcessorExportAutocadElectricalProjectPdfConfigurationControl(TryCast(configuration, JobProcessorExportAutocadElectricalProjectPdf)))
            If TypeOf configuration Is JobProcessorExportAutocadDwf Then configurationControls.Add(New JobProcessorExportAutocadDwfConfigurationControl(TryCast(configuration, JobProcessorExportAutocadDwf)))

            ' The attachment delete, detach and synchronize checks each add at most one control.
            ' They run for every configuration, not only for attachment-related ones.
            If TypeOf configuration Is JobProcessorDeleteAttachment Then configurationControls.Add(New JobProcessorDeleteAttachmentConfigurationControl(TryCast(configuration, JobProcessorDeleteAttachment)))
            If TypeOf configuration Is JobProcessorDetachAttachmentFromItemFileBase Then configurationControls.Add(New JobProcessorDetachAttachmentFromItemFileBaseConfigurationControl(TryCast(configuration, JobProcessorDetachAttachmentFromItemFileBase)))
            If TypeOf configuration Is JobProcessorSynchronizeAttachmentWithItem Then configurationControls.Add(New JobProcessorSynchronizeAttachmentWithItemConfigurationControl(TryCast(configuration, JobProcessorSynchronizeAttachmentWithItem)))

            ' These Office PDF checks come well after their shared bases near the top. For a
            ' matching object, the base controls lead and these trail.
            If TypeOf configuration Is JobProcessorExportWordPdf Then configurationControls.Add(New JobProcessorExportWordPdfConfigurationControl(TryCast(configuration, JobProcessorExportWordPdf)))
            If TypeOf configuration Is JobProcessorExportExcelPdf Then configurationControls.Add(New JobProcessorExportExcelPdfConfigurationControl(TryCast(configuration, JobProcessorExportExcelPdf)))
            If TypeOf configuration Is JobProcessorExportVisioPdf Then configurationControls.Add(New JobProcessorExportVisioPdfConfigurationControl(TryCast(configuration, JobProcessorExportVisioPdf)))

            ' The collector base is tested before the PDF collector. A PDF collector that also
            ' passes the base check gets both controls, base first.
            If TypeOf configuration Is AttachmentCollectorBase Then configurationControls.Add(New AttachmentCollectorBaseConfigurationControl(TryCast(configuration, AttachmentCollectorBase)))
            If TypeOf configuration Is AttachmentCollectorPdf Then configurationControls.Add(New AttachmentCollectorPdfConfigurationControl(TryCast(configuration, AttachmentCollectorPdf)))

            ' This single queuer check has no narrower queuer checks after it in this method.
            If TypeOf configuration Is JobQueuerBase Then configurationControls.Add(New JobQueuerBaseConfigurationControl(TryCast(configuration, JobQueuerBase)))

            ' The filter base comes before the file, item and folder filters. For example, a
            ' folder filter that also matches the base gets [UsesFilterBaseConfigurationControl,
            ' UsesFilterFolderConfigurationControl].
            If TypeOf configuration Is UsesFilterBase Then configurationControls.Add(New UsesFilterBaseConfigurationControl(TryCast(configuration, UsesFilterBase)))
            If TypeOf configuration Is UsesFilterFile Then configurationControls.Add(New UsesFilterFileConfigurationControl(TryCast(configuration, UsesFilterFile)))
            If TypeOf configuration Is UsesFilterItem Then configurationControls.Add(New UsesFilterItemConfigurationControl(TryCast(configuration, UsesFilterItem)))
            If TypeOf configuration Is UsesFilterFolder Then configurationControls.Add(New UsesFilterFolderConfigurationControl(TryCast(configuration, UsesFilterFolder)))

            ' The synchronization base precedes the folder and file checks. Folder comes before
            ' file, which sets their order when both match.
            If TypeOf configuration Is SynchronizationBase Then configurationControls.Add(New SynchronizationBaseConfigurationControl(TryCast(configuration, SynchronizationBase)))
            If TypeOf configuration Is SynchronizationFolder Then configurationControls.Add(New SynchronizationFolderConfigurationControl(TryCast(configuration, SynchronizationFolder)))
            If TypeOf configuration Is SynchronizationFile Then configurationControls.Add(New SynchronizationFileConfigurationControl(TryCast(configuration, SynchronizationFile)))

            ' The quick-project base and folder checks follow the same rule as the other groups:
            ' base control first, then the folder control.
            If TypeOf configuration Is QuickProjectBase Then configurationControls.Add(New QuickProjectBaseConfigurationControl(TryCast(configuration, QuickProjectBase)))
            If TypeOf configuration Is QuickProjectFolder Then configurationControls.Add(New QuickProjectFolderConfigurationControl(TryCast(configuration, QuickProjectFolder)))

            If TypeOf configuration Is QuickNewBase Then configurationControls.Add(New QuickNewBaseConfigurationControl(TryCast(configuration, QuickNewBase)))
            If TypeOf configuration Is QuickNewFile Then configurationControls.Add(New QuickNewFileConfigurationControl(TryCast(configuration, QuickNewFile)))
            If TypeOf configuration Is QuickNewFolder Then configurationControls.Add(New QuickNewFolderConfigurationControl(TryCast(configuration, QuickNewFolder)))
            ' QuickProcessBase is tested after the QuickNew checks. An object matching a QuickNew
            ' type and this one gets this control after the QuickNew ones.
            If TypeOf configuration Is QuickProcessBase Then configurationControls.Add(New QuickProcessBaseConfigurationControl(TryCast(configuration, QuickProcessBase)))

            ' The life-cycle action base is tested first. Then come the item, file and
            ' custom-object checks, in that order, each appending its own control.
            If TypeOf configuration Is LifeCycleChangeActionBase Then configurationControls.Add(New LifeCycleChangeActionBaseConfigurationControl(TryCast(configuration, LifeCycleChangeActionBase)))
            If TypeOf configuration Is LifeCycleChangeActionItem Then configurationControls.Add(New LifeCycleChangeActionItemConfigurationControl(TryCast(configuration, LifeCycleChangeActionItem)))
            If TypeOf configuration Is LifeCycleChangeActionFile Then configurationControls.Add(New LifeCycleChangeActionFileConfigurationControl(TryCast(configuration, LifeCycleChangeActionFile)))
            If TypeOf configuration Is LifeCycleChangeActionCustomObject Then configurationControls.Add(New LifeCycleChangeActionCustomObjectConfigurationControl(TryCast(configuration, LifeCycleChangeActionCustomObject)))

            ' JobScheduledBase is also the parameter type of AddScheduledJob and
            ' DeleteScheduledJob. So any non-Nothing job those methods handle gets at least this
            ' control when it is passed in here.
            If TypeOf configuration Is JobScheduledBase Then configurationControls.Add(New JobScheduledBaseConfigurationControl(TryCast(configuration, JobScheduledBase)))
            ' The job-route schedule check is followed by the routing and router checks. An object
            ' passing several of them gets their controls in this order.
            If TypeOf configuration Is JobScheduledJobRoute Then configurationControls.Add(New JobScheduledJobRouteConfigurationControl(TryCast(configuration, JobScheduledJobRoute)))
            If TypeOf configuration Is JobRouting Then configurationControls.Add(New JobRoutingConfigurationControl(TryCast(configuration, JobRouting)))
            If TypeOf configuration Is JobRouter Then configurationControls.Add(New JobRouterConfigurationControl(TryCast(configuration, JobRouter)))

            ' The purge checks mirror the route group: the scheduled purge first, then purging,
            ' then purger.
            If TypeOf configuration Is JobScheduledJobPurge Then configurationControls.Add(New JobScheduledJobPurgeConfigurationControl(TryCast(configuration, JobScheduledJobPurge)))
            If TypeOf configuration Is JobPurging Then configurationControls.Add(New JobPurgingConfigurationControl(TryCast(configuration, JobPurging)))
            If TypeOf configuration Is JobPurger Then configurationControls.Add(New JobPurgerConfigurationControl(TryCast(configuration, JobPurger)))

            ' The iTools extension check stands alone. It appends its control before any
            ' naming-scheme control.
            If TypeOf configuration Is iToolsExtensionBase Then configurationControls.Add(New iToolsExtensionBaseConfigurationControl(TryCast(configuration, iToolsExtensionBase)))
            ' The naming-scheme checks run base first, then one per part kind. For example, a
            ' static part that matches the base gets [NamingSchemeItemBaseConfigurationControl,
            ' NamingSchemeItemStaticConfigurationControl].
            If TypeOf configuration Is NamingSchemeItemBase Then configurationControls.Add(New NamingSchemeItemBaseConfigurationControl(TryCast(configuration, NamingSchemeItemBase)))
            If TypeOf configuration Is NamingSchemeItemStatic Then configurationControls.Add(New NamingSchemeItemStaticConfigurationControl(TryCast(configuration, NamingSchemeItemStatic)))
            If TypeOf configuration Is NamingSchemeItemPropertyVault Then configurationControls.Add(New NamingSchemeItemPropertyVaultConfigurationControl(TryCast(configuration, NamingSchemeItemPropertyVault)))
            If TypeOf configuration Is NamingSchemeItemParentName Then configurationControls.Add(New NamingSchemeItemParentNameConfigurationControl(TryCast(configuration, NamingSchemeItemParentName)))
            If TypeOf configuration Is NamingSchemeItemParentExtension Then configurationControls.Add(New NamingSchemeItemParentExtensionConfigurationControl(TryCast(configuration, NamingSchemeItemParentExtension)))
            If TypeOf configuration Is NamingSchemeItemAttachmentName Then configurationControls.Add(New NamingSchemeItemAttachmentNameConfigurationControl(TryCast(configuration, NamingSchemeItemAttachmentName)))
            If TypeOf configuration Is NamingSchemeItemAttachmentExtension Then configurationControls.Add(New NamingSchemeItemAttachmentExtensionConfigurationControl(TryCast(configuration, NamingSchemeItemAttachmentExtension)))
            If TypeOf configuration Is NamingSchemeItemVariable Then configurationControls.Add(New NamingSchemeItemVariableConfigurationControl(TryCast(configuration, NamingSchemeItemVariable)))
            If TypeOf configuration Is NamingSchemeItemModelStateName Then configurationControls.Add(New NamingSchemeItemModelStateNameConfigurationControl(TryCast(configuration, NamingSchemeItemModelStateName)))
            ' The parent-item property check is last among the naming parts. Its control follows
            ' any other naming control the same object matches.
            If TypeOf configuration Is NamingSchemeItemPropertyVaultParentItem Then configurationControls.Add(New NamingSchemeItemPropertyVaultParentItemConfigurationControl(TryCast(configuration, NamingSchemeItemPropertyVaultParentItem)))

            ' The path-scheme group repeats the base-then-kind pattern of the naming group, with
            ' its own control types.
            If TypeOf configuration Is PathSchemeItemBase Then configurationControls.Add(New PathSchemeItemBaseConfigurationControl(TryCast(configuration, PathSchemeItemBase)))
            If TypeOf configuration Is PathSchemeItemStatic Then configurationControls.Add(New PathSchemeItemStaticConfigurationControl(TryCast(configuration, PathSchemeItemStatic)))
            If TypeOf configuration Is PathSchemeItemPropertyVault Then configurationControls.Add(New PathSchemeItemPropertyVaultConfigurationControl(TryCast(configuration, PathSchemeItemPropertyVault)))
            ' String replacement has a check only in the path-scheme group. An object gets this
            ' control only if it passes this TypeOf check, whatever naming checks it matched.
            If TypeOf configuration Is PathSchemeItemStringReplacer Then configurationControls.Add(New PathSchemeItemStringReplacerConfigurationControl(TryCast(configuration, PathSchemeItemStringReplacer)))
            If TypeOf configuration Is PathSchemeItemVariable Then configurationControls.Add(New PathSchemeItemVariableConfigurationControl(TryCast(configuration, PathSchemeItemVariable)))

            ' The computer and computer-group checks are independent. An object passing both gets
            ' the computer control first.
            If TypeOf configuration Is ComputerBase Then configurationControls.Add(New ComputerBaseConfigurationControl(TryCast(configuration, ComputerBase)))
            If TypeOf configuration Is ComputerGroupBase Then configurationControls.Add(New ComputerGroupBaseConfigurationControl(TryCast(configuration, ComputerGroupBase)))

            ' The user and user-group checks follow the same independent pattern as the computer
            ' checks above.
            If TypeOf configuration Is UserBase Then configurationControls.Add(New UserBaseConfigurationControl(TryCast(configuration, UserBase)))
            If TypeOf configuration Is UserGroupBase Then configurationControls.Add(New UserGroupBaseConfigurationControl(TryCast(configuration, UserGroupBase)))

            ' The validator base control comes before the file validator control for an object
            ' matching both.
            If TypeOf configuration Is AttachmentValidatorBase Then configurationControls.Add(New AttachmentValidatorBaseConfigurationControl(TryCast(configuration, AttachmentValidatorBase)))
            ' The control type here is spelled "AttachmentValidate", while the checked type is
            ' "AttachmentValidator". Searches by the checked type's name will miss this control.
            If TypeOf configuration Is AttachmentValidatorFile Then configurationControls.Add(New AttachmentValidateFileConfigurationControl(TryCast(configuration, AttachmentValidatorFile)))

            ' Raised after all built-in checks, so controls added by handlers always come last.
            ' With no handlers attached, RaiseEvent does nothing.
            RaiseEvent OnToCommonConfigurationControls(configuration, configurationControls)

            ' ToArray takes a snapshot, so a handler that keeps a reference to the list cannot
            ' change the returned result afterwards.
            Return configurationControls.ToArray()
        End Function

        ''' <summary>
        ''' Registers the job on the server only. JobsScheduled and its saved copy are not touched
        ''' here. DisplayName becomes the server job name, and DeleteScheduledJob later finds the
        ''' server entry by that name.
        ''' </summary>
        Public Shared Sub AddScheduledJob(ByVal job As JobScheduledBase)
            ' ExecutionDate and ExecutionTime are joined with one space and must match "yyyy-MM-dd
            ' HH:mm" exactly. HH is a two-digit 24-hour value, so "07:30" parses but "7:30" or
            ' "7:30 AM" throws FormatException before the server is called. The invariant culture
            ' keeps parsing the same on every machine. The result has DateTimeKind.Unspecified.
            Dim executionDateTime As DateTime = DateTime.ParseExact(String.Format("{0} {1}", job.ExecutionDate, job.ExecutionTime), "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
            ' DirectCast needs the result of ToJobParameters to really be a JobParam array, or an
            ' InvalidCastException is thrown. Priority and ExecutionInterval are passed through
            ' without checks.
            VaultService.Instance.Connection.WebServiceManager.JobService.AddScheduledJob(job.DisplayName, job.Description, DirectCast(ExtensionMethods.ToJobParameters(job.Parameters), JobParam()), job.Priority, executionDateTime, job.ExecutionInterval)
        End Sub

        ''' <summary>
        ''' Removes the job from the server, then from the local list, then saves the list. The
        ''' local removal and the save run even when no server job matches.
        ''' </summary>
        Public Shared Sub DeleteScheduledJob(ByVal job As JobScheduledBase)
            ' The server list is fetched fresh on every delete, so a job added or removed
            ' elsewhere is seen here.
            Dim scheduledJobs As SchedJob() = VaultService.Instance.Connection.WebServiceManager.JobService.GetScheduledJobs()
            ' A Nothing result is swapped for an empty sequence so the lookup below finds nothing
            ' instead of failing.
            If scheduledJobs Is Nothing Then
                ' The cast keeps the variable's declared array type. FirstOrDefault on an empty
                ' array then returns Nothing, and the server delete is skipped.
                scheduledJobs = DirectCast(Enumerable.Empty(Of SchedJob)(), SchedJob())
            End If

            ' Matches only by exact name equality with DisplayName, and only the first match is
            ' taken. If several server jobs share that name, one call deletes just one of them.
            Dim scheduledJob As SchedJob = scheduledJobs.FirstOrDefault(Function(x) x.Name = job.DisplayName)
            ' With no matching server job, nothing is deleted on the server and no error is
            ' raised.
            If scheduledJob IsNot Nothing Then
                ' There is no Try block. If this server call throws, the exception leaves the
                ' method before the local list is touched or saved, so local and server state stay
                ' as they were.
                VaultService.Instance.Connection.WebServiceManager.JobService.DeleteScheduledJob(scheduledJob.Id)
            End If

            ' Uses reference identity (Is), not name or value equality. A different object with
            ' the same settings is not removed, and the local list is left as it was.
            Dim jobScheduled As Object = JobsScheduled.FirstOrDefault(Function(x) x Is job)
            ' This is reached only after the server lookup and any server delete have returned.
            ' The local change therefore always follows the server change, never precedes it.
            If jobScheduled IsNot Nothing Then
                ' Remove is given the element found by the identity lookup. At most one entry
                ' leaves the list on each call to this method.
                JobsScheduled.Remove(jobScheduled)
            End If

            ' The whole list is saved under the scheduled-jobs storage key on every call, even
            ' when nothing was removed.
            SaveVaultData(JobsScheduled, JobsScheduledConfigurationVaultStorageKey)
        End Sub
    End Class
End Namespace
