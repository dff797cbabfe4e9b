' Stand-in for the PDM system's server/web services: the admin, auth, security and information services (users, roles, sessions, access control, the server's facts).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	Public Class AdminService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		Public Function GetAllUsers() As User()
			Return Store.Read(Function(d) d.Users.Select(Function(u) u.User).ToArray())
		End Function

		Public Function GetRolesByUserId(userId As Long) As Role()
			Return Store.Read(Function(d)
								  Dim user = d.Users.FirstOrDefault(Function(u) u.User.Id = userId)
								  If user Is Nothing Then Throw New WebServiceException($"No user with id {userId}")
								  Return d.Roles.Where(Function(r) user.RoleIds.Contains(r.Id)).ToArray()
							  End Function)
		End Function

		Public Function GetServerConfiguration() As ServerCfg
			Return Store.Read(Function(d) New ServerCfg With {.CtntSrcArray = d.ContentSources.ToArray()})
		End Function

	End Class

	Public Class AuthService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

	End Class

	''' <summary>Access control lists of entities: entries per user or group.</summary>
	Public Class SecurityService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		''' <summary>The lists of the entities that have one; ACLArray is Nothing when none has.</summary>
		Public Function GetEntACLsByEntityIds(entityIds As Long()) As EntsAndACLs
			Return Store.Read(Function(d)
								  Dim records = d.Acls.Where(Function(a) entityIds.Contains(a.EntityId)).ToArray()
								  Return New EntsAndACLs With {
									  .ACLArray = If(records.Any(), records.Select(Function(a) a.Acl).ToArray(), Nothing)}
							  End Function)
		End Function

		''' <summary>Sets the list of an entity; Nothing removes it (the entity is then open to all).</summary>
		Public Function UpdateACL(entityId As Long, entries As ACE(), propagation As PrpgType) As ACL
			Return Store.Write(Function(d)
								   If d.EntityClassOf(entityId) Is Nothing Then Throw New WebServiceException($"No entity with id {entityId}")
								   d.Acls.RemoveAll(Function(a) a.EntityId = entityId)
								   If entries Is Nothing Then Return Nothing
								   Dim record = New AclRecord With {.EntityId = entityId, .Acl = New ACL With {.Id = d.NewId(), .ACEArray = entries}}
								   d.Acls.Add(record)
								   Return record.Acl
							   End Function)
		End Function

	End Class

	Public Enum PrpgType
		None = 0
		ReplaceChildren = 1
	End Enum

	Public Class InformationService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		''' <summary>What this server offers: one product with items, change orders and custom objects (the professional edition).</summary>
		Public Function GetSupportedProducts() As Product()
			Return {New Product With {.ProductVersion = "28.0", .IsProfessionalEdition = True}}
		End Function

	End Class

End Namespace
