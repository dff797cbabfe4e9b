Imports Autodesk.Connectivity.WebServices
Imports Xunit
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Models
Imports Is_ = Zalnomex.Common.Vault.Enums.Condition

''' <summary>
''' The server extension: lifecycle changes made through the stand-in's services, with the extension
''' registered by the loader as the server does.
''' </summary>
Public Class ServerExtensionTests

	''' <summary>The server loads its extensions once per process; their handlers stay registered.</summary>
	Private Shared ReadOnly Loaded As New Lazy(Of Boolean)(Function()
															   Call New Zalnomex.Loader.Vault.LoaderWebService().OnLoad()
															   Return True
														   End Function)

	''' <summary>Stores a profile holding one action of the given kind, set up by configure_, with the server extension loaded.</summary>
	Private Shared Sub Configure(Of T As LifeCycleChangeActionBase)(store As Store, configure_ As Action(Of T))
		Dim unused = Loaded.Value
		Dim action = ConfigurationService.GetNewLifeCycleChangeActionsList().OfType(Of T)().First()
		configure_(action)
		Dim profile As New iToolsConfiguration("Test")
		profile.LifeCycleChangeBehavior.LifeCycleChangeActions.Add(action)
		store.Configure(profile)
	End Sub

	''' <summary>A condition list with one condition on a property given by its name.</summary>
	Private Shared Function Conditions(propertyName As String, condition As Is_, value As Object) As ConditionList
		Dim result As New ConditionList(propertyName)
		result.Conditions.Add(New Condition With {.PropertyDefinition = propertyName.ToPropertyDefinition(), .ValidationCondition = condition, .Value = value})
		Return result
	End Function

	''' <summary>The value of a property, by its name, of an entity version.</summary>
	Private Shared Function Value(store As Store, entityClassId As String, id As Long, propertyName As String) As Object
		Dim definition = store.WebServices.PropertyService.GetPropertyDefinitionsByEntityClassId(entityClassId).First(Function(x) x.DispName = propertyName)
		Return store.WebServices.PropertyService.GetProperties(entityClassId, {id}, {definition.Id}).FirstOrDefault()?.Val
	End Function

	<Fact>
	Public Sub FileReleaseIsRefusedWithTheRestrictionMessage()
		Dim store As New Store()
		Dim file = store.AddFile("$/Designs/Bracket.ipt")
		Configure(Of LifeCycleChangeActionFile)(store, Sub(x)
														   x.RestrictionToStates.Add(New RestrictionToState("Released"))
														   x.RestrictionMessage = "Not without a review"
													   End Sub)

		Dim refused = Assert.Throws(Of WebServiceException)(Sub() store.ChangeState(file, "Released"))

		Assert.Equal({"Bracket.ipt: Not without a review"}, refused.Restrictions.Select(Function(x) x.ToString()))
		Assert.Equal("Work in Progress", store.WebServices.DocumentService.GetLatestFileByMasterId(file.MasterId).FileLfCyc.LfCycStateName)
	End Sub

	<Fact>
	Public Sub FileReopenedGetsItsPropertiesAndJob()
		Dim store As New Store()
		Dim file = store.ChangeState(store.AddFile("$/Designs/Bracket.ipt"), "Released")
		store.WebServices.PropertyService.AddPropertyDefinition("Reopened By", DataType.Text, {"FILE"})
		store.WebServices.PropertyService.AddPropertyDefinition("Reason", DataType.Text, {"FILE"})
		Configure(Of LifeCycleChangeActionFile)(store, Sub(x)
														   x.PreConditionLists.Add(Conditions("State", Is_.Is, "Released"))
														   x.PostConditionLists.Add(Conditions("State", Is_.Is, "Work in Progress"))
														   x.CopyProperties.Add(New CopyProperty With {.FromPropertyDefinition = "Created By".ToPropertyDefinition(), .ToPropertyDefinition = "Reopened By".ToPropertyDefinition()})
														   x.SetProperties.Add(New SetProperty With {.PropertyDefinition = "Reason".ToPropertyDefinition(), .PropertyValue = "Change request"})
														   x.Jobs.Add(ConfigurationService.GetNewJobsList().First(Function(j) j.Name = "PreProcessFile"))
													   End Sub)

		store.ChangeState(file, "Work in Progress")

		Dim latest = store.WebServices.DocumentService.GetLatestFileByMasterId(file.MasterId)
		Assert.Equal({"Administrator", "Change request"}, {"Reopened By", "Reason"}.Select(Function(x) Value(store, "FILE", latest.Id, x)))
		Dim job = store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue).Single()
		Assert.Equal(("PreProcessFile", latest.Id.ToString()), (job.Typ, job.ParamArray.First(Function(x) x.Name = "EntityId").Val))
	End Sub

End Class
