' Stand-in for the PDM system's server/web services: the state of the server's store and its first seed.
Namespace Autodesk.Connectivity.WebServices

	Friend Class SessionRecord
		Public Property Ticket As String
		Public Property UserId As Long
	End Class

	Friend Class UserRecord
		Public Property User As User
		Public Property Password As String
		Public Property RoleIds As New List(Of Long)
	End Class

	''' <summary>One file version with its content and the associations it was checked in with.</summary>
	Friend Class FileRecord
		Public Property File As File
		Public Property ContentId As Long
		Public Property Assocs As New List(Of FileAssocLite)
	End Class

	''' <summary>A content file; Props are the properties the content carries (moniker to value).</summary>
	Friend Class ContentRecord
		Public Property Id As Long
		Public Property Size As Long
		Public Property Checksum As Integer
		Public Property Props As New Dictionary(Of String, Object)
	End Class

	''' <summary>One item iteration; an iteration not yet committed is an edit copy.</summary>
	Friend Class ItemRecord
		Public Property Item As Item
		Public Property Committed As Boolean
		Public Property FileLinks As New List(Of ItemFileAssoc)
		Public Property Bom As New List(Of ItemAssoc)
		Public Property Attachments As New List(Of Attmt)
	End Class

	Friend Class EntityRef
		Public Property EntClassId As String
		Public Property MasterId As Long
	End Class

	Friend Class ChangeOrderRecord
		Public Property ChangeOrder As ChangeOrder
		Public Property InEdit As Boolean
		Public Property AttachmentIds As New List(Of Long)
		Public Property Records As New List(Of EntityRef)
	End Class

	Friend Class PropDefRecord
		Public Property Def As PropDef
		Public Property Mappings As New List(Of EntClassCtntSrcPropCfg)
		Public Property Constraints As New List(Of PropConstr)
		Public Property ListValues As New List(Of Object)
	End Class

	Friend Class PropValueRecord
		Public Property EntityId As Long
		Public Property PropDefId As Long
		Public Property Val As Object
	End Class

	''' <summary>A category with its behaviours: the lifecycle and revision scheme it starts in, the user properties it carries.</summary>
	Friend Class CategoryRecord
		Public Property Cat As Cat
		Public Property LfCycDefId As Long
		Public Property RevDefId As Long
		Public Property PropDefIds As New List(Of Long)
	End Class

	Friend Class NumSchmRecord
		Public Property Scheme As NumSchm
		Public Property Counter As Long
	End Class

	Friend Class AclRecord
		Public Property EntityId As Long
		Public Property Acl As ACL
	End Class

	''' <summary>Settings of the vault the services report; they keep their defaults unless the store file is edited.</summary>
	Friend Class StoreSettings
		Public Property EnforceWorkingFolder As Boolean
		Public Property WorkingFolder As String = ""
		Public Property EnforceInventorProjectFile As Boolean
		Public Property InventorProjectFile As String = ""
		Public Property BlockExplorerDesignFileCheckin As Boolean
	End Class

	''' <summary>Everything a store holds; the services change it only inside VaultStore.Write.</summary>
	Partial Friend Class StoreData

		Public Property NextId As Long = 1
		Public Property Settings As New StoreSettings
		Public Property Users As New List(Of UserRecord)
		Public Property Roles As New List(Of Role)
		Public Property Sessions As New List(Of SessionRecord)
		Public Property Folders As New List(Of Folder)
		Public Property Files As New List(Of FileRecord)
		Public Property Contents As New List(Of ContentRecord)
		Public Property Links As New List(Of Lnk)
		Public Property Items As New List(Of ItemRecord)
		Public Property ChangeOrders As New List(Of ChangeOrderRecord)
		Public Property CustomEntityDefinitions As New List(Of CustEntDef)
		Public Property CustomEntities As New List(Of CustEnt)
		Public Property PropertyDefinitions As New List(Of PropDefRecord)
		Public Property PropertyValues As New List(Of PropValueRecord)
		Public Property Categories As New List(Of CategoryRecord)
		Public Property LifeCycleDefinitions As New List(Of LfCycDef)
		Public Property RevisionDefinitions As New List(Of RevDef)
		Public Property NumberingSchemes As New List(Of NumSchmRecord)
		Public Property Units As New List(Of UnitOfMeasure)
		Public Property ContentSources As New List(Of CtntSrc)
		Public Property Acls As New List(Of AclRecord)
		Public Property Options As New Dictionary(Of String, String)
		Public Property Jobs As New List(Of Job)
		Public Property ScheduledJobs As New List(Of SchedJob)

		Friend Function NewId() As Long
			NextId += 1
			Return NextId - 1
		End Function

