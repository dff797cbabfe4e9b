' Builds the default lists of scheduled jobs, jobs, quick actions, attachment collectors,
' synchronizations, lifecycle actions, validators, scheme items and uses filters, and loads error
' codes once from a file. Every GetNew function follows the same path: create a fresh list, add
' hard-coded defaults (in two of them, some defaults depend on
' VaultService.Instance.IsProfessional), raise a matching shared event, then return the list. Each
' event's delegate takes the list ByRef, so subscribers can extend, trim, reorder or replace it.
' Subscribers must be attached before a GetNew call, because the event fires only during that
' call. The list functions keep no state of their own between calls; ErrorCodes is the only cached
' value here.
Imports System.IO
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils

Namespace Services
    Partial Public Class ConfigurationService
        Inherits Zalnomex.Common.Services.ConfigurationService

#Region "Validate lists"
        ''' <summary>
        ''' Handlers get the scheduled-job list by reference, so they can add, remove or replace
        ''' jobs before the NoEntityJob pass below runs over whatever list they leave behind.
        ''' </summary>
        Public Delegate Sub OnGetJobsScheduledListEventHandler(ByRef jobScheduledBases As List(Of JobScheduledBase))
        ''' <summary>
        ''' Creates a purge job and a route job, both with ExecutionInterval 10, and lets
        ''' subscribers change the list. It then makes sure each job in the final list has a
        ''' parameter named NoEntityJob. With no subscribers, the result has exactly these two jobs,
        ''' each carrying that parameter.
        ''' </summary>
        Public Shared Function GetNewJobsScheduledList() As List(Of JobScheduledBase)
            Dim result As New List(Of JobScheduledBase)

            Dim jobScheduledJobPurge As New JobScheduledJobPurge With {.ExecutionInterval = 10}
            result.Add(jobScheduledJobPurge)

            Dim jobScheduledJobRoute As New JobScheduledJobRoute With {.ExecutionInterval = 10}
            result.Add(jobScheduledJobRoute)

            ' The event is raised before the parameter loop, so jobs added by subscribers also get
            ' the NoEntityJob parameter. If it were raised after the loop, those jobs would be
            ' returned without it.
            RaiseEvent OnGetJobsScheduledList(result)

            For Each jobScheduledBase As JobScheduledBase In result
                ' The name check keeps the parameter unique. A job that already has a NoEntityJob
                ' entry, for example one added by a subscriber, keeps its existing value and no
                ' duplicate is appended.
                If Not jobScheduledBase.Parameters.Any(Function(x) x.Name = "NoEntityJob") Then
                    ' Add no entity parameter
                    jobScheduledBase.Parameters.Add(New JobParameter() With {
                        .Name = "NoEntityJob",
                        .Value = "NoEntityJob"
                    })
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Handlers receive the job list by reference after every default is in place, so they can
        ''' append custom jobs, edit or drop defaults, or substitute a different list, which is then
        ''' returned.
        ''' </summary>
        Public Delegate Sub OnGetJobsListEventHandler(ByRef jobBases As List(Of JobBase))
        ''' <summary>
        ''' Builds the default job catalogue in a fixed order; the count depends on the edition: 49
        ''' jobs when IsProfessional is False and 56 when it is True (six extra in the first edition
        ''' block, one in the second). Each job is created by name, usually restricted by one or
        ''' more condition lists, and given a description.
        ''' </summary>
        Public Shared Function GetNewJobsList() As List(Of JobBase)
            Dim result As New List(Of JobBase)

            Dim jobQueueJobGroups As New JobBase("PreProcessFile")
            ' Condition lists are added as Clone results, not as the shared list properties
            ' themselves. As far as Clone returns a separate copy, later edits to one job's
            ' conditions then stay with that job and do not reach other jobs or the shared
            ' definitions.
            jobQueueJobGroups.ConditionLists.Add(OnlyFilesConditionList.Clone)
            jobQueueJobGroups.Description = "Sends files to iTools Jobprocessor for processing."
            result.Add(jobQueueJobGroups)

            ' The edition-dependent jobs are placed at two points: the item, change-order and
            ' custom-object jobs go directly after PreProcessFile, and DetachAttachmentsFromItem
            ' goes after the document job. The order of the list therefore differs between
            ' editions.
            If VaultService.Instance.IsProfessional Then
                Dim isJobQueueJobGroups As New JobBase("PreProcessItem")
                isJobQueueJobGroups.ConditionLists.Add(OnlyItemsConditionList.Clone)
                isJobQueueJobGroups.Description = "Sends items to iTools Jobprocessor for processing."
                result.Add(isJobQueueJobGroups)

                Dim jobQueueJobGroups1 As New JobBase("PreProcessChangeOrder")
                jobQueueJobGroups1.ConditionLists.Add(OnlyChangeOrdersConditionList.Clone)
                jobQueueJobGroups1.Description = "Sends change orders to iTools Jobprocessor for processing."
                result.Add(jobQueueJobGroups1)

                Dim jobQueueJobGroups2 As New JobBase("PreProcessCustomObject")
                jobQueueJobGroups2.ConditionLists.Add(OnlyCustomObjectsConditionList.Clone)
                jobQueueJobGroups2.Description = "Sends custom objects to iTools Jobprocessor for processing."
                result.Add(jobQueueJobGroups2)

                Dim sendItemToiConnect As New JobBase("iConnect.Jobserver.Addin.Items.Connect")
                sendItemToiConnect.ConditionLists.Add(OnlyItemsConditionList.Clone)
                sendItemToiConnect.Description = "Sends items to iConnect for processing."
                result.Add(sendItemToiConnect)

                Dim sendStatusUpdateToiConnect As New JobBase("iConnect.Jobserver.Addin.Items.StatusUpdate")
                sendStatusUpdateToiConnect.ConditionLists.Add(OnlyItemsConditionList.Clone)
                sendStatusUpdateToiConnect.Description = "Sends a status change to iConnect for processing."
                result.Add(sendStatusUpdateToiConnect)

                Dim sendChangeOrderToiConnect As New JobBase("iConnect.Jobserver.Addin.ChangeOrder.Connect")
                sendChangeOrderToiConnect.ConditionLists.Add(OnlyChangeOrdersConditionList.Clone)
                sendChangeOrderToiConnect.Description = "Sends change orders to iConnect for processing."
                result.Add(sendChangeOrderToiConnect)
            End If

            ' Added in every edition, between the two edition-dependent blocks.
            Dim sendDocumentToiConnect As New JobBase("iConnect.Jobserver.Addin.Documents.Connect")
            sendDocumentToiConnect.ConditionLists.Add(OnlyFilesConditionList.Clone)
            sendDocumentToiConnect.Description = "Sends documents to iConnect for processing."
            result.Add(sendDocumentToiConnect)

            ' Second edition check. When it is False, QueueJobGroup follows the document job
            ' directly.
            If VaultService.Instance.IsProfessional Then
                Dim detachAttachmentsFromItem As New JobBase("DetachAttachmentsFromItem")
                detachAttachmentsFromItem.ConditionLists.Add(OnlyItemsConditionList.Clone)
                detachAttachmentsFromItem.Description = "Detach attachments from item."
                result.Add(detachAttachmentsFromItem)
            End If

            ' No condition list is added here, nor for Image.Create and EntityToDisc.File further
            ' down. Unless the JobBase constructor supplies one, these three jobs start with an
            ' empty ConditionLists collection.
            Dim queueJobGroups As New JobBase("QueueJobGroup")
            queueJobGroups.Description = "Queue new jobs via jobgroups."
            result.Add(queueJobGroups)

            Dim createPdfDwg As New JobBase("Autodesk.Vault.PDF.Create.dwg")
            createPdfDwg.Description = "Creates pdf's of AutoCAD drawing."
            ' This job and the next one are the only defaults given an UpdateViewOption parameter,
            ' set to False. Every other job starts with whatever parameters its constructor
            ' creates.
            createPdfDwg.Parameters.Add(New JobParameter("UpdateViewOption", False))
            createPdfDwg.ConditionLists.Add(AutocadDwgConditionList.Clone)
            result.Add(createPdfDwg)

            Dim createPdfIdw As New JobBase("Autodesk.Vault.PDF.Create.idw")
            createPdfIdw.Description = "Creates pdf's of Inventor drawing."
            createPdfIdw.Parameters.Add(New JobParameter("UpdateViewOption", False))
            createPdfIdw.ConditionLists.Add(InventorIdwsConditionList.Clone)
            result.Add(createPdfIdw)

            Dim createDwfIpt As New JobBase("Autodesk.Vault.DWF.Create.ipt")
            createDwfIpt.Description = "Creates dwf's of Inventor part."
            createDwfIpt.ConditionLists.Add(InventorPartsConditionList.Clone)
            result.Add(createDwfIpt)

            Dim createDwfIam As New JobBase("Autodesk.Vault.DWF.Create.iam")
            createDwfIam.Description = "Creates dwf's of Inventor assembly."
            createDwfIam.ConditionLists.Add(InventorAssembliesConditionList.Clone)
            result.Add(createDwfIam)

            Dim createDwfIpn As New JobBase("Autodesk.Vault.DWF.Create.ipn")
            createDwfIpn.Description = "Creates dwf's of Inventor presentation."
            createDwfIpn.ConditionLists.Add(InventorPresentationsConditionList.Clone)
            result.Add(createDwfIpn)

            Dim createDwfIdw As New JobBase("Autodesk.Vault.DWF.Create.idw")
            createDwfIdw.Description = "Creates dwf's of Inventor idw drawing."
            createDwfIdw.ConditionLists.Add(InventorIdwsConditionList.Clone)
            result.Add(createDwfIdw)

            Dim createDwfDwg As New JobBase("Autodesk.Vault.DWF.Create.dwg")
            createDwfDwg.Description = "Creates dwf's of dwg."
            createDwfDwg.ConditionLists.Add(DwgsConditionList.Clone)
            result.Add(createDwfDwg)

            Dim createDwfSldPrt As New JobBase("Autodesk.Vault.DWF.Create.sldprt")
            createDwfSldPrt.Description = "Creates dwf's of solidwork part."
            createDwfSldPrt.ConditionLists.Add(SolidworksPartsConditionList.Clone)
            result.Add(createDwfSldPrt)

            Dim createDwfSldAsm As New JobBase("Autodesk.Vault.DWF.Create.sldasm")
            createDwfSldAsm.Description = "Creates dwf's of solidwork assembly."
            createDwfSldAsm.ConditionLists.Add(SolidworksAssembliesConditionList.Clone)
            result.Add(createDwfSldAsm)

            Dim createDwfslddrw As New JobBase("Autodesk.Vault.DWF.Create.slddrw")
            createDwfslddrw.Description = "Creates dwf's of solidwork drawing."
            createDwfslddrw.ConditionLists.Add(SolidworksDrawingsConditionList.Clone)
            result.Add(createDwfslddrw)

            ' These four jobs draw on the same condition list property, but each gets its own
            ' clone. Narrowing the conditions of one job therefore leaves the other three as they
            ' are, given that Clone copies.
            Dim createPdf As New JobBase("Autocad.Create.pdf")
            createPdf.ConditionLists.Add(AutocadDwgConditionList.Clone)
            createPdf.Description = "Creates pdf's of AutoCAD drawing."
            result.Add(createPdf)

            Dim createPdfElectrical As New JobBase("Autocad.Create.ElectricalProject.pdf")
            createPdfElectrical.ConditionLists.Add(AutocadElectricalConditionList.Clone)
            createPdfElectrical.Description = "Creates merged pdf of AutoCAD Electrical project drawing(s)."
            result.Add(createPdfElectrical)

            Dim createDwf As New JobBase("Autocad.Create.dwf")
            createDwf.ConditionLists.Add(AutocadDwgConditionList.Clone)
            createDwf.Description = "Creates dwf's of AutoCAD drawing."
            result.Add(createDwf)

            Dim createDxf As New JobBase("Autocad.Create.dxf")
            createDxf.ConditionLists.Add(AutocadDwgConditionList.Clone)
            createDxf.Description = "Creates dxf's of AutoCAD drawing."
            result.Add(createDxf)

            Dim createDwg As New JobBase("Autocad.Create.dwg")
            createDwg.ConditionLists.Add(AutocadDwgConditionList.Clone)
            createDwg.Description = "Creates dwg's of AutoCAD drawing."
            result.Add(createDwg)

            Dim createInventorPdf As New JobBase("Inventor.Create.pdf")
            createInventorPdf.ConditionLists.Add(InventorDrawingsConditionList.Clone)
            createInventorPdf.Description = "Creates pdf's of Inventor drawing."
            result.Add(createInventorPdf)

            Dim createInventorPdf3d As New JobBase("Inventor.Create.pdf3d")
            createInventorPdf3d.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorPdf3d.Description = "Creates 3d-pdf's of Inventor drawing."
            result.Add(createInventorPdf3d)

            ' This is the only job given two condition lists: a cloned file list narrowed by an
            ' extension condition, and a cloned provider list. How several lists on one job
            ' combine is decided wherever ConditionLists is evaluated.
            Dim createInventorDwf As New JobBase("Inventor.Create.dwf")
            ' Cloning before the Add below keeps the extra extension condition on this job's copy.
            ' Added to the shared list instead, it would show up in every later use of that list,
            ' including other jobs built on the next call.
            Dim inventorFilesConditionListAndExt As ConditionList = InventorFilesConditionList.Clone
            ' The new condition uses Contains against the Extension property definition, not
            ' equality, so any extension value that has "dwg" as a substring satisfies it.
            inventorFilesConditionListAndExt.Conditions.Add(New Models.Condition() With {
                .PropertyDefinition = "Extension".ToPropertyDefinition,
                .ValidationCondition = Enums.Condition.Contains,
                .Value = "dwg"
            })
            createInventorDwf.ConditionLists.Add(inventorFilesConditionListAndExt)
            createInventorDwf.ConditionLists.Add(InventorProviderConditionList.Clone)
            createInventorDwf.Description = "Creates dwf's of Inventor drawing."
            result.Add(createInventorDwf)

            Dim createInventorRvt As New JobBase("Inventor.Create.rfa")
            createInventorRvt.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorRvt.Description = "Creates rfa's of Inventor model."
            result.Add(createInventorRvt)

            Dim createInventorIfc As New JobBase("Inventor.Create.ifc")
            createInventorIfc.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorIfc.Description = "Creates ifc's of Inventor model."
            result.Add(createInventorIfc)

            Dim createInventorAdsk As New JobBase("Inventor.Create.adsk")
            createInventorAdsk.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorAdsk.Description = "Creates adsk's of Inventor model."
            result.Add(createInventorAdsk)

            Dim createInventorSat As New JobBase("Inventor.Create.sat")
            createInventorSat.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorSat.Description = "Creates sat's of Inventor model."
            result.Add(createInventorSat)

            Dim createInventorStp As New JobBase("Inventor.Create.stp")
            createInventorStp.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorStp.Description = "Creates stp's of Inventor model."
            result.Add(createInventorStp)

            Dim createInventorIgs As New JobBase("Inventor.Create.igs")
            createInventorIgs.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorIgs.Description = "Creates igs's of Inventor model."
            result.Add(createInventorIgs)

            Dim createInventorJt As New JobBase("Inventor.Create.jt")
            createInventorJt.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorJt.Description = "Creates jt's of Inventor model."
            result.Add(createInventorJt)

            Dim createInventorXt As New JobBase("Inventor.Create.x_t")
            createInventorXt.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorXt.Description = "Creates x_t's of Inventor model."
            result.Add(createInventorXt)

            Dim createInventorXb As New JobBase("Inventor.Create.x_b")
            createInventorXb.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorXb.Description = "Creates x_b's of Inventor model."
            result.Add(createInventorXb)

            Dim createInventorStl As New JobBase("Inventor.Create.stl")
            createInventorStl.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorStl.Description = "Creates stl's of Inventor model."
            result.Add(createInventorStl)

            Dim createInventorObj As New JobBase("Inventor.Create.obj")
            createInventorObj.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorObj.Description = "Creates obj's of Inventor model."
            result.Add(createInventorObj)

            Dim createInventorDxf As New JobBase("Inventor.Create.SheetMetal.dxf")
            createInventorDxf.ConditionLists.Add(InventorPartsConditionList.Clone)
            createInventorDxf.Description = "Creates dxf's of Inventor sheet metal model."
            result.Add(createInventorDxf)

            Dim createInventorDwg As New JobBase("Inventor.Create.dwg")
            createInventorDwg.ConditionLists.Add(InventorDrawingsConditionList.Clone)
            createInventorDwg.Description = "Creates AutoCAD dwg's of Inventor drawing."
            result.Add(createInventorDwg)

            Dim createInventorDwg3d As New JobBase("Inventor.Create.dwg3d")
            createInventorDwg3d.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorDwg3d.Description = "Creates AutoCAD 3d dwg's of Inventor model."
            result.Add(createInventorDwg3d)

            Dim createInventorDxf2d As New JobBase("Inventor.Create.dxf")
            createInventorDxf2d.ConditionLists.Add(InventorDrawingsConditionList.Clone)
            createInventorDxf2d.Description = "Creates dxf's of Inventor drawing."
            result.Add(createInventorDxf2d)

            Dim createInventorImages As New JobBase("Inventor.Create.image")
            createInventorImages.ConditionLists.Add(InventorModelsConditionList.Clone)
            createInventorImages.Description = "Creates images of Inventor models."
            result.Add(createInventorImages)

            Dim print As New JobBase("Inventor.print")
            print.ConditionLists.Add(InventorDrawingsConditionList.Clone)
            print.Description = "Print's Inventor drawing."
            result.Add(print)

            Dim runiLogicRules As New JobBase("Inventor.iLogic")
            runiLogicRules.ConditionLists.Add(InventorProviderConditionList.Clone)
            runiLogicRules.Description = "Run iLogic rules on inventor document."
            result.Add(runiLogicRules)

            Dim images As New JobBase("Image.Create")
            images.Description = "Creates images."
            result.Add(images)

            Dim exportFile As New JobBase("EntityToDisc.File")
            exportFile.Description = "Exports files to external disc."
            result.Add(exportFile)

            Dim watermark As New JobBase("Watermark.pdf")
            ' AttachmentType.pdf.ToString yields the enum member name "pdf". This is the same
            ' string that GetNewAttachmentCollectorsList passes literally to
            ' ExtensionConditionList.
            watermark.ConditionLists.Add(ExtensionConditionList(AttachmentType.pdf.ToString).Clone)
            watermark.Description = "Watermarks pdf's."
            result.Add(watermark)

            Dim deleteAttachment As New JobBase("EntityDelete.Attachment")
            deleteAttachment.ConditionLists.Add(OnlyFilesConditionList.Clone)
            deleteAttachment.Description = "Deletes attachments."
            result.Add(deleteAttachment)

            Dim createPdfWord As New JobBase("Word.Create.pdf")
            createPdfWord.ConditionLists.Add(WordDocumentsConditionList.Clone)
            createPdfWord.Description = "Creates pdf's of word document."
            result.Add(createPdfWord)

            Dim createPdfExcel As New JobBase("Excel.Create.pdf")
            createPdfExcel.ConditionLists.Add(ExcelDocumentsConditionList.Clone)
            createPdfExcel.Description = "Creates pdf's of excel document."
            result.Add(createPdfExcel)

            Dim createPdfVisio As New JobBase("Visio.Create.pdf")
            createPdfVisio.ConditionLists.Add(VisioDocumentsConditionList.Clone)
            createPdfVisio.Description = "Creates pdf's of visio document."
            result.Add(createPdfVisio)

            Dim createPdfPowerpoint As New JobBase("Powerpoint.Create.pdf")
            createPdfPowerpoint.ConditionLists.Add(PowerpointDocumentsConditionList.Clone)
            createPdfPowerpoint.Description = "Creates pdf's of powerpoint document."
            result.Add(createPdfPowerpoint)

            ' These two item jobs sit outside both IsProfessional checks, so they are present in
            ' every edition even though they use the items condition list.
            Dim updateItem As New JobBase("Item.Update")
            updateItem.ConditionLists.Add(OnlyItemsConditionList.Clone)
            updateItem.Description = "Updates item."
            result.Add(updateItem)

            Dim updateItemDefinition As New JobBase("Item.Update.Definition")
            updateItemDefinition.ConditionLists.Add(OnlyItemsConditionList.Clone)
            updateItemDefinition.Description = "Updates item definition."
            result.Add(updateItemDefinition)

            ' Raised last, so subscribers see the complete edition-specific list. With no
            ' subscribers, RaiseEvent does nothing and the defaults are returned unchanged.
            RaiseEvent OnGetJobsList(result)

            Return result
        End Function

        Public Delegate Sub OnGetQuickProjectsListEventHandler(ByRef jobBases As List(Of QuickProjectBase))
        ''' <summary>
        ''' Same pattern with a single default. A new QuickProjectFolder is created on every call,
        ''' so callers can edit the result without affecting later calls.
        ''' </summary>
        Public Shared Function GetNewQuickProjectsList() As List(Of QuickProjectBase)
            Dim result As New List(Of QuickProjectBase)

            result.Add(New QuickProjectFolder("Quick project folder"))

            RaiseEvent OnGetQuickProjectsList(result)

            Return result
        End Function

        Public Delegate Sub OnGetQuickNewsListEventHandler(ByRef quickNewBases As List(Of QuickNewBase))
        ''' <summary>
        ''' Two defaults in a fixed order, file before folder. Subscribers can reorder or extend
        ''' them through the ByRef list.
        ''' </summary>
        Public Shared Function GetNewQuickNewsList() As List(Of QuickNewBase)
            Dim result As New List(Of QuickNewBase)

            result.Add(New QuickNewFile("Quick new file"))
            result.Add(New QuickNewFolder("Quick new folder"))

            RaiseEvent OnGetQuickNewsList(result)

            Return result
        End Function

        Public Delegate Sub OnGetQuickProcessesListEventHandler(ByRef quickProcessBases As List(Of QuickProcessBase))
        ''' <summary>
        ''' Returns one QuickProcess default plus whatever subscribers of OnGetQuickProcessesList
        ''' add or change.
        ''' </summary>
        Public Shared Function GetNewQuickPocessesList() As List(Of QuickProcessBase)
            Dim result As New List(Of QuickProcessBase)

            result.Add(New QuickProcess("Quick process"))

            RaiseEvent OnGetQuickProcessesList(result)

            Return result
        End Function

        Public Delegate Sub OnGetAttachmentCollectorsListEventHandler(ByRef attachmentCollectorBases As List(Of AttachmentCollectorBase))
        Public Shared Function GetNewAttachmentCollectorsList() As List(Of AttachmentCollectorBase)
            Dim result As New List(Of AttachmentCollectorBase)

            ' The general collector is built from the base class with no attachment conditions
            ' added here. The PDF collector that follows is the one given an extension condition.
            result.Add(New AttachmentCollectorBase("General attachment collector"))

            Dim attachmentCollectorPdf As New AttachmentCollectorPdf("Pdf attachment collector")
            ' The cloned "pdf" extension list goes into AttachmentPropertyConditionLists, a
            ' different collection from the ConditionLists used on jobs. Because it is a clone,
            ' the shared extension list stays unchanged.
            attachmentCollectorPdf.AttachmentPropertyConditionLists.Add(ExtensionConditionList("pdf").Clone)
            result.Add(attachmentCollectorPdf)

            RaiseEvent OnGetAttachmentCollectorsList(result)

            Return result
        End Function

        Public Delegate Sub OnGetSynchronizationsListEventHandler(ByRef synchronizationBases As List(Of SynchronizationBase))
        Public Shared Function GetNewSynchronizationsList() As List(Of SynchronizationBase)
            Dim result As New List(Of SynchronizationBase)

            ' Folder before file. With no subscribers, the result holds exactly these two entries.
            result.Add(New SynchronizationFolder("Synchronization folder"))
            result.Add(New SynchronizationFile("Synchronization file"))

            RaiseEvent OnGetSynchronizationsList(result)

            Return result
        End Function

        Public Delegate Sub OnGetLifeCycleChangeActionsListEventHandler(ByRef lifeCycleChangeActionBases As List(Of LifeCycleChangeActionBase))
        Public Shared Function GetNewLifeCycleChangeActionsList() As List(Of LifeCycleChangeActionBase)
            Dim result As New List(Of LifeCycleChangeActionBase)

            ' One action for each kind (item, file, custom object). Unlike in the job and
            ' uses-filter lists, none of these is gated by IsProfessional.
            result.Add(New LifeCycleChangeActionItem("Item action"))
            result.Add(New LifeCycleChangeActionFile("File action"))
            result.Add(New LifeCycleChangeActionCustomObject("Custom object action"))

            RaiseEvent OnGetLifeCycleChangeActionsList(result)

            Return result
        End Function

        Public Delegate Sub OnGetAttachmentValidateListEventHandler(ByRef attachmentValidatorBases As List(Of AttachmentValidatorBase))
        Public Shared Function GetNewAttachmentValidateList() As List(Of AttachmentValidatorBase)
            Dim result As New List(Of AttachmentValidatorBase)

            ' A single file validator is the only default before subscribers act.
            result.Add(New AttachmentValidatorFile("Validate file"))

            RaiseEvent OnGetAttachmentValidateList(result)

            Return result
        End Function

        Public Delegate Sub OnGetNamingSchemeItemsListEventHandler(ByRef namingSchemeItemBases As List(Of NamingSchemeItemBase))
        ''' <summary>
        ''' Nine naming-scheme item types, each made with its parameterless constructor. Callers
        ''' receive them in this order unless a subscriber changes it.
        ''' </summary>
        Public Shared Function GetNewNamingSchemeItemsList() As List(Of NamingSchemeItemBase)
            Dim result As New List(Of NamingSchemeItemBase)

            result.Add(New NamingSchemeItemStatic)
            result.Add(New NamingSchemeItemPropertyVault)
            result.Add(New NamingSchemeItemParentName)
            result.Add(New NamingSchemeItemParentExtension)
            result.Add(New NamingSchemeItemAttachmentName)
            result.Add(New NamingSchemeItemAttachmentExtension)
            result.Add(New NamingSchemeItemVariable)
            result.Add(New NamingSchemeItemModelStateName)
            result.Add(New NamingSchemeItemPropertyVaultParentItem)

            RaiseEvent OnGetNamingSchemeItemsList(result)

            Return result
        End Function

        Public Delegate Sub OnGetPathSchemeItemsListEventHandler(ByRef pathSchemeItemBases As List(Of PathSchemeItemBase))
        ''' <summary>
        ''' Four path-scheme item types. Compared with the naming-scheme list, there are no parent,
        ''' attachment or model-state parts, but there is a string replacer.
        ''' </summary>
        Public Shared Function GetNewPathSchemeItemsList() As List(Of PathSchemeItemBase)
            Dim result As New List(Of PathSchemeItemBase)

            result.Add(New PathSchemeItemStatic)
            result.Add(New PathSchemeItemPropertyVault)
            result.Add(New PathSchemeItemStringReplacer)
            result.Add(New PathSchemeItemVariable)

            RaiseEvent OnGetPathSchemeItemsList(result)

            Return result
        End Function

        Public Delegate Sub OnGetUsesFiltersListEventHandler(ByRef usesFilterBases As List(Of UsesFilterBase))
        Public Shared Function GetNewUsesFiltersList() As List(Of UsesFilterBase)
            Dim result As New List(Of UsesFilterBase)

            result.Add(New UsesFilterFile("Uses filter file"))
            ' The item filter is added only when IsProfessional is True. Before subscribers act,
            ' the list therefore holds one entry in one edition and two in the other.
            If VaultService.Instance.IsProfessional Then
                result.Add(New UsesFilterItem("Uses filter item"))
            End If

            RaiseEvent OnGetUsesFiltersList(result)

            Return result
        End Function
#End Region

#Region "More stuff"
        ''' <summary>
        ''' Backing store for ErrorCodes, where Nothing means not loaded yet. Once it is set, even
        ''' to an empty list, the file is never read again for the rest of the process.
        ''' </summary>
        Private Shared Property _errorCodes As List(Of ErrorCode)
        ''' <summary>
        ''' Loads error codes from ErrorCodesPath on first access and afterwards returns the same
        ''' cached list object. Items that callers add or remove therefore stay visible to every
        ''' later reader.
        ''' </summary>
        Public Shared ReadOnly Property ErrorCodes As List(Of ErrorCode)
            Get
                If _errorCodes Is Nothing Then
                    ' The list is assigned before the file is read. If ReadAllLines or an
                    ' ErrorCode constructor throws, the empty or partly filled list remains cached
                    ' and is returned on later accesses.
                    _errorCodes = New List(Of ErrorCode)

                    ' A missing file is reported to the user and the empty list stays cached.
                    ' Later accesses return zero codes without checking the file again or showing
                    ' another message.
                    If Not IO.File.Exists(ErrorCodesPath) Then
                        ' The WPF MessageBox.Show call blocks the calling thread until the user
                        ' closes the box, so the getter does not return before then.
                        System.Windows.MessageBox.Show($"File not found: {ErrorCodesPath}")
                    Else
                        ' Each line, blank ones included, becomes one ErrorCode through its string
                        ' constructor. A file of 12 lines yields 12 entries; how a line is parsed
                        ' is left to that constructor.
                        For Each line As String In IO.File.ReadAllLines(ErrorCodesPath)
                            _errorCodes.Add(New ErrorCode(line))
                        Next
                    End If
                End If

                Return _errorCodes
            End Get
        End Property
#End Region

    End Class
End Namespace
