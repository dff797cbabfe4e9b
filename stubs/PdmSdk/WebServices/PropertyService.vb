' Stand-in for the PDM system's server/web services: the property service (definitions, values, mappings, compliance).
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	Public Class PropertyService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		''' <summary>The values of the properties (ids) of entities (iteration/version ids) that have one.</summary>
		Public Function GetProperties(entityClassId As String, entityIds As Long(), propertyDefinitionIds As Long()) As PropInst()
			Return Store.Read(Function(d) d.PropertyInstances(entityClassId, entityIds, If(propertyDefinitionIds, {})))
		End Function

		''' <summary>The values of all properties of the class of entities.</summary>
		Public Function GetPropertiesByEntityIds(entityClassId As String, entityIds As Long()) As PropInst()
			Return Store.Read(Function(d) d.PropertyInstances(entityClassId, entityIds, Nothing))
		End Function

		Public Function GetPropertyDefinitionsByEntityClassId(entityClassId As String) As PropDef()
			Return Store.Read(Function(d) d.DefinitionsOf(entityClassId).Select(Function(p) p.Def).ToArray())
		End Function

		''' <summary>Definitions with their mappings, constraints and list values; Nothing for a class or ids means all.</summary>
		Public Function GetPropertyDefinitionInfosByEntityClassId(entityClassId As String, propertyDefinitionIds As Long()) As PropDefInfo()
			Return Store.Read(Function(d)
								  Dim definitions = If(entityClassId Is Nothing, d.PropertyDefinitions, d.DefinitionsOf(entityClassId))
								  If propertyDefinitionIds IsNot Nothing Then definitions = definitions.Where(Function(p) propertyDefinitionIds.Contains(p.Def.Id))
								  Return definitions.Select(Function(p) New PropDefInfo With {
									  .PropDef = p.Def,
									  .EntClassCtntSrcPropCfgArray = If(p.Mappings.Any(), p.Mappings.ToArray(), Nothing),
									  .PropConstrArray = If(p.Constraints.Any(), p.Constraints.ToArray(), Nothing),
									  .ListValArray = If(p.ListValues.Any(), p.ListValues.ToArray(), Nothing)}).ToArray()
							  End Function)
		End Function

		''' <summary>Replaces the mappings, constraints and list values of a definition (and its names, default and active flag).</summary>
		Public Function UpdatePropertyDefinitionInfo(propertyDefinition As PropDef, mappings As EntClassCtntSrcPropCfg(), constraints As PropConstr(), listValues As Object()) As PropDefInfo
			Store.Write(Sub(d)
							Dim record = d.PropertyDefinition(propertyDefinition.Id)
							If Not record.Def.IsSys Then
								record.Def.DispName = propertyDefinition.DispName
								record.Def.DfltVal = propertyDefinition.DfltVal
							End If
							record.Def.IsAct = propertyDefinition.IsAct
							record.Mappings = If(mappings, {}).ToList()
							record.Constraints = If(constraints, {}).ToList()
							record.ListValues = If(listValues, {}).ToList()
						End Sub)
			Return GetPropertyDefinitionInfosByEntityClassId(Nothing, {propertyDefinition.Id}).First()
		End Function

		''' <summary>A new user property definition for the entity classes (e.g. "FILE", "ITEM"), carried by their categories.</summary>
		Public Function AddPropertyDefinition(displayName As String, dataType As DataType, entityClassIds As String()) As PropDef
			Return Store.Write(Function(d)
								   If d.PropertyDefinitions.Any(Function(p) String.Equals(p.Def.DispName, displayName, StringComparison.OrdinalIgnoreCase)) Then
									   Throw New WebServiceException($"A property '{displayName}' exists")
								   End If
								   Dim definition = New PropDef With {.Id = d.NewId(), .SysName = Guid.NewGuid().ToString(), .DispName = displayName, .Typ = dataType, .IsAct = True,
									   .EntClassAssocArray = entityClassIds.Select(Function(c) New EntClassAssoc With {.EntClassId = c}).ToArray()}
								   d.PropertyDefinitions.Add(New PropDefRecord With {.Def = definition})
								   For Each category In d.Categories.Where(Function(c) c.Cat.EntClassIdArray.Intersect(entityClassIds).Any())
									   category.PropDefIds.Add(definition.Id)
								   Next
								   Return definition
							   End Function)
		End Function

		''' <summary>
		''' For each entity: the mapped properties whose vault value differs from what its content carries (file
		''' versions only; other classes have no content).
		''' </summary>
		Public Function GetPropertyComplianceFailuresByEntityIds(entityClassId As String, entityIds As Long(), filterPending As Boolean) As PropCompFail()
			Return Store.Read(Function(d) entityIds.Select(Function(id)
																   Dim failures As New List(Of PropEquivFail)
																   If entityClassId = "FILE" Then
																	   Dim content = d.ContentById(d.FileVersion(id).ContentId)
																	   For Each definition In d.PropertyDefinitions
																		   Dim vaultValue = d.PropertyValue("FILE", id, definition.Def)
																		   For Each mapping In definition.Mappings.Where(Function(m) m.EntClassId = "FILE" AndAlso m.CtntSrcPropDefArray IsNot Nothing)
																			   For Each contentProperty In mapping.CtntSrcPropDefArray.Where(Function(c) c.MapDirection <> AllowedMappingDirection.Read)
																				   Dim contentValue As Object = Nothing
																				   content.Props.TryGetValue(contentProperty.Moniker, contentValue)
																				   If Not Object.Equals(Convert.ToString(contentValue), Convert.ToString(vaultValue)) Then
																					   failures.Add(New PropEquivFail With {.PropDefId = definition.Def.Id, .Moniker = contentProperty.Moniker})
																				   End If
																			   Next
																		   Next
																	   Next
																   End If
																   Return New PropCompFail With {.EntityId = id, .PropEquivFailArray = If(failures.Any(), failures.ToArray(), Nothing)}
															   End Function).ToArray())
		End Function

	End Class

End Namespace
