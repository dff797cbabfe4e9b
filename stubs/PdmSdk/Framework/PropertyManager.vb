' Stand-in for the PDM system's client SDK: the property manager (definitions and values of entities).
Imports System.IO
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports ACW = Autodesk.Connectivity.WebServices

Namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

	''' <summary>
	''' Property definitions and values: those of the server through the property service, and two the client
	''' computes, EntityIcon (an icon per entity class or file extension) and File!VaultStatus (the local copy
	''' in the working folder compared with the vault version).
	''' </summary>
	Public Class PropertyManager

		Private Const EntityIcon As String = "EntityIcon"
		Private Const VaultStatus As String = "File!VaultStatus"

		Private ReadOnly _connection As Connection

		Friend Sub New(connection As Connection)
			_connection = connection
		End Sub

		''' <summary>The definitions of an entity class (all classes when Nothing), by system name.</summary>
		Public Function GetPropertyDefinitions(entityClassId As String, entity As IEntity, filter As PropertyDefinitionFilter) As PropertyDefinitionDictionary
			Dim service = _connection.WebServiceManager.PropertyService
			Dim serverDefinitions = If(entityClassId Is Nothing,
				service.GetPropertyDefinitionInfosByEntityClassId(Nothing, Nothing).Select(Function(i) i.PropDef).ToArray(),
				service.GetPropertyDefinitionsByEntityClassId(entityClassId))
			Dim result As New PropertyDefinitionDictionary
			For Each definition In serverDefinitions
				result(definition.SysName) = New PropertyDefinition(definition)
			Next
			result(EntityIcon) = New PropertyDefinition(EntityIcon) With {.DisplayName = "Entity Icon", .DataType = PropertyDefinition.PropertyDataType.ImageInfo, .EntityClassIds = {"FILE", "FLDR", "ITEM", "CO", "CUSTENT"}}
			If entityClassId Is Nothing OrElse entityClassId = "FILE" Then
				result(VaultStatus) = New PropertyDefinition(VaultStatus) With {.DisplayName = "Vault Status", .DataType = PropertyDefinition.PropertyDataType.ImageInfo, .EntityClassIds = {"FILE"}}
			End If
			Return result
		End Function

		Public Function GetPropertyDefinitionBySystemName(systemName As String) As PropertyDefinition
			Dim definition As PropertyDefinition = Nothing
			If Not GetPropertyDefinitions(Nothing, Nothing, PropertyDefinitionFilter.IncludeAll).TryGetValue(systemName, definition) Then
				Throw New KeyNotFoundException($"No property definition with the system name {systemName}")
			End If
			Return definition
		End Function

		''' <summary>The value of a property of an entity; Nothing when it has none.</summary>
		Public Function GetPropertyValue(entity As IEntity, propertyDefinition As PropertyDefinition, settings As PropertyValueSettings) As Object
			Return GetPropertyValues({entity}, {propertyDefinition}, settings).GetValue(entity, propertyDefinition)
		End Function

		''' <summary>The values of the properties of the entities; a property an entity has no value for is left out.</summary>
		Public Function GetPropertyValues(entities As IEnumerable(Of IEntity), propertyDefinitions As IEnumerable(Of PropertyDefinition), settings As PropertyValueSettings) As PropertyValues
			Dim result As New PropertyValues
			settings = If(settings, New PropertyValueSettings)
			Dim definitions = propertyDefinitions.ToArray()
			For Each group In entities.GroupBy(Function(e) e.EntityClass.ServerId)
				Dim members = group.ToArray()
				Dim serverDefinitions = definitions.Where(Function(d) d.Id > 0 AndAlso d.EntityClassIds.Contains(group.Key)).ToArray()
				If serverDefinitions.Any() Then
					Dim instances = _connection.WebServiceManager.PropertyService.GetProperties(group.Key, members.Select(Function(e) e.EntityIterationId).ToArray(), serverDefinitions.Select(Function(d) d.Id).ToArray())
					For Each instance In instances
						Dim entity = members.First(Function(e) e.EntityIterationId = instance.EntityId)
						result.SetValue(New PropertyValue(entity, serverDefinitions.First(Function(d) d.Id = instance.PropDefId), instance.Val))
					Next
				End If
				For Each definition In definitions.Where(Function(d) d.Id <= 0)
					Dim size = CInt(settings.IconSize(definition.SystemName))
					For Each entity In members
						If definition.SystemName = EntityIcon Then
							Dim color = ImageInfo.ColorOf(If(TypeOf entity Is FileIteration, Path.GetExtension(entity.EntityName), group.Key))
							result.SetValue(New PropertyValue(entity, definition, New ImageInfo(Function() ImageInfo.Swatch(size, color))))
						ElseIf definition.SystemName = VaultStatus AndAlso TypeOf entity Is FileIteration Then
							result.SetValue(New PropertyValue(entity, definition, New EntityStatusImageInfo(New EntityStatus(LocalEditsOf(DirectCast(entity, FileIteration))), size)))
						End If
					Next
				Next
			Next
			Return result
		End Function

		''' <summary>Whether the copy in the working folder differs from the vault version (none: no local edits).</summary>
		Private Function LocalEditsOf(file As FileIteration) As EntityStatus.LocalEditsStateEnum
			Dim localPath = _connection.WorkingFoldersManager.GetPathOfFileInWorkingFolder(file).FullPath
			If Not IO.File.Exists(localPath) Then Return EntityStatus.LocalEditsStateEnum.DoesNotHaveLocalEdits
			Dim version As ACW.File = file
			Dim bytes = IO.File.ReadAllBytes(localPath)
			If bytes.LongLength = version.FileSize AndAlso ACW.VaultStore.Checksum(bytes) = version.Cksum Then Return EntityStatus.LocalEditsStateEnum.DoesNotHaveLocalEdits
			Return EntityStatus.LocalEditsStateEnum.HasLocalEdits
		End Function

	End Class

End Namespace