#Region "Seed"

		''' <summary>
		''' The minimum the callers need: the root folder "$", the user Administrator (empty password) with
		''' the role Administrator, the system property definitions, one lifecycle, one revision scheme, the
		''' category "Base" using both, numbering schemes, the unit "Each" and the content sources.
		''' </summary>
		Friend Sub Seed()
			Dim role = New Role With {.Id = NewId(), .Name = "Administrator"}
			Roles.Add(role)
			Dim admin = New User With {.Id = NewId(), .Name = "Administrator", .IsActive = True}
			Users.Add(New UserRecord With {.User = admin, .Password = "", .RoleIds = New List(Of Long) From {role.Id}})

			Dim lifeCycle = New LfCycDef With {.Id = NewId(), .SysName = "SimpleReleaseProcess", .DispName = "Simple Release Process"}
			Dim states = {("Work in Progress", False, False), ("Released", True, False), ("Obsolete", False, True)}.
				Select(Function(s, i) New LfCycState With {.Id = NewId(), .Name = s.Item1, .DispName = s.Item1, .LfCycDefId = lifeCycle.Id, .IsDflt = (i = 0), .DispOrder = i, .IsReleasedState = s.Item2, .IsObsoleteState = s.Item3}).ToArray()
			lifeCycle.StateArray = states
			lifeCycle.TransArray = {(0, 1), (1, 0), (1, 2), (2, 0)}.Select(Function(t) New LfCycTrans With {.Id = NewId(), .FromId = states(t.Item1).Id, .ToId = states(t.Item2).Id}).ToArray()
			LifeCycleDefinitions.Add(lifeCycle)

			Dim revisionScheme = New RevDef With {.Id = NewId(), .SysName = "StandardAlphabetic", .DispName = "Standard Alphabetic Format",
				.Labels = Enumerable.Range(AscW("A"c), 26).Select(Function(c) ChrW(c).ToString()).ToArray()}
			RevisionDefinitions.Add(revisionScheme)

			Dim allClasses = {"FILE", "FLDR", "ITEM", "CO", "CUSTENT"}
			Categories.Add(New CategoryRecord With {.Cat = New Cat With {.Id = NewId(), .Name = "Base", .SysName = "Base", .EntClassIdArray = allClasses}, .LfCycDefId = lifeCycle.Id, .RevDefId = revisionScheme.Id})

			Folders.Add(New Folder With {.Id = NewId(), .Name = "$", .FullName = "$", .ParId = -1, .CreateUserName = admin.Name})

			Dim sequence = Function() New NumSchmField() {New AutogenField With {.Name = "Sequence", .FieldTyp = FieldType.Autogenerated, .Len = 6, .[From] = 1}}
			NumberingSchemes.Add(New NumSchmRecord With {.Scheme = New NumSchm With {.SchmID = NewId(), .Name = "Sequential", .EntClassId = "FILE", .IsAct = True, .IsDflt = True, .FieldArray = sequence()}})
			NumberingSchemes.Add(New NumSchmRecord With {.Scheme = New NumSchm With {.SchmID = NewId(), .Name = "Sequential", .EntClassId = "FLDR", .IsAct = True, .IsDflt = True, .FieldArray = sequence()}})
			NumberingSchemes.Add(New NumSchmRecord With {.Scheme = New NumSchm With {.SchmID = NewId(), .Name = "Sequential", .EntClassId = "ITEM", .IsAct = True, .IsDflt = True, .FieldArray = sequence()}})
			NumberingSchemes.Add(New NumSchmRecord With {.Scheme = New NumSchm With {.SchmID = NewId(), .Name = "Mapped", .EntClassId = "ITEM", .IsAct = True,
				.FieldArray = {New FreeTxtField With {.Name = "Number", .FieldTyp = FieldType.FreeText, .MinLen = 1, .MaxLen = 256, .DfltVal = ""}}}})

			Units.Add(New UnitOfMeasure With {.Id = NewId(), .UnitName = "Each", .Abbreviation = "ea", .SysName = "Each"})

			For Each source In {"IFilter", "Inventor", "AutoCAD"}
				ContentSources.Add(New CtntSrc With {.Id = NewId(), .SysName = source, .DispName = source})
			Next

			For Each definition In SystemProperties.Definitions
				PropertyDefinitions.Add(New PropDefRecord With {.Def = New PropDef With {
					.Id = NewId(), .SysName = definition.SysName, .DispName = definition.DispName, .Typ = definition.Typ, .IsSys = True, .IsAct = True,
					.EntClassAssocArray = definition.Classes.Select(Function(c) New EntClassAssoc With {.EntClassId = c}).ToArray()}})
			Next
		End Sub

#End Region

#Region "Look-ups"

		Friend Function UserById(id As Long) As User
			Return Users.Select(Function(u) u.User).FirstOrDefault(Function(u) u.Id = id)
		End Function

		Friend Function UserName(id As Long) As String
			Return UserById(id)?.Name
		End Function

		Friend Function FolderById(id As Long) As Folder
			Dim folder = Folders.FirstOrDefault(Function(f) f.Id = id)
			If folder Is Nothing Then Throw New WebServiceException($"No folder with id {id}")
			Return folder
		End Function

		Friend Function FolderByPath(fullName As String) As Folder
			Dim path = If(fullName, "").Replace("\"c, "/"c).TrimEnd("/"c)
			Return Folders.FirstOrDefault(Function(f) String.Equals(f.FullName, path, StringComparison.OrdinalIgnoreCase))
		End Function

		Friend Function FileVersion(id As Long) As FileRecord
			Dim file = Files.FirstOrDefault(Function(f) f.File.Id = id)
			If file Is Nothing Then Throw New WebServiceException($"No file version with id {id}")
			Return file
		End Function

		Friend Function FileVersions(masterId As Long) As IEnumerable(Of FileRecord)
			Return Files.Where(Function(f) f.File.MasterId = masterId).OrderBy(Function(f) f.File.VerNum)
		End Function

		Friend Function LatestFile(masterId As Long) As FileRecord
			Dim file = FileVersions(masterId).LastOrDefault()
			If file Is Nothing Then Throw New WebServiceException($"No file with master id {masterId}")
			Return file
		End Function

		Friend Function ItemIteration(id As Long) As ItemRecord
			Dim item = Items.FirstOrDefault(Function(i) i.Item.Id = id)
			If item Is Nothing Then Throw New WebServiceException($"No item iteration with id {id}")
			Return item
		End Function

		''' <summary>The latest committed iteration of an item.</summary>
		Friend Function LatestItem(masterId As Long) As ItemRecord
			Dim item = Items.Where(Function(i) i.Item.MasterId = masterId AndAlso i.Committed).OrderBy(Function(i) i.Item.Id).LastOrDefault()
			If item Is Nothing Then Throw New WebServiceException($"No item with master id {masterId}")
			Return item
		End Function

		Friend Function CategoryById(id As Long) As CategoryRecord
			Dim category = Categories.FirstOrDefault(Function(c) c.Cat.Id = id)
			If category Is Nothing Then Throw New WebServiceException($"No category with id {id}")
			Return category
		End Function

		Friend Function DefaultCategory(entityClassId As String) As CategoryRecord
			Return Categories.First(Function(c) c.Cat.EntClassIdArray.Contains(entityClassId))
		End Function

		Friend Function CatInfoOf(category As CategoryRecord) As CatInfo
			Return New CatInfo With {.CatId = category.Cat.Id, .CatName = category.Cat.Name}
		End Function

		Friend Function LifeCycleById(id As Long) As LfCycDef
			Dim definition = LifeCycleDefinitions.FirstOrDefault(Function(l) l.Id = id)
			If definition Is Nothing Then Throw New WebServiceException($"No lifecycle definition with id {id}")
			Return definition
		End Function

		''' <summary>The lifecycle facts of a state of a definition; no definition (id 0) gives no lifecycle.</summary>
		Friend Function LfCycOf(definitionId As Long, stateId As Long) As EntLfCyc
			If definitionId <= 0 Then Return New EntLfCyc With {.LfCycDefId = 0, .LfCycStateId = 0}
			Dim definition = LifeCycleById(definitionId)
			Dim state = If(definition.StateArray.FirstOrDefault(Function(s) s.Id = stateId), definition.StateArray.First(Function(s) s.IsDflt))
			Return New EntLfCyc With {.LfCycDefId = definition.Id, .LfCycStateId = state.Id, .LfCycStateName = state.DispName,
				.Released = state.IsReleasedState, .Obsolete = state.IsObsoleteState}
		End Function

		Friend Function RevisionDefinitionById(id As Long) As RevDef
			Return RevisionDefinitions.FirstOrDefault(Function(r) r.Id = id)
		End Function

		Friend Function FirstRevisionLabel(revDefId As Long) As String
			Return If(RevisionDefinitionById(revDefId)?.Labels.FirstOrDefault(), "")
		End Function

		Friend Function PropertyDefinition(id As Long) As PropDefRecord
			Dim definition = PropertyDefinitions.FirstOrDefault(Function(p) p.Def.Id = id)
			If definition Is Nothing Then Throw New WebServiceException($"No property definition with id {id}")
			Return definition
		End Function

		''' <summary>The class of the entity an id belongs to: FLDR, FILE, ITEM, CO, CUSTENT or LINK; Nothing for no entity.</summary>
		Friend Function EntityClassOf(id As Long) As String
			If Folders.Any(Function(f) f.Id = id) Then Return "FLDR"
			If Files.Any(Function(f) f.File.Id = id) Then Return "FILE"
			If Items.Any(Function(i) i.Item.Id = id) Then Return "ITEM"
			If ChangeOrders.Any(Function(c) c.ChangeOrder.Id = id) Then Return "CO"
			If CustomEntities.Any(Function(c) c.Id = id) Then Return "CUSTENT"
			If Links.Any(Function(l) l.Id = id) Then Return "LINK"
			Return Nothing
		End Function

		''' <summary>A link with the current name of the entity it leads to.</summary>
		Friend Function Named(link As Lnk) As Lnk
			Dim value As Object = Nothing
			Dim copy = VaultStore.Copy(link)
			If SystemProperties.TryCompute(Me, link.ToEntClsId, link.ToEntId, "Name", value) Then copy.ToName = CStr(value)
			Return copy
		End Function

		''' <summary>Checks that a lifecycle change is allowed: a state of the definition, reached by one of its transitions.</summary>
		Friend Function TargetState(current As EntLfCyc, toStateId As Long) As LfCycState
			If current Is Nothing OrElse current.LfCycDefId <= 0 Then Throw New WebServiceException("The entity has no lifecycle")
			Dim definition = LifeCycleById(current.LfCycDefId)
			Dim state = definition.StateArray.FirstOrDefault(Function(s) s.Id = toStateId)
			If state Is Nothing Then Throw New WebServiceException($"State {toStateId} is not a state of {definition.DispName}")
			If state.Id <> current.LfCycStateId AndAlso Not definition.TransArray.Any(Function(t) t.FromId = current.LfCycStateId AndAlso t.ToId = state.Id) Then
				Throw New WebServiceException($"{definition.DispName} has no transition from {current.LfCycStateName} to {state.DispName}")
			End If
			Return state
		End Function

		Friend Function ContentById(id As Long) As ContentRecord
			Dim content = Contents.FirstOrDefault(Function(c) c.Id = id)
			If content Is Nothing Then Throw New WebServiceException($"No content with id {id}")
			Return content
		End Function

#End Region

#Region "User property values"

		Friend Function StoredValue(entityId As Long, propDefId As Long) As PropValueRecord
			Return PropertyValues.FirstOrDefault(Function(v) v.EntityId = entityId AndAlso v.PropDefId = propDefId)
		End Function

		Friend Sub SetStoredValue(entityId As Long, propDefId As Long, value As Object)
			Dim record = StoredValue(entityId, propDefId)
			If record Is Nothing Then
				PropertyValues.Add(New PropValueRecord With {.EntityId = entityId, .PropDefId = propDefId, .Val = value})
			Else
				record.Val = value
			End If
		End Sub

		''' <summary>A new version or iteration carries the stored values of the one it was made from.</summary>
		Friend Sub CopyStoredValues(fromEntityId As Long, toEntityId As Long)
			For Each value In PropertyValues.Where(Function(v) v.EntityId = fromEntityId).ToArray()
				SetStoredValue(toEntityId, value.PropDefId, value.Val)
			Next
		End Sub

#End Region

	End Class

End Namespace
