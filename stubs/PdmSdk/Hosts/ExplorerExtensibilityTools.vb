' Stand-in for the explorer's extension tools: the explorer's utilities, reachable from an extension or from another program.
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.Explorer.ExtensibilityTools

	''' <summary>Work the explorer does for an extension.</summary>
	Public Interface IExplorerUtil
		''' <summary>Writes property values of a file: checks it out, writes them and checks it in again (a new version, same content and associations).</summary>
		Sub UpdateFileProperties(file As File, values As Dictionary(Of PropDef, Object))
	End Interface

	Public NotInheritable Class ExplorerLoader

		Private Sub New()
		End Sub

		''' <summary>The utilities of a running explorer, working through its connection.</summary>
		Public Shared Function GetExplorerUtil(application As IApplication) As IExplorerUtil
			Return New ExplorerUtil(application.Connection.WebServiceManager)
		End Function

		''' <summary>The utilities for another program, on the session (ticket) of a user logged on to the server and vault.</summary>
		Public Shared Function LoadExplorerUtil(serverName As String, vaultName As String, userId As Long, ticket As String) As IExplorerUtil
			Dim credentials = New SessionCredentials(New ServerIdentities With {.DataServer = serverName, .FileServer = serverName}, vaultName, ticket)
			Dim manager = New WebServiceManager(credentials)
			If credentials.Session.User.Id <> userId Then Throw New WebServiceException($"The session {ticket} is not of user {userId}")
			Return New ExplorerUtil(manager)
		End Function

		Private Class ExplorerUtil
			Implements IExplorerUtil

			Private ReadOnly _manager As WebServiceManager

			Public Sub New(manager As WebServiceManager)
				_manager = manager
			End Sub

			Public Sub UpdateFileProperties(file As File, values As Dictionary(Of PropDef, Object)) Implements IExplorerUtil.UpdateFileProperties
				Dim service = _manager.DocumentService
				Dim ticket As ByteArray = Nothing
				Dim checkedOut = service.CheckoutFile(file.Id, CheckoutFileOptions.Master, Environment.MachineName, "", "Update properties", ticket)
				Try
					service.UpdateFileProperties({checkedOut.MasterId}, {New PropInstParamArray With {
						.Items = values.Select(Function(v) New PropInstParam With {.PropDefId = v.Key.Id, .Val = v.Value}).ToArray()}})
					Dim associations = service.GetFileAssociationLitesByIds({checkedOut.Id}, FileAssocAlg.None, FileAssociationTypeEnum.None, False,
						FileAssociationTypeEnum.All, False, True, False, True).Where(Function(a) a.ParFileId = checkedOut.Id).
						Select(Function(a) New FileAssocParam With {.CldFileId = a.CldFileId, .Typ = a.Typ, .RefId = a.RefId, .Source = a.Source, .ExpectedVaultPath = a.ExpectedVaultPath}).ToArray()
					service.CheckinUploadedFile(checkedOut.MasterId, "Update properties", False, checkedOut.ModDate, associations, Nothing, False, Nothing,
						checkedOut.FileClass, checkedOut.Hidden, Nothing)
				Catch
					service.UndoCheckoutFile(checkedOut.MasterId, ticket)
					Throw
				End Try
			End Sub

		End Class

	End Class

End Namespace
