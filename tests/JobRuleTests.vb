Imports System.Collections.ObjectModel
Imports Autodesk.Connectivity.WebServices
Imports Xunit
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Models
Imports AllOrAny = Zalnomex.Common.Enums.AllOrAny
Imports ConditionType = Zalnomex.Common.Vault.Enums.Condition
Imports iToolsConfigurationService = Zalnomex.Extension.iTools.Services.ConfigurationService

''' <summary>
''' The rules the job processor's jobs rest on: which configurations run for a job, the condition lists,
''' the naming and path schemes, how the configuration is read back, which job types are taken, and how
''' a failed job ends.
''' </summary>
Public Class JobRuleTests

	''' <summary>A store whose working folder and Inventor project file are enforced, with one file.</summary>
	Private Shared Function NewStore(vaultPath As String) As Store
		Dim store As New Store()
		store.AddFile("$/Designs.ipj")
		Host.Program.UseProjectFile(store.WebServices, "$/Designs.ipj")
		store.AddFile(vaultPath)
		Return store
	End Function

	Private Shared Function NewCondition(definition As PropDef, condition As ConditionType, value As Object) As Condition
		Return New Condition With {.PropertyDefinition = definition, .ValidationCondition = condition, .Value = value}
	End Function

	Private Shared Function NameDefinition(store As Store) As PropDef
		Return store.WebServices.PropertyService.GetPropertyDefinitionsByEntityClassId("FILE").First(Function(x) x.SysName = "Name")
	End Function

#Region "ValidateCommonCriterias"

	''' <summary>
	''' A pre-processing job with two configurations: the one tested (its follow-up job "Tested" shows that it
	''' ran; it asks for a part, by name) and an active one without key beside it.
	''' </summary>
	<Theory>
	<InlineData(False, False, "", "Bracket.ipt", False)>
	<InlineData(True, False, "", "Bracket.ipt", True)>
	<InlineData(True, False, "Release", "Bracket.ipt", False)>
	<InlineData(True, True, "", "Bracket.ipt", False)>
	<InlineData(True, True, "release", "Bracket.ipt", True)>
	<InlineData(True, True, "Other", "Bracket.ipt", False)>
	<InlineData(True, False, "", "Bracket.idw", False)>
	Public Sub AConfigurationRunsWhenActiveItsKeyRuleHoldsAndTheEntityMeetsItsConditions(isActive As Boolean, runOnlyOnJobKey As Boolean, jobProcessorKey As String, fileName As String, runs As Boolean)
		Dim store = NewStore("$/Designs/" & fileName)
		Dim profile = JobProcessorTests.Profile("PreProcessor - File", Sub(x)
																		   Dim tested = CType(x, JobProcessorPreProcessorFile)
																		   tested.IsActive = isActive
																		   tested.RunOnlyOnJobKey = runOnlyOnJobKey
																		   tested.JobKey = "Release"
																		   tested.ConditionLists.Add(New ConditionList("Parts") With {.Conditions = New ObservableCollection(Of Condition) From {NewCondition(NameDefinition(store), ConditionType.EndsWith, ".ipt")}})
																		   tested.Jobs.Add(New JobBase("Tested"))
																	   End Sub)
		Dim companion = CType(ConfigurationService.ToNewCommonConfiguration("PreProcessor - File"), JobProcessorPreProcessorFile)
		companion.Jobs.Add(New JobBase("Companion"))
		profile.JobProcessor.JobProcessorContainers.Single().JobProcessors.Add(companion)
		store.Configure(profile)

		Dim failed = store.RunJob("PreProcessFile", "$/Designs/" & fileName, If(jobProcessorKey = "", {}, {"JobProcessorKey=" & jobProcessorKey}))

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Assert.Equal(runs, store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue).Any(Function(x) x.Typ = "Tested"))
	End Sub

#End Region

