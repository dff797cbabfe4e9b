Imports Autodesk.Connectivity.Extensibility.Framework
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.WebServicesTools
Imports Xunit

''' <summary>The PDM server stand-in: stores per server, sessions, versions and lifecycle-change events.</summary>
Public Class PdmStoreTests

	Private Shared Function LogOn(server As String) As WebServiceManager
		Environment.SetEnvironmentVariable(VaultStore.StoreFolderVariable, IO.Path.Combine(IO.Path.GetTempPath(), "PdmStoreTests-" & Process.GetCurrentProcess().Id))
		Return New WebServiceManager(New UserPasswordCredentials(New ServerIdentities With {.DataServer = server, .FileServer = server}, "Vault", "Administrator", "", False))
	End Function

	Private Shared Function AddFile(manager As WebServiceManager, name As String) As File
		Dim root = manager.DocumentService.GetFolderRoot()
		Dim ticket = manager.FilestoreService.UploadFile(Text.Encoding.UTF8.GetBytes(name))
		Return manager.DocumentService.AddUploadedFile(root.Id, name, "", DateTime.Now, Nothing, Nothing, FileClassification.None, False, ticket)
	End Function

	<Fact>
	Public Sub CheckinMakesAVersionWithTheUploadedContent()
		Using manager = LogOn("versions")
			Dim file = AddFile(manager, $"{Guid.NewGuid()}.ipt")
			Dim download As ByteArray = Nothing
			manager.DocumentService.CheckoutFile(file.Id, CheckoutFileOptions.Master, "pc", "", "", download)
			Dim upload = manager.FilestoreService.UploadFile(Text.Encoding.UTF8.GetBytes("changed"))
			Dim version2 = manager.DocumentService.CheckinUploadedFile(file.MasterId, "", False, DateTime.Now, Nothing, Nothing, False, Nothing, FileClassification.None, False, upload)
			Assert.Equal(2, version2.VerNum)
			Assert.False(version2.CheckedOut)
			Dim latest = manager.DocumentService.GetDownloadTicketsByFileIds({version2.Id}).First()
			Assert.Equal("changed", Text.Encoding.UTF8.GetString(manager.FilestoreService.DownloadFile(latest)))
		End Using
	End Sub

	<Fact>
	Public Sub ARestrictionStopsTheStateChangeAndTheEventsRunInOrder()
		Using manager = LogOn("events")
			Dim file = AddFile(manager, $"{Guid.NewGuid()}.ipt")
			Dim released = manager.LifeCycleService.GetAllLifeCycleDefinitions().First().StateArray.First(Function(s) s.IsReleasedState)
			Dim calls As New List(Of String)
			Dim refuse = True
			Dim getRestrictions As EventHandler(Of UpdateFileLifeCycleStateCommandEventArgs) = Sub(s, a)
																									calls.Add("GetRestrictions")
																									If refuse AndAlso a.FileMasterIds.Contains(file.MasterId) Then a.AddRestriction(New ExtensionRestriction(file.Name, "not yet"))
																								End Sub
			Dim pre As EventHandler(Of UpdateFileLifeCycleStateCommandEventArgs) = Sub(s, a) calls.Add("Pre")
			Dim post As EventHandler(Of UpdateFileLifeCycleStateCommandEventArgs) = Sub(s, a) calls.Add("Post")
			AddHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.GetRestrictions, getRestrictions
			AddHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.Pre, pre
			AddHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.Post, post
			Try
				Dim fault = Assert.ThrowsAny(Of Exception)(Sub() manager.DocumentServiceExtensions.UpdateFileLifeCycleStates({file.MasterId}, {released.Id}, ""))
				Assert.Contains("not yet", fault.Message)
				Assert.Equal("Work in Progress", manager.DocumentService.GetLatestFileByMasterId(file.MasterId).FileLfCyc.LfCycStateName)
				Assert.Equal({"GetRestrictions"}, calls)

				refuse = False
				calls.Clear()
				manager.DocumentServiceExtensions.UpdateFileLifeCycleStates({file.MasterId}, {released.Id}, "")
				Assert.Equal({"GetRestrictions", "Pre", "Post"}, calls)
				Assert.Equal("Released", manager.DocumentService.GetLatestFileByMasterId(file.MasterId).FileLfCyc.LfCycStateName)
			Finally
				RemoveHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.GetRestrictions, getRestrictions
				RemoveHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.Pre, pre
				RemoveHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.Post, post
			End Try
		End Using
	End Sub

	<Fact>
	Public Sub EachServerNameHasItsOwnStore()
		Dim jobType = Guid.NewGuid().ToString()
		Using source = LogOn("source"), target = LogOn("target")
			source.JobService.AddJob(jobType, "", {New JobParam With {.Name = "EntityId", .Val = "1"}}, 10)
			Assert.Single(source.JobService.GetJobsByDate(1000, New DateTime(2000, 1, 1)).Where(Function(j) j.Typ = jobType))
			Assert.Empty(target.JobService.GetJobsByDate(1000, New DateTime(2000, 1, 1)).Where(Function(j) j.Typ = jobType))
		End Using
	End Sub

	<Fact>
	Public Sub AWrongPasswordIsRefused()
		LogOn("passwords").Dispose()
		Environment.SetEnvironmentVariable(VaultStore.StoreFolderVariable, IO.Path.Combine(IO.Path.GetTempPath(), "PdmStoreTests-" & Process.GetCurrentProcess().Id))
		Assert.ThrowsAny(Of Exception)(Function() New WebServiceManager(New UserPasswordCredentials(New ServerIdentities With {.DataServer = "passwords"}, "Vault", "Administrator", "wrong", False)))
	End Sub

End Class
