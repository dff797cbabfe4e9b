Imports Autodesk.Connectivity.WebServices
Imports Xunit
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Models
Imports Rule = Zalnomex.Common.Vault.Enums.Condition

''' <summary>
''' The server extension: lifecycle changes made through the stand-in's services, with the extension
''' registered by the loader as the server does.
''' </summary>
Public Class ServerExtensionTests
	Implements IDisposable

	''' <summary>
	''' Each test is one run of the server: it starts without the handlers of an earlier run in this process
	''' (the host example's state verb in other tests starts one too) and loads its extensions as that verb does.
	''' </summary>
	Public Sub New()
		' The clearing has to come before OnLoad: run after it, it would also remove the handlers
		' this load has just registered, and the test's changes would pass through no extension at
		' all.
		Dispose()
		' VB needs Call to run a method on a New expression as a statement. The loader instance is
		' dropped, and what lasts are the handlers its extensions put on the shared events.
		Call New Zalnomex.Loader.Vault.LoaderWebService().OnLoad()
	End Sub

	''' <summary>
	''' The server stops: the handlers its extensions added to the shared events go with it, so the next
	''' test's server (and other tests' lifecycle changes) run without them. Left in place, each test's
	''' load adds one more set, and a change is refused, or acted on, once per set.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		' The three holders are shared values, one for file, item and custom-entity lifecycle
		' changes. They are walked as Object because their types differ, and each field is looked
		' up on the holder's own runtime type.
		For Each events As Object In {DocumentServiceExtensions.UpdateFileLifecycleStateEvents, ItemService.UpdateItemLifecycleStateEvents, CustomEntityService.UpdateCustomEntityLifecycleStateEvents}
			' These are the three stages a lifecycle change passes through. A holder lacking a
			' field of one of these names gets Nothing from GetField, and SetValue then throws,
			' failing every test in the class.
			For Each name In {"GetRestrictionsEvent", "PreEvent", "PostEvent"}
				' Setting the private field to Nothing drops its whole invocation list at once.
				' The test never holds the delegates the extensions added, so it cannot remove
				' them one by one.
				events.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(events, Nothing)
			Next
		Next
	End Sub

	''' <summary>Stores a profile holding one action of the given kind, set up by configure_.</summary>
	Private Shared Sub Configure(Of T As LifeCycleChangeActionBase)(store As Store, configure_ As Action(Of T))
		' The new-actions list is searched for its first action of kind T. If it has none, First
		' throws InvalidOperationException before anything is stored.
		Dim action = ConfigurationService.GetNewLifeCycleChangeActionsList().OfType(Of T)().First()
		' The caller's settings are applied before the action goes into the profile, so the stored
		' profile already carries them.
		configure_(action)
		' Each call builds a new profile holding just this one action, so a test is governed only
		' by what it configures here.
		Dim profile As New iToolsConfiguration("Test")
		profile.LifeCycleChangeBehavior.LifeCycleChangeActions.Add(action)
		store.Configure(profile)
	End Sub

	''' <summary>A condition list with one condition on a property given by its name.</summary>
	Private Shared Function Conditions(propertyName As String, rule As Rule, value As Object) As ConditionList
		Dim result As New ConditionList(propertyName)
		result.Conditions.Add(New Condition With {.PropertyDefinition = propertyName.ToPropertyDefinition(), .ValidationCondition = rule, .Value = value})
		Return result
	End Function

	''' <summary>The value of a property, by its name, of an entity version.</summary>
	Private Shared Function Value(store As Store, entityClassId As String, id As Long, propertyName As String) As Object
		' First throws when the entity class has no definition of that display name, so a
		' misspelled name fails here instead of reading as an absent value.
		Dim definition = store.WebServices.PropertyService.GetPropertyDefinitionsByEntityClassId(entityClassId).First(Function(x) x.DispName = propertyName)
		' A version with no value for the property yields Nothing through FirstOrDefault and ?.
		' rather than an exception. The tests on skipped actions rely on this to assert Nothing.
		Return store.WebServices.PropertyService.GetProperties(entityClassId, {id}, {definition.Id}).FirstOrDefault()?.Val
	End Function

	''' <summary>The queued jobs: type and entity id.</summary>
	Private Shared Function Jobs(store As Store) As IEnumerable(Of (String, String))
		' Integer.MaxValue and DateTime.MinValue ask for every queued job. Each job must carry an
		' "EntityId" parameter or First throws. ToArray takes a snapshot, and the tuples compare
		' by value, so ("PreProcessFile", "12") equals an expected pair with the same strings.
		Return store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue).Select(Function(x) (x.Typ, x.ParamArray.First(Function(p) p.Name = "EntityId").Val)).ToArray()
	End Function

	''' <summary>Moves files together to a state, as one call of the server.</summary>
	Private Shared Sub ChangeStates(store As Store, stateName As String, ParamArray files As Autodesk.Connectivity.WebServices.File())
		' The state is matched by display name across all lifecycle definitions, and the first
		' match wins if several definitions share a name.
		Dim state = store.WebServices.LifeCycleService.GetAllLifeCycleDefinitions().SelectMany(Function(x) x.StateArray).First(Function(x) x.DispName = stateName)
		' Master ids and state ids are paired by position, with the same state for every file and
		' "test" as the comment. Since all files go in one call, a restriction on any one of them
		' refuses the whole call.
		store.WebServices.DocumentServiceExtensions.UpdateFileLifeCycleStates(files.Select(Function(x) x.MasterId).ToArray(), files.Select(Function(x) state.Id).ToArray(), "test")
	End Sub

	<Fact>
	Public Sub FileReleaseIsRefusedWithTheRestrictionMessage()
		Dim store As New Store()
		Dim file = store.AddFile("$/Designs/Bracket.ipt")
		Configure(Of LifeCycleChangeActionFile)(store, Sub(x)
														   x.RestrictionToStates.Add(New RestrictionToState("Released"))
														   x.RestrictionMessage = "Not without a review"
													   End Sub)

		' The restriction names only the target state and no condition lists, so any file moving
		' to Released is refused.
		Dim refused = Assert.Throws(Of WebServiceException)(Sub() store.ChangeState(file, "Released"))

		' The server lists each refusal as the entity's file name, ": " and the configured
		' message.
		Assert.Equal({"Bracket.ipt: Not without a review"}, refused.Restrictions.Select(Function(x) x.ToString()))
		' The refused change leaves the new file in the state the store gave it when it was added.
		Assert.Equal("Work in Progress", store.WebServices.DocumentService.GetLatestFileByMasterId(file.MasterId).FileLfCyc.LfCycStateName)
	End Sub

	<Fact>
	Public Sub FileReopenedGetsItsPropertiesAndJob()
		Dim store As New Store()
		' The file is released before the action exists, so that first change runs without it.
		Dim file = store.ChangeState(store.AddFile("$/Designs/Bracket.ipt"), "Released")
		store.WebServices.PropertyService.AddPropertyDefinition("Reopened By", DataType.Text, {"FILE"})
		store.WebServices.PropertyService.AddPropertyDefinition("Reason", DataType.Text, {"FILE"})
		Configure(Of LifeCycleChangeActionFile)(store, Sub(x)
														   ' Pre-conditions are read on the version before the
														   ' change and post-conditions on the one after it.
														   ' This action therefore acts only on a move from
														   ' Released to Work in Progress.
														   x.PreConditionLists.Add(Conditions("State", Rule.Is, "Released"))
														   x.PostConditionLists.Add(Conditions("State", Rule.Is, "Work in Progress"))
														   x.CopyProperties.Add(New CopyProperty With {.FromPropertyDefinition = "Created By".ToPropertyDefinition(), .ToPropertyDefinition = "Reopened By".ToPropertyDefinition()})
														   x.SetProperties.Add(New SetProperty With {.PropertyDefinition = "Reason".ToPropertyDefinition(), .PropertyValue = "Change request"})
														   x.Jobs.Add(ConfigurationService.GetNewJobsList().First(Function(j) j.Name = "PreProcessFile"))
													   End Sub)

		store.ChangeState(file, "Work in Progress")

		Dim latest = store.WebServices.DocumentService.GetLatestFileByMasterId(file.MasterId)
		' "Administrator" is the value copied from "Created By" of the file the store added.
		Assert.Equal({"Administrator", "Change request"}, {"Reopened By", "Reason"}.Select(Function(x) Value(store, "FILE", latest.Id, x)))
		' The job's entity id is that of the latest version, read after the action has run.
		Assert.Equal({("PreProcessFile", latest.Id.ToString())}, Jobs(store))
	End Sub

	<Fact>
	Public Sub ItemReleaseIsRefusedWithTheRestrictionMessage()
		Dim store As New Store()
		Dim item = Host.Program.AssignItem(store.WebServices, store.AddFile("$/Designs/Bracket.ipt"))
		Configure(Of LifeCycleChangeActionItem)(store, Sub(x)
														   x.RestrictionToStates.Add(New RestrictionToState("Released"))
														   x.RestrictionMessage = "Not without a review"
													   End Sub)

		Dim refused = Assert.Throws(Of WebServiceException)(Sub() store.ChangeState(item, "Released"))

		' For items the refusal is prefixed with the item number rather than a file name.
		Assert.Equal({$"{item.ItemNum}: Not without a review"}, refused.Restrictions.Select(Function(x) x.ToString()))
		Assert.Equal("Work in Progress", store.WebServices.ItemService.GetLatestItemByItemMasterId(item.MasterId).LfCyc.LfCycStateName)
	End Sub

	<Fact>
	Public Sub ItemReopenedGetsItsPropertiesFileSynchronisationAndJob()
		Dim store As New Store()
		Dim item = store.ChangeState(Host.Program.AssignItem(store.WebServices, store.AddFile("$/Designs/Bracket.ipt")), "Released")
		store.WebServices.PropertyService.AddPropertyDefinition("Approved By", DataType.Text, {"ITEM"})
		store.WebServices.PropertyService.AddPropertyDefinition("Model File", DataType.Text, {"ITEM"})
		store.WebServices.PropertyService.AddPropertyDefinition("Item Title", DataType.Text, {"FILE"})
		Configure(Of LifeCycleChangeActionItem)(store, Sub(x)
														   x.PreConditionLists.Add(Conditions("State", Rule.Is, "Released"))
														   x.PostConditionLists.Add(Conditions("State", Rule.Is, "Work in Progress"))
														   x.SetProperties.Add(New SetProperty With {.PropertyDefinition = "Approved By".ToPropertyDefinition(), .PropertyValue = "Quality"})
														   ' No direction is set on this synchronisation. The
														   ' assertion below shows the item's Title reaching
														   ' the file's "Item Title".
														   x.ItemFileSyncronizationConfiguration.ItemFileSyncronizations.Add(New ItemFileSyncronization With {.PropertyDefinition1 = "Title".ToPropertyDefinition(), .PropertyDefinition2 = "Item Title".ToPropertyDefinition()})
														   ' FileToItem carries the linked file's "File Name"
														   ' into the item's "Model File", giving
														   ' "Bracket.ipt".
														   x.ItemFileSyncronizationConfiguration.ItemFileSyncronizations.Add(New ItemFileSyncronization With {.PropertyDefinition1 = "File Name".ToPropertyDefinition(), .PropertyDefinition2 = "Model File".ToPropertyDefinition(), .Direction = Zalnomex.Common.Vault.Enums.ItemFileSynchronizationDirection.FileToItem})
														   x.Jobs.Add(ConfigurationService.GetNewJobsList().First(Function(j) j.Name = "PreProcessItem"))
													   End Sub)

		store.ChangeState(item, "Work in Progress")

		Dim latest = store.WebServices.ItemService.GetLatestItemByItemMasterId(item.MasterId)
		Assert.Equal({"Quality", "Bracket.ipt"}, {"Approved By", "Model File"}.Select(Function(x) Value(store, "ITEM", latest.Id, x)))
		Assert.Equal("Bracket", Value(store, "FILE", store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.ipt"}).Single().Id, "Item Title"))
		Assert.Equal({("PreProcessItem", latest.Id.ToString())}, Jobs(store))
	End Sub

	<Fact>
	Public Sub CustomObjectReleaseIsRefusedWithTheRestrictionMessage()
		Dim store As New Store()
		' The custom entity is named "P-100" under a new "Project" definition, and that name
		' prefixes its refusal message.
		Dim project = store.WebServices.CustomEntityService.AddCustomEntity(store.WebServices.CustomEntityService.AddCustomEntityDefinition("Project", "Project").Id, "P-100")
		Configure(Of LifeCycleChangeActionCustomObject)(store, Sub(x)
																   x.RestrictionToStates.Add(New RestrictionToState("Released"))
																   x.RestrictionMessage = "Not without a review"
															   End Sub)

		Dim refused = Assert.Throws(Of WebServiceException)(Sub() store.ChangeState(project, "Released"))

		Assert.Equal({"P-100: Not without a review"}, refused.Restrictions.Select(Function(x) x.ToString()))
		Assert.Equal("Work in Progress", store.WebServices.CustomEntityService.GetCustomEntitiesByIds({project.Id}).Single().LfCyc.LfCycStateName)
	End Sub

	<Fact>
	Public Sub CustomObjectMadeObsoleteGetsItsPropertyAndJob()
		Dim store As New Store()
		Dim project = store.WebServices.CustomEntityService.AddCustomEntity(store.WebServices.CustomEntityService.AddCustomEntityDefinition("Project", "Project").Id, "P-100")
		' The returned entity replaces the old one, and its Id still finds the entity after the
		' next change below.
		project = store.ChangeState(project, "Released")
		store.WebServices.PropertyService.AddPropertyDefinition("Reason", DataType.Text, {"CUSTENT"})
		Configure(Of LifeCycleChangeActionCustomObject)(store, Sub(x)
																   x.PreConditionLists.Add(Conditions("State", Rule.Is, "Released"))
																   x.PostConditionLists.Add(Conditions("State", Rule.Is, "Obsolete"))
																   x.SetProperties.Add(New SetProperty With {.PropertyDefinition = "Reason".ToPropertyDefinition(), .PropertyValue = "Replaced"})
																   x.Jobs.Add(ConfigurationService.GetNewJobsList().First(Function(j) j.Name = "PreProcessCustomObject"))
															   End Sub)

		store.ChangeState(project, "Obsolete")

		Assert.Equal("Replaced", Value(store, "CUSTENT", project.Id, "Reason"))
		Assert.Equal({("PreProcessCustomObject", project.Id.ToString())}, Jobs(store))
	End Sub

	<Fact>
	Public Sub RestrictionHoldsOnlyForItsStatesAndTheEntitiesMeetingItsConditions()
		Dim store As New Store()
		Dim part = store.AddFile("$/Designs/Bracket.ipt")
		Dim drawing = store.AddFile("$/Designs/Bracket.idw")
		' Both files are released in one call, before the action exists.
		ChangeStates(store, "Released", part, drawing)
		Configure(Of LifeCycleChangeActionFile)(store, Sub(x)
														   x.RestrictionToStates.Add(New RestrictionToState("Obsolete"))
														   ' The restriction applies only to a move to Obsolete
														   ' and only to names ending in ".idw", so the part is
														   ' free either way.
														   x.RestrictionConditionLists.Add(Conditions("Name", Rule.EndsWith, ".idw"))
														   x.RestrictionMessage = "Drawings stay"
													   End Sub)

		' The joint call is refused because of the drawing, so the part stays Released too.
		Dim refused = Assert.Throws(Of WebServiceException)(Sub() ChangeStates(store, "Obsolete", part, drawing))
		' Alone, the part meets no restriction condition and moves.
		ChangeStates(store, "Obsolete", part)
		' The drawing's move to Work in Progress is allowed because the restriction holds only for
		' Obsolete.
		ChangeStates(store, "Work in Progress", drawing)

		' Only the drawing appears in the refusal, since the part meets no restriction condition.
		Assert.Equal({"Bracket.idw: Drawings stay"}, refused.Restrictions.Select(Function(x) x.ToString()))
		Assert.Equal({"Obsolete", "Work in Progress"}, {part, drawing}.Select(Function(x) store.WebServices.DocumentService.GetLatestFileByMasterId(x.MasterId).FileLfCyc.LfCycStateName))
	End Sub

	<Fact>
	Public Sub ActionRunsOnTheEntitiesMeetingItsPreConditions()
		Dim store As New Store()
		Dim part = store.AddFile("$/Designs/Bracket.ipt")
		Dim drawing = store.AddFile("$/Designs/Bracket.idw")
		ChangeStates(store, "Released", part, drawing)
		store.WebServices.PropertyService.AddPropertyDefinition("Reason", DataType.Text, {"FILE"})
		Configure(Of LifeCycleChangeActionFile)(store, Sub(x)
														   ' No post-condition lists are set, and empty lists
														   ' let every entity pass. The ".ipt" pre-condition
														   ' alone therefore decides which file is acted on.
														   x.PreConditionLists.Add(Conditions("Name", Rule.EndsWith, ".ipt"))
														   x.SetProperties.Add(New SetProperty With {.PropertyDefinition = "Reason".ToPropertyDefinition(), .PropertyValue = "Change request"})
														   x.Jobs.Add(ConfigurationService.GetNewJobsList().First(Function(j) j.Name = "PreProcessFile"))
													   End Sub)

		ChangeStates(store, "Work in Progress", part, drawing)

		Dim latest = {part, drawing}.Select(Function(x) store.WebServices.DocumentService.GetLatestFileByMasterId(x.MasterId)).ToArray()
		' The drawing failed the pre-condition, so its "Reason" stays unset and reads as Nothing.
		Assert.Equal({"Change request", Nothing}, latest.Select(Function(x) Value(store, "FILE", x.Id, "Reason")))
		' Both files moved in one call, yet only the part's latest version gets a job.
		Assert.Equal({("PreProcessFile", latest(0).Id.ToString())}, Jobs(store))
	End Sub

	<Fact>
	Public Sub ActionDoesNothingWhenItsPostConditionsFail()
		Dim store As New Store()
		Dim file = store.ChangeState(store.AddFile("$/Designs/Bracket.ipt"), "Released")
		store.WebServices.PropertyService.AddPropertyDefinition("Reason", DataType.Text, {"FILE"})
		Configure(Of LifeCycleChangeActionFile)(store, Sub(x)
														   ' After the move to Work in Progress the state is no
														   ' longer Released. The post-condition fails, so
														   ' neither the property nor the job is applied.
														   x.PostConditionLists.Add(Conditions("State", Rule.Is, "Released"))
														   x.SetProperties.Add(New SetProperty With {.PropertyDefinition = "Reason".ToPropertyDefinition(), .PropertyValue = "Change request"})
														   x.Jobs.Add(ConfigurationService.GetNewJobsList().First(Function(j) j.Name = "PreProcessFile"))
													   End Sub)

		store.ChangeState(file, "Work in Progress")

		Assert.Null(Value(store, "FILE", store.WebServices.DocumentService.GetLatestFileByMasterId(file.MasterId).Id, "Reason"))
		Assert.Empty(Jobs(store))
	End Sub

End Class
