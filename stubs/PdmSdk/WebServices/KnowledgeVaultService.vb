' Stand-in for the PDM system's server/web services: the knowledge vault service (vault options, persistent ids).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	Public Class KnowledgeVaultService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		''' <summary>The value of a vault option; Nothing when it is not set.</summary>
		Public Function GetVaultOption(name As String) As String
			Return Store.Read(Function(d)
								  Dim value As String = Nothing
								  d.Options.TryGetValue(name, value)
								  Return value
							  End Function)
		End Function

		''' <summary>Sets a vault option; Nothing removes it.</summary>
		Public Sub SetVaultOption(name As String, value As String)
			Store.Write(Sub(d)
							If value Is Nothing Then
								d.Options.Remove(name)
							Else
								d.Options(name) = value
							End If
						End Sub)
		End Sub

		''' <summary>Ids that name entities across sessions: the master id (Latest) or the iteration id, with the class.</summary>
		Public Function GetPersistentIds(entityClassId As String, entityIds As Long(), options As EntPersistOpt) As String()
			Return Store.Read(Function(d) entityIds.Select(Function(id)
																   Dim stable = id
																   If options = EntPersistOpt.Latest Then
																	   Select Case entityClassId
																		   Case "FILE" : stable = d.FileVersion(id).File.MasterId
																		   Case "ITEM" : stable = d.ItemIteration(id).Item.MasterId
																	   End Select
																   End If
																   Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes($"{entityClassId}:{stable}"))
															   End Function).ToArray())
		End Function

		Public Function CheckRolePermissions(apiCallNames As String()) As Boolean()
			Return Store.Read(Function(d) d.RolePermissions(UserId, apiCallNames))
		End Function

	End Class

End Namespace
