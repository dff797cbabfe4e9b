' Stand-in for the PDM system's server/web services: the custom entity service (custom objects and their definitions).
Imports System.IO
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	Public Class CustomEntityService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		''' <summary>Raised by UpdateCustomEntityLifeCycleStates for every change of custom object states.</summary>
		Public Shared ReadOnly Property UpdateCustomEntityLifecycleStateEvents As New WebServiceCommandEvents(Of UpdateCustomEntityLifeCycleStateCommandEventArgs)

		''' <summary>A new kind of custom object; without icon bytes it gets a plain 16x16 icon.</summary>
		Public Function AddCustomEntityDefinition(name As String, displayName As String, Optional iconBytes As Byte() = Nothing) As CustEntDef
			Return Store.Write(Function(d)
								   If d.CustomEntityDefinitions.Any(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)) Then Throw New WebServiceException($"A custom object definition '{name}' exists")
								   Dim definition = New CustEntDef With {.Id = d.NewId(), .Name = name, .DispName = displayName, .IconBytes = If(iconBytes, PlainIcon())}
								   d.CustomEntityDefinitions.Add(definition)
								   Return definition
							   End Function)
		End Function

		''' <summary>A 16x16 icon file (32-bit, one colour) built byte by byte.</summary>
		Private Shared Function PlainIcon() As Byte()
			Using stream As New MemoryStream, writer As New BinaryWriter(stream)
				Dim pixels = 16 * 16 * 4, mask = 16 * 4
				writer.Write(New Short() {0, 1, 1}.SelectMany(Function(s) BitConverter.GetBytes(s)).ToArray())
				writer.Write(New Byte() {16, 16, 0, 0})
				writer.Write(CShort(1)) : writer.Write(CShort(32)) : writer.Write(40 + pixels + mask) : writer.Write(22)
				writer.Write(40) : writer.Write(16) : writer.Write(32) : writer.Write(CShort(1)) : writer.Write(CShort(32))
				writer.Write(0) : writer.Write(pixels + mask) : writer.Write(0) : writer.Write(0) : writer.Write(0) : writer.Write(0)
				For i = 1 To 16 * 16
					writer.Write(New Byte() {&H80, &H80, &H80, &HFF})
				Next
				writer.Write(New Byte(mask - 1) {})
				Return stream.ToArray()
			End Using
		End Function

		''' <summary>A new custom object of a definition, in the default category and the start state of its lifecycle.</summary>
		Public Function AddCustomEntity(customEntityDefinitionId As Long, name As String) As CustEnt
			Return Store.Write(Function(d)
								   If Not d.CustomEntityDefinitions.Any(Function(c) c.Id = customEntityDefinitionId) Then Throw New WebServiceException($"No custom object definition with id {customEntityDefinitionId}")
								   Dim category = d.DefaultCategory("CUSTENT")
								   Dim entity = New CustEnt With {.Id = d.NewId(), .Name = name, .Num = name, .CustEntDefId = customEntityDefinitionId, .Cat = d.CatInfoOf(category),
									   .CreateUserId = UserId}
								   SetLfCyc(d, entity, category.LfCycDefId, 0)
								   d.CustomEntities.Add(entity)
								   Return entity
							   End Function)
		End Function

		Private Shared Sub SetLfCyc(d As StoreData, entity As CustEnt, definitionId As Long, stateId As Long)
			entity.LfCyc = d.LfCycOf(definitionId, stateId)
			entity.LfCycDefId = entity.LfCyc.LfCycDefId
			entity.LfCycStateId = entity.LfCyc.LfCycStateId
			entity.Locked = entity.LfCyc.Released
		End Sub

		Private Shared Function Entity(d As StoreData, id As Long) As CustEnt
			Dim found = d.CustomEntities.FirstOrDefault(Function(c) c.Id = id)
			If found Is Nothing Then Throw New WebServiceException($"No custom object with id {id}")
			Return found
		End Function

		Public Function GetAllCustomEntityDefinitions() As CustEntDef()
			Return Store.Read(Function(d) d.CustomEntityDefinitions.ToArray())
		End Function

		Public Function GetCustomEntityDefinitionIcons(customEntityDefinitionIds As Long()) As ByteArray()
			Return Store.Read(Function(d) customEntityDefinitionIds.Select(Function(id) New ByteArray With {.Bytes = d.CustomEntityDefinitions.First(Function(c) c.Id = id).IconBytes}).ToArray())
		End Function

		Public Function GetCustomEntitiesByIds(customEntityIds As Long()) As CustEnt()
			Return Store.Read(Function(d) customEntityIds.Select(Function(id) Entity(d, id)).ToArray())
		End Function

		Public Function FindCustomEntitiesBySearchConditions(conditions As SrchCond(), sortConditions As Object(), ByRef bookmark As String, ByRef searchStatus As SrchStatus) As CustEnt()
			' sortConditions is ignored and hits are always ordered by name, unlike the real
			' service, which orders them by the sort conditions passed.
			Dim hits = Store.Read(Function(d) d.CustomEntities.Where(Function(c) d.Meets("CUSTENT", c.Id, conditions)).OrderBy(Function(c) c.Name).ToList())
			Return StoreData.Page(hits, bookmark, searchStatus)
		End Function

		Public Function UpdateCustomEntityCategories(customEntityIds As Long(), categoryIds As Long()) As CustEnt()
			Return Store.Write(Function(d) customEntityIds.Select(Function(id, i)
																		  Dim found = Entity(d, id)
																		  found.Cat = d.CatInfoOf(d.CategoryById(categoryIds(i)))
																		  Return found
																	  End Function).ToArray())
		End Function

		''' <summary>
		''' Moves custom objects to other states of their lifecycles. Raises UpdateCustomEntityLifecycleStateEvents
		''' (GetRestrictions, Pre, Post); a restriction stops the whole change with a WebServiceException.
		''' </summary>
		Public Function UpdateCustomEntityLifeCycleStates(customEntityIds As Long(), toStateIds As Long(), comment As String) As CustEnt()
			Dim args = New UpdateCustomEntityLifeCycleStateCommandEventArgs With {.CustomEntityIds = customEntityIds, .ToStateIds = toStateIds, .Comment = comment}
			Return UpdateCustomEntityLifecycleStateEvents.Run(Me, args, Function() Store.Write(Function(d) customEntityIds.Select(Function(id, i)
																																		  Dim found = Entity(d, id)
																																		  Dim state = d.TargetState(found.LfCyc, toStateIds(i))
																																		  SetLfCyc(d, found, state.LfCycDefId, state.Id)
																																		  Return found
																																	  End Function).ToArray()))
		End Function

		Public Function UpdateCustomEntityLifeCycleDefinitions(customEntityIds As Long(), lifeCycleDefinitionIds As Long(), lifeCycleStateIds As Long(), comment As String) As CustEnt()
			Return Store.Write(Function(d) customEntityIds.Select(Function(id, i)
																		  Dim found = Entity(d, id)
																		  SetLfCyc(d, found, lifeCycleDefinitionIds(i), lifeCycleStateIds(i))
																		  Return found
																	  End Function).ToArray())
		End Function

		Public Sub UpdateCustomEntityProperties(customEntityIds As Long(), properties As PropInstParamArray())
			Store.Write(Sub(d)
							For i = 0 To customEntityIds.Length - 1
								Entity(d, customEntityIds(i))
								d.WriteProperties("CUSTENT", customEntityIds(i), properties(i).Items)
							Next
						End Sub)
		End Sub

		Public Function UpdateCustomEntityPropertyDefinitions(customEntityIds As Long(), addedPropDefIds As Long(), removedPropDefIds As Long()) As CustEnt()
			Return Store.Write(Function(d) customEntityIds.Select(Function(id)
																		  Dim found = Entity(d, id)
																		  For Each propDefId In If(addedPropDefIds, {})
																			  If d.StoredValue(id, propDefId) Is Nothing Then d.SetStoredValue(id, propDefId, d.PropertyDefinition(propDefId).Def.DfltVal)
																		  Next
																		  d.PropertyValues.RemoveAll(Function(v) v.EntityId = id AndAlso If(removedPropDefIds, {}).Contains(v.PropDefId))
																		  Return found
																	  End Function).ToArray())
		End Function

	End Class

End Namespace
