Imports Xunit
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Extension.iTools.Models

''' <summary>
''' The job processor's jobs, each queued for an entity of a new store and run through the loader's
''' job handler as the host example does.
''' </summary>
Public Class JobProcessorTests

	''' <summary>A profile whose container for the job type holds the configuration the configuration editor adds for it.</summary>
	Friend Shared Function Profile(containerName As String, Optional configure As Action(Of Object) = Nothing) As iToolsConfiguration
		Dim result As New iToolsConfiguration("Test")
		Dim container = ConfigurationService.ToJobProcessorsContainers(New List(Of Object)).First(Function(x) x.Name = containerName)
		Dim configuration = ConfigurationService.ToNewCommonConfiguration(containerName)
		configure?.Invoke(configuration)
		container.JobProcessors.Add(configuration)
		result.JobProcessor.JobProcessorContainers.Add(container)
		Return result
	End Function

	''' <summary>A drawing, released, in a vault whose working folder and Inventor project file are enforced.</summary>
	Private Shared Function ReleasedDrawing(store As Store) As Autodesk.Connectivity.WebServices.File
		Dim drawing = store.AddFile("$/Designs/Bracket.idw")
		store.AddFile("$/Designs.ipj")
		Host.Program.UseProjectFile(store.WebServices, "$/Designs.ipj")
		Return store.ChangeState(drawing, "Released")
	End Function

	<Fact>
	Public Sub InventorPdfIsAddedAsDesignRepresentationInTheDrawingsState()
		Dim store As New Store()
		Dim drawing = ReleasedDrawing(store)
		store.Configure(Profile("Inventor pdf"))

		Dim failed = store.RunJob("Inventor.Create.pdf", "$/Designs/Bracket.idw")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim pdf = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.idw.pdf"}).Single()
		Assert.Equal(Autodesk.Connectivity.WebServices.FileClassification.DesignRepresentation, pdf.FileClass)
		Assert.Equal("Released", pdf.FileLfCyc.LfCycStateName)
		Assert.StartsWith("%PDF", Text.Encoding.ASCII.GetString(store.Download(pdf)))
	End Sub

End Class
