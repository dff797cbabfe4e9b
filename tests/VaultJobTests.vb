Imports Autodesk.Connectivity.WebServices
Imports Xunit
Imports Zalnomex.Common.Vault.Models

''' <summary>
''' The job processor's vault jobs (pre-processing, item updates, attachments, job groups, scheduled
''' jobs), each queued for an entity of a new store and run through the loader's job handler.
''' </summary>
Public Class VaultJobTests

	''' <summary>A new store whose working folder and Inventor project file are enforced, as every job requires.</summary>
	Private Shared Function NewStore() As Store
		Dim store As New Store()
		store.AddFile("$/Designs.ipj")
		Host.Program.UseProjectFile(store.WebServices, "$/Designs.ipj")
		Return store
	End Function

	<Fact>
	Public Sub PreProcessFileSetsPropertiesAndQueuesItsJobs()
		Dim store = NewStore()
		Dim file = store.AddFile("$/Designs/Bracket.ipt")
		Dim checkedBy = store.WebServices.PropertyService.AddPropertyDefinition("Checked By", DataType.Text, {"FILE"})
		store.Configure(JobProcessorTests.Profile("PreProcessor - File", Sub(x)
																			 Dim configuration = CType(x, JobProcessorPreProcessorFile)
																			 configuration.SetProperties.Add(New SetProperty With {.PropertyDefinition = checkedBy, .PropertyValue = "Job processor"})
																			 configuration.Jobs.Add(New JobBase("Inventor.Create.pdf"))
																		 End Sub))

		Dim failed = store.RunJob("PreProcessFile", "$/Designs/Bracket.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim latest = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.ipt"}).Single()
		Assert.Equal("Job processor", store.WebServices.PropertyService.GetProperties("FILE", {latest.Id}, {checkedBy.Id}).Single().Val)
		Assert.Contains(store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue), Function(x) x.Typ = "Inventor.Create.pdf" AndAlso x.ParamArray.Any(Function(p) p.Name = "EntityId" AndAlso p.Val = latest.Id.ToString()))
	End Sub

End Class
