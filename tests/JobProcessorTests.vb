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

End Class
