Imports Autodesk.Connectivity.WebServices
Imports Xunit
Imports AttachDetach = Zalnomex.Common.Vault.Enums.AttachDetach
Imports ConditionType = Zalnomex.Common.Vault.Enums.Condition
Imports JobPurgeAction = Zalnomex.Common.Vault.Enums.JobPurgeAction
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Models

''' <summary>
''' The job processor's vault jobs (pre-processing, item updates, attachments, job groups, scheduled
''' jobs), each queued for an entity of a new store and run through the loader's job handler.
''' </summary>
Public Class VaultJobTests

	''' <summary>A new store whose working folder and Inventor project file are enforced, as every job requires.</summary>
	Private Shared Function NewStore() As Store
		' Each test starts from its own store. The Store constructor logs out any session still
		' open, so building it first keeps one test's cached data out of the next.
		Dim store As New Store()
		' The project file is added to the vault before UseProjectFile is given its vault path.
		' The path here and in the next call must match.
		store.AddFile("$/Designs.ipj")
		Host.Program.UseProjectFile(store.WebServices, "$/Designs.ipj")
		Return store
	End Function

	<Fact>
	Public Sub PreProcessFileSetsPropertiesAndQueuesItsJobs()
		Dim store = NewStore()
		Dim file = store.AddFile("$/Designs/Bracket.ipt")
		' The definition is made for the FILE class only. Its returned Id is used both in the
		' configuration and in the read-back at the end.
		Dim checkedBy = store.WebServices.PropertyService.AddPropertyDefinition("Checked By", DataType.Text, {"FILE"})
		' The callback's argument is cast to the pre-processor's configuration type, and its
		' SetProperties and Jobs lists are filled. These are the settings the job must apply.
		store.Configure(JobProcessorTests.Profile("PreProcessor - File", Sub(x)
																			 Dim configuration = CType(x, JobProcessorPreProcessorFile)
																			 configuration.SetProperties.Add(New SetProperty With {.PropertyDefinition = checkedBy, .PropertyValue = "Job processor"})
																			 configuration.Jobs.Add(New JobBase("Inventor.Create.pdf"))
																		 End Sub))

		' RunJob queues the job with the file's class and id, runs the processor, then looks the
		' job up by id among all jobs. Nothing means the job left the queue, so it succeeded.
		Dim failed = store.RunJob("PreProcessFile", "$/Designs/Bracket.ipt")

		' The failed job's status message becomes the assertion message, so a failure shows why.
		' When failed is Nothing, ?. yields Nothing and no message is needed.
		Assert.True(failed Is Nothing, failed?.StatusMsg)
		' Both the property value and the queued job are checked against the latest version found
		' by path, not the version AddFile returned.
		Dim latest = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.ipt"}).Single()
		Assert.Equal("Job processor", store.WebServices.PropertyService.GetProperties("FILE", {latest.Id}, {checkedBy.Id}).Single().Val)
		' GetJobsByDate with Integer.MaxValue and DateTime.MinValue asks for all queued jobs. The
		' pdf job must carry the latest version's id as EntityId.
		Assert.Contains(store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue), Function(x) x.Typ = "Inventor.Create.pdf" AndAlso x.ParamArray.Any(Function(p) p.Name = "EntityId" AndAlso p.Val = latest.Id.ToString()))
	End Sub


	<Fact>
	Public Sub PreProcessItemSetsPropertiesAndQueuesJobsForTheItemAndItsFiles()
		Dim store = NewStore()
		Dim file = store.AddFile("$/Designs/Bracket.ipt")
		' Main takes the store folder and a command with its arguments, as on a command line. Here
		' it makes item 000001 from the part file, the number every later lookup uses.
		Host.Program.Main({store.Folder, "item", "$/Designs/Bracket.ipt"})
		' Released and reopened: the state before the current one is Released.
		store.ChangeState(store.ChangeState(store.WebServices.ItemService.GetLatestItemByItemNumber("000001"), "Released"), "Work in Progress")
		Dim checkedBy = store.WebServices.PropertyService.AddPropertyDefinition("Checked By", DataType.Text, {"ITEM"})
		' State is found by its system name among the ITEM properties. The condition below
		' compares it with Released.
		Dim state = store.WebServices.PropertyService.GetPropertyDefinitionsByEntityClassId("ITEM").First(Function(x) x.SysName = "State")
		store.Configure(JobProcessorTests.Profile("PreProcessor - Item", Sub(x)
																			 Dim configuration = CType(x, JobProcessorPreProcessorItem)
																			 ' This previous-state list is met only because of
																			 ' the reopen above. The current state is Work in
																			 ' Progress, but the one before it is Released.
																			 configuration.PreviousStateConditionLists.Add(New ConditionList("Reopened") With {.Conditions = New ObjectModel.ObservableCollection(Of Condition) From {
																				 New Condition With {.PropertyDefinition = state, .ValidationCondition = ConditionType.Is, .Value = "Released"}}})
																			 configuration.SetProperties.Add(New SetProperty With {.PropertyDefinition = checkedBy, .PropertyValue = "Job processor"})
																			 configuration.Jobs.Add(New JobBase("Item.Update"))
																			 ' Jobs go to the item itself and FileJobs to its
																			 ' files. The asserts at the end check both kinds.
																			 configuration.FileJobs.Add(New JobBase("Inventor.Create.pdf"))
																		 End Sub))

		' The entity is given as item: plus its number. RunJob resolves it through
		' Host.Program.Resolve into a class id (Key) and an entity id (Value).
		Dim failed = store.RunJob("PreProcessItem", "item:000001")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		' The item is read again after the job, so its id is the one the job left as latest.
		Dim item = store.WebServices.ItemService.GetLatestItemByItemNumber("000001")
		Assert.Equal("Job processor", store.WebServices.PropertyService.GetProperties("ITEM", {item.Id}, {checkedBy.Id}).Single().Val)
		Dim queued = store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue)
		Assert.Contains(queued, Function(x) x.Typ = "Item.Update" AndAlso x.ParamArray.Any(Function(p) p.Name = "EntityId" AndAlso p.Val = item.Id.ToString()))
		' A file job must name both the file, by EntityId, and the item it came from, by
		' ParentItemId.
		Assert.Contains(queued, Function(x) x.Typ = "Inventor.Create.pdf" AndAlso x.ParamArray.Any(Function(p) p.Name = "EntityId" AndAlso p.Val = file.Id.ToString()) AndAlso
							x.ParamArray.Any(Function(p) p.Name = "ParentItemId" AndAlso p.Val = item.Id.ToString()))
	End Sub


	<Fact>
	Public Sub PreProcessChangeOrderSetsPropertiesAndQueuesJobsForItsItemsAndFiles()
		Dim store = NewStore()
		Dim file = store.AddFile("$/Designs/Bracket.ipt")
		Dim drawing = store.AddFile("$/Designs/Bracket.idw")
		Host.Program.Main({store.Folder, "item", "$/Designs/Bracket.ipt"})
		' The new co command makes change order CO-1, which is then resolved by its number through
		' co:CO-1.
		Host.Program.Main({store.Folder, "new", "co", "CO-1"})
		Dim item = store.WebServices.ItemService.GetLatestItemByItemNumber("000001")
		' EditChangeOrder opens the change order for editing. UpdateChangeOrder then adds the
		' item's master id in one list and the drawing's in another, with every other list
		' Nothing. The part file reaches the change order only through the item.
		Dim changeOrder = store.WebServices.ChangeOrderService.EditChangeOrder(Host.Program.Resolve(store.WebServices, "co:CO-1").Value)
		store.WebServices.ChangeOrderService.UpdateChangeOrder(changeOrder.Id, changeOrder.Num, changeOrder.Title, changeOrder.Descr, changeOrder.Deadline, {item.MasterId}, Nothing, Nothing, Nothing,
															   {drawing.MasterId}, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, Nothing, Nothing)
		Dim reason = store.WebServices.PropertyService.AddPropertyDefinition("Reason", DataType.Text, {"CO"})
		store.Configure(JobProcessorTests.Profile("PreProcessor - Change Order", Sub(x)
																					 Dim configuration = CType(x, JobProcessorPreProcessorChangeOrder)
																					 configuration.SetProperties.Add(New SetProperty With {.PropertyDefinition = reason, .PropertyValue = "Released by job"})
																					 configuration.ItemJobs.Add(New JobBase("Item.Update"))
																					 configuration.FileJobs.Add(New JobBase("Inventor.Create.pdf"))
																				 End Sub))

		Dim failed = store.RunJob("PreProcessChangeOrder", "co:CO-1")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Assert.Equal("Released by job", store.WebServices.PropertyService.GetProperties("CO", {changeOrder.Id}, {reason.Id}).Single().Val)
		Dim queued = store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue)
		' forChangeOrder matches a job by EntityId and by ParentChangeOrderId, so each assert
		' below stands for a job queued from this change order.
		Dim forChangeOrder = Function(job As Job, entityId As Long) job.ParamArray.Any(Function(p) p.Name = "EntityId" AndAlso p.Val = entityId.ToString()) AndAlso
																   job.ParamArray.Any(Function(p) p.Name = "ParentChangeOrderId" AndAlso p.Val = changeOrder.Id.ToString())
		Assert.Contains(queued, Function(x) x.Typ = "Item.Update" AndAlso forChangeOrder(x, item.Id))
		' The file job is expected for the drawing added to the change order, not for the part
		' behind the item.
		Assert.Contains(queued, Function(x) x.Typ = "Inventor.Create.pdf" AndAlso forChangeOrder(x, drawing.Id))
	End Sub

	<Fact>
	Public Sub PreProcessCustomObjectSetsPropertiesAndQueuesJobsForItsLinkedEntities()
		Dim store = NewStore()
		Dim file = store.AddFile("$/Designs/Bracket.ipt")
		' The new custent command makes custom object P-100 of type Project. Resolve gives its
		' entity id in Value, used below as a plain Long.
		Host.Program.Main({store.Folder, "new", "custent", "Project", "P-100"})
		Dim project = Host.Program.Resolve(store.WebServices, "custent:P-100").Value
		' The link from the custom object to the file is what makes the file one of its linked
		' entities, so the linked-entities job is queued for it.
		store.WebServices.DocumentService.AddLink(project, "FILE", file.Id, "")
		Dim customer = store.WebServices.PropertyService.AddPropertyDefinition("Customer", DataType.Text, {"CUSTENT"})
		store.Configure(JobProcessorTests.Profile("PreProcessor - Custom Object", Sub(x)
																					  Dim configuration = CType(x, JobProcessorPreProcessorCustomObject)
																					  configuration.SetProperties.Add(New SetProperty With {.PropertyDefinition = customer, .PropertyValue = "Zalnomex"})
																					  configuration.LinkedEntitiesJobs.Add(New JobBase("Inventor.Create.pdf"))
																				  End Sub))

		Dim failed = store.RunJob("PreProcessCustomObject", "custent:P-100")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Assert.Equal("Zalnomex", store.WebServices.PropertyService.GetProperties("CUSTENT", {project}, {customer.Id}).Single().Val)
		' The job must name the file by EntityId and the custom object by ParentCustomObjectId.
		Assert.Contains(store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue), Function(x) x.Typ = "Inventor.Create.pdf" AndAlso
							x.ParamArray.Any(Function(p) p.Name = "EntityId" AndAlso p.Val = file.Id.ToString()) AndAlso
							x.ParamArray.Any(Function(p) p.Name = "ParentCustomObjectId" AndAlso p.Val = project.ToString()))
	End Sub

	<Fact>
	Public Sub ItemUpdateLinksTheItemToTheLatestVersionOfItsFile()
		Dim store = NewStore()
		Dim file = store.AddFile("$/Designs/Bracket.ipt")
		Host.Program.Main({store.Folder, "item", "$/Designs/Bracket.ipt"})
		' ChangeState returns the file as the lifecycle change leaves it. The item was made from
		' the version before, and the job must move the item's primary link to this one.
		Dim released = store.ChangeState(file, "Released")
		' The item is kept as it was before the job, because the follow-up pdf job's EntityId is
		' checked against this id.
		Dim queuedFor = store.WebServices.ItemService.GetLatestItemByItemNumber("000001")
		store.Configure(JobProcessorTests.Profile("Item update", Sub(x) CType(x, JobProcessorItemUpdate).Jobs.Add(New JobBase("Inventor.Create.pdf"))))

		Dim failed = store.RunJob("Item.Update", "item:000001")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim item = store.WebServices.ItemService.GetLatestItemByItemNumber("000001")
		' ItemFileLnkTypOpt.Primary restricts the result to the primary link, and Single requires
		' exactly one.
		Assert.Equal(released.Id, store.WebServices.ItemService.GetItemFileAssociationsByItemIds({item.Id}, ItemFileLnkTypOpt.Primary).Single().CldFileId)
		Assert.Contains(store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue), Function(x) x.Typ = "Inventor.Create.pdf" AndAlso x.ParamArray.Any(Function(p) p.Name = "EntityId" AndAlso p.Val = queuedFor.Id.ToString()))
	End Sub

	<Fact>
	Public Sub ItemUpdateOfAFileQueuedWithoutItsItemFailsWithTheCodesMessage()
		Dim store = NewStore()
		store.AddFile("$/Designs/Bracket.ipt")
		store.Configure(JobProcessorTests.Profile("Item update"))

		' The entity is a file path, so the job has no item to start from. RunJob then returns the
		' failed job, which is still in the queue.
		Dim failed = store.RunJob("Item.Update", "$/Designs/Bracket.ipt")

		' ?. keeps a Nothing result from throwing. A job that succeeded gives Nothing, which fails
		' this equality instead.
		Assert.Equal("Failed to get item id, job do not derive from item", failed?.StatusMsg)
	End Sub

	''' <summary>A second lifecycle, as an administrator sets one up: the store's first one under another name and ids.</summary>
	Private Shared Sub AddLifeCycleDefinition(store As Store, name As String)
		' The store's server data lives in store.json under the store folder. The whole file is
		' parsed, extended and written back.
		Dim file = IO.Path.Combine(store.Folder, "localhost", "Vault", "store.json")
		Dim data = Newtonsoft.Json.Linq.JObject.Parse(IO.File.ReadAllText(file))
		' DeepClone copies the first definition with its nested states and transitions, so editing
		' the copy leaves the original untouched.
		Dim definition As Newtonsoft.Json.Linq.JObject = data("LifeCycleDefinitions")(0).DeepClone()
		' ToList takes the properties first, because setting a JProperty's value replaces a token
		' of the tree being walked. Every Id, LfCycDefId, FromId and ToId at any depth is shifted
		' by 1000000. For example, state 3 becomes 1000003, and a transition with FromId 3 follows
		' it to 1000003, so the copy stays consistent and clashes with no id of the original.
		For Each id In definition.Descendants().OfType(Of Newtonsoft.Json.Linq.JProperty)().Where(Function(x) {"Id", "LfCycDefId", "FromId", "ToId"}.Contains(x.Name)).ToList()
			id.Value = CLng(id.Value) + 1000000
		Next
		' Only the display name changes. The configuration below finds the lifecycle by this name.
		definition("DispName") = name
		DirectCast(data("LifeCycleDefinitions"), Newtonsoft.Json.Linq.JArray).Add(definition)
		IO.File.WriteAllText(file, data.ToString())
	End Sub

	<Fact>
	Public Sub ItemUpdateDefinitionChangesTheCategoryLifecycleStateAndRevisionOfTheFilesItem()
		Dim store = NewStore()
		store.AddFile("$/Designs/Bracket.ipt")
		Host.Program.Main({store.Folder, "item", "$/Designs/Bracket.ipt"})
		' The Part category must exist for the ITEM class before the job can set it.
		store.WebServices.CategoryService.AddCategory("ITEM", "Part")
		AddLifeCycleDefinition(store, "Engineering Release")
		store.Configure(JobProcessorTests.Profile("Item update definition", Sub(x)
																				Dim configuration = CType(x, JobProcessorItemUpdateDefinition)
																				configuration.Category = "Part"
																				configuration.LifeCycleDefinition = "Engineering Release"
																				configuration.LifeCycleState = "Released"
																				configuration.RevisionDefinition = "Standard Alphabetic Format"
																				configuration.Revision = "B"
																			End Sub))

		' The job is queued for the file, while the asserts read the item made from it. The job
		' has to reach the item through the file.
		Dim failed = store.RunJob("Item.Update.Definition", "$/Designs/Bracket.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim item = store.WebServices.ItemService.GetLatestItemByItemNumber("000001")
		Assert.Equal("Part", item.CatName)
		Assert.Equal("Engineering Release", store.WebServices.LifeCycleService.GetAllLifeCycleDefinitions().Single(Function(x) x.Id = item.LfCyc.LfCycDefId).DispName)
		Assert.Equal("Released", item.LfCyc.LfCycStateName)
		Assert.Equal("B", item.RevNum)
	End Sub

	''' <summary>Replaces the condition lists (the editor starts with design representations only) by one met by files whose name ends with the text.</summary>
	Private Shared Sub OnlyNameEndsWith(store As Store, text As String, conditionLists As ICollection(Of ConditionList))
		' Name is found by its system name among the FILE properties. With text .pdf, Bracket.pdf
		' meets the condition and Bracket.txt does not.
		Dim name = store.WebServices.PropertyService.GetPropertyDefinitionsByEntityClassId("FILE").First(Function(x) x.SysName = "Name")
		Dim conditionList As New ConditionList("Name")
		conditionList.Conditions.Add(New Condition With {.PropertyDefinition = name, .ValidationCondition = ConditionType.EndsWith, .Value = text})
		' Clear comes before Add, so no earlier list applies and this single list decides.
		conditionLists.Clear()
		conditionLists.Add(conditionList)
	End Sub

	''' <summary>
	''' A profile with a container that the standard containers lack (as a configuration imported from a file
	''' has it), holding the configuration the editor makes for the type.
	''' </summary>
	Private Shared Function ProfileOwnContainer(containerName As String, jobName As String, configure As Action(Of Object)) As iToolsConfiguration
		Dim result As New iToolsConfiguration("Test")
		' The container's job name must equal the job type later passed to RunJob for the
		' container to apply.
		Dim container As New JobProcessorContainer(containerName, jobName)
		' The configuration is made for the container name, set by the caller's callback, and only
		' then added. The saved profile holds that same object.
		Dim configuration = ConfigurationService.ToNewCommonConfiguration(containerName)
		configure(configuration)
		container.JobProcessors.Add(configuration)
		result.JobProcessor.JobProcessorContainers.Add(container)
		Return result
	End Function

	<Fact>
	Public Sub DetachAttachmentsFromItemDetachesTheAttachmentsThatMeetTheConditions()
		Dim store = NewStore()
		store.AddFile("$/Designs/Bracket.ipt")
		Dim pdf = store.AddFile("$/Designs/Bracket.pdf")
		Dim notes = store.AddFile("$/Designs/Bracket.txt")
		Host.Program.Main({store.Folder, "item", "$/Designs/Bracket.ipt"})
		' The item and files go in through ToItemRevision and ToFileIteration. Both the pdf and
		' the notes file are attached.
		store.VaultService.UpdateItemAttachments(store.WebServices.ItemService.GetLatestItemByItemNumber("000001").ToItemRevision(), {pdf.ToFileIteration(), notes.ToFileIteration()}, AttachDetach.Attach)
		' Attaching a file already attached leaves a single attachment of it.
		store.VaultService.UpdateItemAttachments(store.WebServices.ItemService.GetLatestItemByItemNumber("000001").ToItemRevision(), {notes.ToFileIteration()}, AttachDetach.Attach)
		' Only the pdf meets the name condition, so the notes file must stay attached.
		store.Configure(JobProcessorTests.Profile("Detach attachments from item", Sub(x) OnlyNameEndsWith(store, ".pdf", CType(x, JobProcessorDetachAttachmentFromItem).AttachmentConditionLists)))

		Dim failed = store.RunJob("DetachAttachmentsFromItem", "item:000001")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim item = store.WebServices.ItemService.GetLatestItemByItemNumber("000001")
		' Assert.Equal compares whole sequences, so it also proves the notes file is attached once
		' despite the second attach.
		Assert.Equal({notes.Id}, store.WebServices.ItemService.GetAttachmentsByItemIds({item.Id}).Single().AttmtArray.Select(Function(x) x.FileId))
	End Sub

	<Fact>
	Public Sub DetachAttachmentsFromItemQueuesTheFollowUpJobsWhenNoAttachmentMeetsTheConditions()
		Dim store = NewStore()
		store.AddFile("$/Designs/Bracket.ipt")
		Dim notes = store.AddFile("$/Designs/Bracket.txt")
		Host.Program.Main({store.Folder, "item", "$/Designs/Bracket.ipt"})
		store.VaultService.UpdateItemAttachments(store.WebServices.ItemService.GetLatestItemByItemNumber("000001").ToItemRevision(), {notes.ToFileIteration()}, AttachDetach.Attach)
		store.Configure(JobProcessorTests.Profile("Detach attachments from item", Sub(x)
																					  OnlyNameEndsWith(store, ".pdf", CType(x, JobProcessorDetachAttachmentFromItem).AttachmentConditionLists)
																					  ' Neither attachment is a pdf, so nothing is
																					  ' detached, and the FollowUp job is the outcome the
																					  ' test expects.
																					  x.Jobs.Add(New JobBase("FollowUp"))
																				  End Sub))

		Dim failed = store.RunJob("DetachAttachmentsFromItem", "item:000001")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Assert.Contains(store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue), Function(x) x.Typ = "FollowUp")
	End Sub

	<Fact>
	Public Sub DetachAttachmentsFromFileDetachesTheAttachmentsThatMeetTheConditions()
		Dim store = NewStore()
		Dim drawing = store.AddFile("$/Designs/Bracket.idw")
		Dim pdf = store.AddFile("$/Designs/Bracket.pdf")
		Dim notes = store.AddFile("$/Designs/Bracket.txt")
		store.VaultService.UpdateFileAttachments(drawing.ToFileIteration(), {pdf.ToFileIteration(), notes.ToFileIteration()}, AttachDetach.Attach)
		' The detach-from-file configuration gets its own container. Its job name matches the job
		' type queued below.
		store.Configure(ProfileOwnContainer("Detach attachments from file", "DetachAttachmentsFromFile", Sub(x) OnlyNameEndsWith(store, ".pdf", CType(x, JobProcessorDetachAttachmentFromFile).AttachmentConditionLists)))

		Dim failed = store.RunJob("DetachAttachmentsFromFile", "$/Designs/Bracket.idw")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim latest = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.idw"}).Single().ToFileIteration()
		' The attachments are read from the latest drawing version by path. They are compared by
		' master id, which is the same for every version of a file.
		Assert.Equal({notes.MasterId}, store.VaultService.GetFileAttachments({latest}, True).Select(Function(x) x.EntityMasterId))
	End Sub

	<Fact>
	Public Sub SynchronizeAttachmentWithItemGivesTheAttachmentTheRevisionAndStateOfItsItem()
		Dim store = NewStore()
		store.AddFile("$/Designs/Bracket.ipt")
		store.AddFile("$/Designs/Bracket.pdf")
		Host.Program.Main({store.Folder, "item", "$/Designs/Bracket.ipt"})
		Dim item = store.WebServices.ItemService.GetLatestItemByItemNumber("000001")
		' The item takes revision B from its own revision definition before release, so the
		' attachment is expected to take both B and Released.
		store.WebServices.ItemService.UpdateRevisionDefinitionAndNumbers({item.Id}, {item.RevDefId}, {"B"}, "Next revision")
		Host.Program.Main({store.Folder, "state", "item:000001", "Released"})
		' The item is read again after the state change, and that id is the one passed as
		' ParentItemId.
		item = store.WebServices.ItemService.GetLatestItemByItemNumber("000001")
		store.Configure(ProfileOwnContainer("Synchronize attachment with item", "SynchronizeAttachmentWithItem", Sub(x)
																														 CType(x, JobProcessorSynchronizeAttachmentWithItem).SynchronizeRevision = True
																														 CType(x, JobProcessorSynchronizeAttachmentWithItem).SynchronizeState = True
																													 End Sub))
		' Each extra parameter is a Name=Value string that RunJob splits at the first =. For
		' example, ParentItemId=57 becomes parameter ParentItemId with value 57. The pdf is never
		' attached to the item, so this parameter is how the job finds it.
		Dim failed = store.RunJob("SynchronizeAttachmentWithItem", "$/Designs/Bracket.pdf", "ParentItemId=" & item.Id)

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim latest = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.pdf"}).Single()
		Assert.Equal("B", latest.FileRev.Label)
		Assert.Equal("Released", latest.FileLfCyc.LfCycStateName)
	End Sub

	<Fact>
	Public Sub QueueJobGroupQueuesTheJobsOfTheGroupNamedByTheJob()
		Dim store = NewStore()
		Dim file = store.AddFile("$/Designs/Bracket.idw")
		Dim profile = JobProcessorTests.Profile("Queue jobgroup")
		Dim group As New JobGroup With {.Key = "Release"}
		group.Jobs.Add(New JobBase("Inventor.Create.pdf"))
		group.Jobs.Add(New JobBase("Inventor.Create.dwf"))
		' The group is stored under General.JobGroups with key Release. The job picks it through
		' the JobGroupKey parameter.
		profile.General.JobGroups.Add(group)
		store.Configure(profile)

		Dim failed = store.RunJob("QueueJobGroup", "$/Designs/Bracket.idw", "JobGroupKey=Release")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		' The QueueJobGroup job also carried this EntityId, but it succeeded and left the queue,
		' so only the group's jobs match.
		Dim queued = store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue).Where(Function(x) x.ParamArray.Any(Function(p) p.Name = "EntityId" AndAlso p.Val = file.Id.ToString()))
		' Sequence equality checks order too, so the jobs must appear in the group's order: pdf,
		' then dwf.
		Assert.Equal({"Inventor.Create.pdf", "Inventor.Create.dwf"}, queued.Select(Function(x) x.Typ))
	End Sub

	''' <summary>
	''' Saves the scheduled jobs as the configuration editor does (the server schedules them, the vault option
	''' keeps them); the job processor then reads them anew, as at its start.
	''' </summary>
	Private Shared Sub Schedule(job As JobScheduledBase)
		' JobsScheduled is process-wide state. It is filled only for the save and cleared
		' afterwards, so later tests don't start with this job.
		ConfigurationService.JobsScheduled = New ObjectModel.ObservableCollection(Of Object) From {job}
		ConfigurationService.SaveScheduledJobs()
		ConfigurationService.JobsScheduled = Nothing
	End Sub

	''' <summary>The administrator's log-on to the vault of another server (a store of its own beside this one's).</summary>
	Private Shared Function Server(name As String) As Autodesk.Connectivity.WebServicesTools.WebServiceManager
		' One name serves as both data and file server, so each name stands for one server with
		' its own queue.
		Return New Autodesk.Connectivity.WebServicesTools.WebServiceManager(New Autodesk.Connectivity.WebServicesTools.UserPasswordCredentials(
			New Autodesk.Connectivity.WebServicesTools.ServerIdentities With {.DataServer = name, .FileServer = name}, "Vault", "Administrator", ""))
	End Function

	<Fact>
	Public Sub ScheduledJobRouteMovesTheJobsOfTheRouterFromOneServerToTheOther()
		Dim store = NewStore()
		Dim siteA = Server("SiteA")
		Dim siteB = Server("SiteB")
		' Two jobs with the same EntityId wait on SiteA. The router lists only the pdf type, so
		' only that job should move.
		siteA.JobService.AddJob("Inventor.Create.pdf", "Bracket.idw", {New JobParam With {.Name = "EntityId", .Val = "42"}}, 10)
		siteA.JobService.AddJob("Inventor.Create.dwf", "Bracket.idw", {New JobParam With {.Name = "EntityId", .Val = "42"}}, 10)
		Dim route As New JobScheduledJobRoute()
		' OnlySpecifiedJobs limits the router to the listed types. The server names must match
		' those given to Server.
		Dim router As New JobRouter With {.UserName = "Administrator", .FromDataServer = "SiteA", .FromFileServer = "SiteA", .ToDataServer = "SiteB", .ToFileServer = "SiteB", .OnlySpecifiedJobs = True}
		router.JobNames.Add(New JobNameBase("Inventor.Create.pdf"))
		CType(route.JobRouting, JobRouting).JobRouters.Add(router)
		Schedule(route)

		' No job is queued in the store here. The processor run is what carries out the scheduled
		' route.
		Host.Program.RunJobs(store.Connection)

		' The store's own queue stays empty, because the route works only between the two other
		' servers.
		Assert.Empty(store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue))
		Assert.Equal({"Inventor.Create.dwf"}, siteA.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue).Select(Function(x) x.Typ))
		Dim routed = siteB.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue).Single()
		Assert.Equal("Inventor.Create.pdf", routed.Typ)
		Assert.Equal("42", routed.ParamArray.Single(Function(x) x.Name = "EntityId").Val)
	End Sub

	<Fact>
	Public Sub ScheduledJobPurgeResubmitsTheFailedJobsOfThePurgerOnce()
		Dim store = NewStore()
		store.AddFile("$/Designs/Bracket.idw")
		' No iTools configuration was saved, so both jobs fail and stay queued with that message.
		' The purger matches on the message.
		Dim pdf = store.RunJob("Inventor.Create.pdf", "$/Designs/Bracket.idw")
		Dim dwf = store.RunJob("Inventor.Create.dwf", "$/Designs/Bracket.idw")
		Dim purge As New JobScheduledJobPurge()
		' Resubmit applies only to pdf jobs failing with this exact message. The dwf job has the
		' same message but is not listed, so it keeps its id.
		Dim purger As New JobPurger With {.ErrorMessage = "No active iTools configuration", .Action = JobPurgeAction.Resubmit, .OnlySpecifiedJobs = True}
		purger.JobNames.Add(New JobNameBase("Inventor.Create.pdf"))
		CType(purge.JobPurging, JobPurging).JobPurgers.Add(purger)
		Schedule(purge)

		Host.Program.RunJobs(store.Connection)

		' The resubmitted job ran in the same pass and failed again: there is still no configuration.
		Dim queued = store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue)
		Assert.Equal(2, queued.Length)
		Assert.Equal(dwf.Id, queued.Single(Function(x) x.Typ = "Inventor.Create.dwf").Id)
		Dim resubmitted = queued.Single(Function(x) x.Typ = "Inventor.Create.pdf")
		' A resubmit queues a new job, so the id differs. JobResubmitCount 1 shows one resubmit
		' even though the new job failed again in the same pass.
		Assert.NotEqual(pdf.Id, resubmitted.Id)
		Assert.Equal(JobStatus.Failure, resubmitted.StatusCode)
		Assert.Equal("1", resubmitted.ParamArray.Single(Function(x) x.Name = "JobResubmitCount").Val)
	End Sub
End Class
