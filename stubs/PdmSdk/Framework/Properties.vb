' Stand-in for the PDM system's client SDK: property definitions and values of the currency entities.
Imports System.Drawing
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports ACW = Autodesk.Connectivity.WebServices

Namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties

	''' <summary>Which definitions GetPropertyDefinitions returns; the callers ask for all.</summary>
	<Flags>
	Public Enum PropertyDefinitionFilter
		IncludeAll = &HFFFF
	End Enum

	''' <summary>
	''' A property definition: a server definition (Id &gt; 0, wrapping a PropDef) or one the client computes
	''' (EntityIcon, File!VaultStatus) or an extension adds, named by its system name.
	''' </summary>
	Public Class PropertyDefinition

		Public Enum PropertyDataType
			[String] = 0
			Numeric = 1
			Bool = 2
			DateTime = 3
			Image = 4
			ImageInfo = 5
		End Enum

		''' <summary>A definition computed on the client, e.g. by a property extension provider.</summary>
		Public Sub New(systemName As String)
			Me.SystemName = systemName
			DisplayName = systemName
		End Sub

		''' <summary>The client side of a server definition.</summary>
		Public Sub New(propDef As ACW.PropDef)
			Me.New(propDef.SysName)
			Id = propDef.Id
			DisplayName = propDef.DispName
			DataType = CType(CInt(propDef.Typ), PropertyDataType)
			DefaultValue = propDef.DfltVal
			EntityClassIds = If(propDef.EntClassAssocArray, {}).Select(Function(a) a.EntClassId).ToArray()
		End Sub

		''' <summary>The server's id; 0 for definitions the client computes.</summary>
		Friend ReadOnly Property Id As Long
		Public ReadOnly Property SystemName As String
		Public Property DisplayName As String
		Public Property DataType As PropertyDataType
		Public Property DefaultValue As Object
		Friend Property EntityClassIds As String() = {}

		Public Overrides Function ToString() As String
			Return DisplayName
		End Function

	End Class

	''' <summary>Property definitions by system name.</summary>
	Public Class PropertyDefinitionDictionary
		Inherits Dictionary(Of String, PropertyDefinition)

		Public Sub New()
			MyBase.New(StringComparer.OrdinalIgnoreCase)
		End Sub

	End Class

	''' <summary>The value of one property of one entity.</summary>
	Public Class PropertyValue

		Public Sub New(entity As IEntity, propertyDefinition As PropertyDefinition, value As Object)
			Me.Entity = entity
			Me.PropertyDefinition = propertyDefinition
			Me.Value = value
		End Sub

		Public ReadOnly Property Entity As IEntity
		Public ReadOnly Property PropertyDefinition As PropertyDefinition
		Public ReadOnly Property Value As Object
	End Class

	''' <summary>The values read for some entities and definitions.</summary>
	Public Class PropertyValues

		Private ReadOnly _values As New List(Of PropertyValue)

		''' <summary>Sets (or replaces) the value of an entity's property.</summary>
		Public Sub SetValue(value As PropertyValue)
			_values.RemoveAll(Function(v) Same(v, value.Entity, value.PropertyDefinition))
			_values.Add(value)
		End Sub

		''' <summary>The value of a property of an entity; Nothing when it has none.</summary>
		Public Function GetValue(entity As IEntity, propertyDefinition As PropertyDefinition) As Object
			Return _values.FirstOrDefault(Function(v) Same(v, entity, propertyDefinition))?.Value
		End Function

		''' <summary>The values of one property, by entity.</summary>
		Public Function GetValues(propertyDefinition As PropertyDefinition) As Dictionary(Of IEntity, PropertyValue)
			Dim result As New Dictionary(Of IEntity, PropertyValue)
			For Each value In _values.Where(Function(v) SameDefinition(v.PropertyDefinition, propertyDefinition))
				result(value.Entity) = value
			Next
			Return result
		End Function

		Public Function GetValues() As IEnumerable(Of PropertyValue)
			Return _values.ToArray()
		End Function

		Private Shared Function Same(value As PropertyValue, entity As IEntity, propertyDefinition As PropertyDefinition) As Boolean
			Return value.Entity.EntityClass.ServerId = entity.EntityClass.ServerId AndAlso value.Entity.EntityIterationId = entity.EntityIterationId AndAlso
				SameDefinition(value.PropertyDefinition, propertyDefinition)
		End Function

		Private Shared Function SameDefinition(a As PropertyDefinition, b As PropertyDefinition) As Boolean
			Return String.Equals(a.SystemName, b.SystemName, StringComparison.OrdinalIgnoreCase)
		End Function

	End Class

	''' <summary>How values are read; icon values are drawn at the size set per definition.</summary>
	Public Class PropertyValueSettings

		Private ReadOnly _iconSizes As New Dictionary(Of String, ShellIconSize)(StringComparer.OrdinalIgnoreCase)

		Public Sub SetPropertyIconSize(systemName As String, size As ShellIconSize)
			_iconSizes(systemName) = size
		End Sub

		Friend Function IconSize(systemName As String) As ShellIconSize
			Dim size As ShellIconSize
			Return If(_iconSizes.TryGetValue(systemName, size), size, ShellIconSize.Small)
		End Function

	End Class

	''' <summary>The state of an entity as seen from the client: its local copy compared with the vault.</summary>
	Public Class EntityStatus

		Public Enum LocalEditsStateEnum
			DoesNotHaveLocalEdits = 0
			HasLocalEdits = 1
		End Enum

		Friend Sub New(localEditsState As LocalEditsStateEnum)
			Me.LocalEditsState = localEditsState
		End Sub

		Public ReadOnly Property LocalEditsState As LocalEditsStateEnum
	End Class

	''' <summary>The value of File!VaultStatus: the status and its icon.</summary>
	Public Class EntityStatusImageInfo
		Inherits ImageInfo

		Friend Sub New(status As EntityStatus, size As Integer)
			MyBase.New(Function() Swatch(size, If(status.LocalEditsState = EntityStatus.LocalEditsStateEnum.HasLocalEdits, Color.Orange, Color.LightGreen)))
			Me.Status = status
		End Sub

		Public ReadOnly Property Status As EntityStatus
	End Class

End Namespace
