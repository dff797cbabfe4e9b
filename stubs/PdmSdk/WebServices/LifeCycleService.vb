' Stand-in for the PDM system's server/web services: the lifecycle, revision and category services (definitions the store holds).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	Public Class LifeCycleService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		Public Function GetAllLifeCycleDefinitions() As LfCycDef()
			Return Store.Read(Function(d) d.LifeCycleDefinitions.ToArray())
		End Function

		''' <summary>The transitions the user may make: all for administrators, none for others.</summary>
		Public Function GetAllowedLifeCycleStateTransitionIds() As Long()
			Return Store.Read(Function(d)
								  If Not d.RolePermissions(UserId, {"UpdateLifeCycleStates"}).First() Then Return New Long() {}
								  Return d.LifeCycleDefinitions.SelectMany(Function(l) l.TransArray).Select(Function(t) t.Id).ToArray()
							  End Function)
		End Function

	End Class

	Public Class RevisionService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		Public Function GetAllRevisionDefinitionInfo() As RevDefInfo
			Return Store.Read(Function(d) New RevDefInfo With {.RevDefArray = d.RevisionDefinitions.ToArray()})
		End Function

	End Class

	Public Class CategoryService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		Public Function GetCategoriesByEntityClassId(entityClassId As String, activeOnly As Boolean) As Cat()
			Return Store.Read(Function(d) d.Categories.Select(Function(c) c.Cat).Where(Function(c) c.EntClassIdArray.Contains(entityClassId)).ToArray())
		End Function

		Public Function GetCategoryById(categoryId As Long) As Cat
			Return Store.Read(Function(d) d.CategoryById(categoryId).Cat)
		End Function

		''' <summary>A new category of an entity class, set up by an administrator: its entities start in the lifecycle and revision scheme of the class's first category.</summary>
		Public Function AddCategory(entityClassId As String, name As String) As Cat
			Return Store.Write(Function(d)
								   If d.Categories.Any(Function(c) c.Cat.EntClassIdArray.Contains(entityClassId) AndAlso String.Equals(c.Cat.Name, name, StringComparison.OrdinalIgnoreCase)) Then
									   Throw New WebServiceException($"A category '{name}' exists")
								   End If
								   Dim first = d.DefaultCategory(entityClassId)
								   Dim category = New CategoryRecord With {.Cat = New Cat With {.Id = d.NewId(), .Name = name, .SysName = name, .EntClassIdArray = {entityClassId}}, .LfCycDefId = first.LfCycDefId, .RevDefId = first.RevDefId}
								   d.Categories.Add(category)
								   Return category.Cat
							   End Function)
		End Function

		''' <summary>
		''' The behaviours of a category, one configuration per name asked for: "UserDefinedProperty" (the user
		''' properties it carries), "LifeCycle" and "RevisionScheme" (what it starts in).
		''' </summary>
		Public Function GetCategoryConfigurationById(categoryId As Long, behaviorNames As String()) As CatCfg
			Return Store.Read(Function(d)
								  Dim category = d.CategoryById(categoryId)
								  Dim configurations = If(behaviorNames, {"UserDefinedProperty", "LifeCycle", "RevisionScheme"}).Select(Function(name)
									  Dim behaviors As IEnumerable(Of Bhv)
									  Select Case name
										  Case "UserDefinedProperty"
											  behaviors = category.PropDefIds.Select(Function(id) d.PropertyDefinition(id).Def).Select(Function(p) New Bhv With {.Id = p.Id, .Name = p.SysName, .DisplayName = p.DispName})
										  Case "LifeCycle"
											  behaviors = d.LifeCycleDefinitions.Where(Function(l) l.Id = category.LfCycDefId).Select(Function(l) New Bhv With {.Id = l.Id, .Name = l.SysName, .DisplayName = l.DispName})
										  Case "RevisionScheme"
											  behaviors = d.RevisionDefinitions.Where(Function(r) r.Id = category.RevDefId).Select(Function(r) New Bhv With {.Id = r.Id, .Name = r.SysName, .DisplayName = r.DispName})
										  Case Else
											  behaviors = Enumerable.Empty(Of Bhv)()
									  End Select
									  Return New BhvCfg With {.Name = name, .BhvArray = behaviors.ToArray()}
								  End Function).ToArray()
								  Return New CatCfg With {.Cat = category.Cat, .BhvCfgArray = configurations}
							  End Function)
		End Function

	End Class

End Namespace