#Region "Condition lists"

	''' <summary>One condition on a property of value propertyValue (Nothing: the entity lacks the property, but has others).</summary>
	<Theory>
	<InlineData(ConditionType.Contains, "Bracket-100", "KET", True)>
	<InlineData(ConditionType.DoesNotContain, "Bracket-100", "ket", False)>
	<InlineData(ConditionType.StartsWith, "Bracket", "br", True)>
	<InlineData(ConditionType.DoesNotStartWith, "Bracket", "br", False)>
	<InlineData(ConditionType.EndsWith, "Bracket.ipt", ".IPT", True)>
	<InlineData(ConditionType.DoesNotEndWith, "Bracket.ipt", ".idw", True)>
	<InlineData(ConditionType.Is, "Released", "Released", True)>
	<InlineData(ConditionType.Is, "Released", "released", False)>
	<InlineData(ConditionType.IsNot, "Released", "Obsolete", True)>
	<InlineData(ConditionType.GreaterThan, 10.5, 5.0, True)>
	<InlineData(ConditionType.LessThan, 10.5, 5.0, False)>
	<InlineData(ConditionType.IsEmpty, " ", Nothing, True)>
	<InlineData(ConditionType.IsEmpty, Nothing, Nothing, True)>
	<InlineData(ConditionType.IsNotEmpty, Nothing, Nothing, False)>
	<InlineData(ConditionType.DoesNotContain, Nothing, "ket", False)>
	Public Sub AConditionComparesThePropertyValueByItsOperator(condition As ConditionType, propertyValue As Object, value As Object, met As Boolean)
		Dim store As New Store()
		Dim definition As New PropDef With {.Id = 1, .DispName = "Tested"}
		Dim values As New List(Of PropInst) From {New PropInst With {.PropDefId = 2, .Val = "other"}}
		If propertyValue IsNot Nothing Then values.Add(New PropInst With {.PropDefId = 1, .Val = propertyValue})

		Assert.Equal(met, CBool(store.VaultService.ValidateCondition(NewCondition(definition, condition, value), values)))
	End Sub

	<Fact>
	Public Sub AnEntityWithoutPropertyValuesMeetsNoConditionNotEvenIsEmpty()
		Dim store As New Store()

		Assert.False(CBool(store.VaultService.ValidateCondition(NewCondition(New PropDef With {.Id = 1}, ConditionType.IsEmpty, Nothing), {})))
	End Sub

	<Theory>
	<InlineData(AllOrAny.All, True, False, False)>
	<InlineData(AllOrAny.All, True, True, True)>
	<InlineData(AllOrAny.Any, True, False, True)>
	<InlineData(AllOrAny.Any, False, False, False)>
	Public Sub AConditionListAsksForAllOrAnyOfItsConditions(listValidation As AllOrAny, firstMet As Boolean, secondMet As Boolean, met As Boolean)
		Dim store As New Store()
		Dim definition As New PropDef With {.Id = 1}
		Dim list As New ConditionList("Tested") With {.ListValidation = listValidation}
		list.Conditions.Add(NewCondition(definition, If(firstMet, ConditionType.StartsWith, ConditionType.DoesNotStartWith), "Br"))
		list.Conditions.Add(NewCondition(definition, If(secondMet, ConditionType.EndsWith, ConditionType.DoesNotEndWith), ".ipt"))

		Assert.Equal(met, list.EntityMatches({New PropInst With {.PropDefId = 1, .Val = "Bracket.ipt"}}))
	End Sub

	''' <summary>The lists of a configuration all have to be met; none at all lets every entity pass.</summary>
	<Fact>
	Public Sub AnEntityMeetsConditionListsWhenItMeetsEachOfThem()
		Dim store = NewStore("$/Designs/Bracket.ipt")
		Dim file = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.ipt"}).Single().ToFileIteration()
		Dim list = Function(condition As ConditionType, value As String) New ConditionList("Tested") With {.Conditions = New ObservableCollection(Of Condition) From {NewCondition(NameDefinition(store), condition, value)}}

		Assert.True(store.VaultService.ValidateConditions(file, {list(ConditionType.EndsWith, ".ipt"), list(ConditionType.StartsWith, "Br")}))
		Assert.False(store.VaultService.ValidateConditions(file, {list(ConditionType.EndsWith, ".ipt"), list(ConditionType.StartsWith, "Cl")}))
		Assert.True(store.VaultService.ValidateConditions(file, {}))
	End Sub

#End Region

#Region "Naming and path schemes"

	''' <summary>A file with the user properties of the schemes: "Part Number" and "Project".</summary>
	Private Shared Function FileWithProperties(store As Store) As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration
		Dim file = store.AddFile("$/Designs/Bracket.ipt").ToFileIteration()
		Dim values As New Dictionary(Of PropDef, Object) From {
			{store.WebServices.PropertyService.AddPropertyDefinition("Part Number", DataType.Text, {"FILE"}), "P-100"},
			{store.WebServices.PropertyService.AddPropertyDefinition("Project", DataType.Text, {"FILE"}), "Big Bridge"}}
		Return store.VaultService.SetPropertyValue(file, values).Single().ToFileIteration()
	End Function

	Private Shared Function VaultProperty(store As Store, name As String) As PropDef
		Return store.WebServices.PropertyService.GetPropertyDefinitionsByEntityClassId("FILE").First(Function(x) x.DispName = name)
	End Function

	''' <summary>The items add up in their order; the attachment's name loses both its extensions, a property is found by its name.</summary>
	<Fact>
	Public Sub ANamingSchemeJoinsItsItemsFromTheParentAndTheAttachment()
		Dim store As New Store()
		Dim file = FileWithProperties(store)
		Dim scheme As New NamingSchemeBase("Tested")
		scheme.SchemeItems.Add(New NamingSchemeItemParentName())
		scheme.SchemeItems.Add(New NamingSchemeItemStatic With {.StaticText = "_"})
		scheme.SchemeItems.Add(New NamingSchemeItemPropertyVault With {.PropertyDefinition = VaultProperty(store, "Part Number")})
		scheme.SchemeItems.Add(New NamingSchemeItemStatic With {.StaticText = "_"})
		scheme.SchemeItems.Add(New NamingSchemeItemAttachmentName())
		scheme.SchemeItems.Add(New NamingSchemeItemParentExtension())
		scheme.SchemeItems.Add(New NamingSchemeItemAttachmentExtension())

		Assert.Equal("Bracket_P-100_Sheet.ipt.pdf", NamingSchemeService.GetNameByNameScheme(scheme, "Sheet.idw.pdf", file))
	End Sub

	''' <summary>A string replacer rewrites the path built before it, not what follows.</summary>
	<Fact>
	Public Sub APathSchemeReplacesInThePathBuiltSoFar()
		Dim store As New Store()
		Dim file = FileWithProperties(store)
		Dim scheme As New PathSchemeBase("Tested")
		scheme.SchemeItems.Add(New PathSchemeItemStatic With {.StaticText = "\\server\Projects\"})
		scheme.SchemeItems.Add(New PathSchemeItemPropertyVault With {.PropertyDefinition = VaultProperty(store, "Project")})
		scheme.SchemeItems.Add(New PathSchemeItemStringReplacer With {.From = " ", .To = "_"})
		scheme.SchemeItems.Add(New PathSchemeItemStatic With {.StaticText = "\Old Drawings"})

		Assert.Equal("\\server\Projects\Big_Bridge\Old Drawings", PathSchemeService.GetPathByPathScheme(scheme, file))
	End Sub

#End Region

#Region "Reading the configuration"

	''' <summary>
	''' The configuration is JSON without class names: each configuration comes back as the class its Name
	''' stands for, with what it holds (also nested configurations: scheme items, routers, purgers).
	''' </summary>
	<Fact>
	Public Sub StoredConfigurationsComeBackAsTheClassesTheirNamesStandFor()
		Dim store As New Store()
		Dim profile = JobProcessorTests.Profile("Entity to disc - file", Sub(x)
																			 Dim toDisc = CType(x, JobProcessorCopyFileToDisc)
																			 toDisc.NamingScheme = New NamingSchemeBase("Tested")
																			 toDisc.NamingScheme.SchemeItems.Add(New NamingSchemeItemStatic With {.StaticText = "Copy of "})
																			 toDisc.NamingScheme.SchemeItems.Add(New NamingSchemeItemParentName())
																		 End Sub)
		store.Configure(profile)
		Dim route As New JobScheduledJobRoute()
		CType(route.JobRouting, JobRouting).JobRouters.Add(New JobRouter With {.FromDataServer = "SiteA"})
		Dim purge As New JobScheduledJobPurge()
		CType(purge.JobPurging, JobPurging).JobPurgers.Add(New JobPurger With {.ErrorMessage = "Failed"})
		ConfigurationService.SaveVaultData(New ObservableCollection(Of Object) From {route, purge}, ConfigurationService.JobsScheduledConfigurationVaultStorageKey)
		ConfigurationService.JobsScheduled = Nothing

		Dim toDiscRead = iToolsConfigurationService.ActiveiToolsVaultProfile(True).JobProcessor.JobProcessorContainers.Single(Function(x) x.JobName = "EntityToDisc.File").JobProcessors.Single()
		Dim scheduled = ConfigurationService.JobsScheduled

		Assert.IsType(Of JobProcessorCopyFileToDisc)(toDiscRead)
		Dim items = CType(toDiscRead, JobProcessorCopyFileToDisc).NamingScheme.SchemeItems
		Assert.Equal("Copy of ", Assert.IsType(Of NamingSchemeItemStatic)(items(0)).StaticText)
		Assert.IsType(Of NamingSchemeItemParentName)(items(1))
		Assert.Equal("SiteA", Assert.IsType(Of JobRouter)(CType(Assert.IsType(Of JobScheduledJobRoute)(scheduled(0)).JobRouting, JobRouting).JobRouters.Single()).FromDataServer)
		Assert.Equal("Failed", Assert.IsType(Of JobPurger)(CType(Assert.IsType(Of JobScheduledJobPurge)(scheduled(1)).JobPurging, JobPurging).JobPurgers.Single()).ErrorMessage)
	End Sub

#End Region

#Region "Job types taken"

	''' <summary>
	''' The job processor takes the types the extension supports, less those switched off in the job list
	''' (the manage-jobs window).
	''' </summary>
	<Fact>
	Public Sub TheJobProcessorTakesTheSupportedJobTypesThatTheJobListLeavesOn()
		Dim store As New Store()
		Dim pdf = iToolsConfigurationService.Jobs.Single(Function(x) x.Name = "Inventor.Create.pdf")
		Try
			pdf.IsActive = False
			Dim handler As New Zalnomex.Loader.Vault.LoaderJobProcessor()

			Assert.False(handler.CanProcess("Inventor.Create.pdf"))
			Assert.True(handler.CanProcess("Inventor.Create.dwf"))
		Finally
			pdf.IsActive = True
		End Try
	End Sub

#End Region

#Region "FinalizeJob"

	''' <summary>
	''' A STEP export asked for the model states marked by an iProperty, without naming the iProperty: the job
	''' fails with the code's message once the part is downloaded and opened, and the download is removed.
	''' </summary>
	<Fact>
	Public Sub AJobWhoseConfigurationDoesNotFitFailsWithItsMessageAndLeavesNoDownloadedFiles()
		Dim store = NewStore("$/Designs/Bracket.ipt")
		store.Configure(JobProcessorTests.Profile("Inventor stp", Sub(x)
																	  CType(x, JobProcessorExportInventorModelBase).IncludeModelStates = True
																	  CType(x, JobProcessorExportInventorModelBase).IncludeAllModelStates = False
																  End Sub))

		Dim failed = store.RunJob("Inventor.Create.stp", "$/Designs/Bracket.ipt")

		Assert.Equal("iProperty name and/or value for model state identification for publish is empty", failed?.StatusMsg)
		Dim workingFolder = Environment.GetEnvironmentVariable("PDM_WORKING_FOLDER")
		Assert.True(IO.File.Exists(IO.Path.Combine(workingFolder, "Designs.ipj")), "the project file is the job processor's own, kept")
		Assert.False(IO.File.Exists(IO.Path.Combine(workingFolder, "Designs", "Bracket.ipt")))
	End Sub

#End Region

End Class
