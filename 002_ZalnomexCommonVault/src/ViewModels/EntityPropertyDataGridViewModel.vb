' Loads the property values of a Vault entity, splits them into system and user-defined lists
' sorted by display name, caches one thumbnail per entity iteration, and keeps the expanded state
' of the three panel sections in per-user settings. LoadProperties sets Entity, clears both lists
' and fetches the values of active property definitions. It passes them to AddProperties, which
' filters and sorts them and then hands each group to its Add method. ShowOnlyPropertiesWithValue
' must be set before loading to take effect. Thumbnail follows whatever Entity the last load set.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Media.Imaging
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils

Namespace ViewModels
	Public Class EntityPropertyDataGridViewModel
		Implements INotifyPropertyChanged

		'*************************************************************************************
		'**** default
		'*************************************************************************************

#Region "-- default --"
		Public Sub New()
		End Sub
#End Region

		'*************************************************************************************
		'**** PropertyChanged
		'*************************************************************************************

#Region "-- PropertyChanged --"

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

		'*************************************************************************************
		'**** Properties
		'*************************************************************************************

#Region "-- Properties --"
		Public Property UserDefinedProperties As ObservableCollection(Of KeyValuePair) = New ObservableCollection(Of KeyValuePair)
		Public Property SystemProperties As ObservableCollection(Of KeyValuePair) = New ObservableCollection(Of KeyValuePair)

		Public Property ThumbnailVisible As Boolean = True
		Public Property ShowOnlyPropertiesWithValue As Boolean = False

		Public Property Entity As IEntity
#End Region

		'*************************************************************************************
		'**** Methods
		'*************************************************************************************

#Region "-- Methods --"
		''' <summary>
		''' Keeps only active definitions whose DispName appears in propertyNames, so names that
		''' match no definition are ignored. Entity is assigned before anything else so Thumbnail
		''' resolves for the new entity. Both lists are cleared so rows from the previous entity do
		''' not mix in.
		''' </summary>
		Public Sub LoadProperties(ByVal parentEntity As IEntity, ByVal propertyNames As IEnumerable(Of String))
			Entity = parentEntity
			SystemProperties.Clear()
			UserDefinedProperties.Clear()
			Dim props = VaultService.Instance.GetPropertyValues(parentEntity, VaultService.Instance(parentEntity.EntityClass.ServerId).Where(Function(x As PropDef) x.IsAct AndAlso propertyNames.Contains(x.DispName)).ToArray())
			AddProperties(parentEntity, props)
		End Sub

		''' <summary>
		''' Same flow as the filtered overload, but every active definition returned for the entity
		''' class's ServerId is fetched.
		''' </summary>
		Public Sub LoadProperties(ByVal parentEntity As IEntity)
			Entity = parentEntity
			SystemProperties.Clear()
			UserDefinedProperties.Clear()
			Dim props = VaultService.Instance.GetPropertyValues(parentEntity, VaultService.Instance(parentEntity.EntityClass.ServerId).Where(Function(x As PropDef) x.IsAct).ToArray())
			AddProperties(parentEntity, props)
		End Sub

		''' <summary>
		''' Does not clear the lists, so calling it directly appends to existing rows.
		''' ToPropertyDefinition().IsSys sends each instance to exactly one list. propInsts is
		''' enumerated once per filter. For example, with ShowOnlyPropertiesWithValue True, a system
		''' instance whose Val is Nothing is dropped, while one holding a value is kept.
		''' </summary>
		Public Sub AddProperties(ByVal parentEntity As IEntity, ByVal propInsts As IEnumerable(Of PropInst))
			Dim sysProps = propInsts.Where(Function(x As PropInst) x.ToPropertyDefinition().IsSys AndAlso (Not ShowOnlyPropertiesWithValue OrElse x.Val IsNot Nothing))
			' Sorting by display name fixes the row order; the Add methods keep the order they are
			' given.
			AddSystemProperties(parentEntity.EntityClass.ServerId, sysProps.OrderBy(Function(x As PropInst) x.ToDisplayName()).ToArray())
			Dim userProps = propInsts.Where(Function(x As PropInst) Not x.ToPropertyDefinition().IsSys AndAlso (Not ShowOnlyPropertiesWithValue OrElse x.Val IsNot Nothing))
			AddUserDefiniedProperties(parentEntity.EntityClass.ServerId, userProps.OrderBy(Function(x As PropInst) x.ToDisplayName()).ToArray())
		End Sub

		''' <summary>
		''' Appends one KeyValuePair per instance in the order received, pairing the display name
		''' with the raw Val.
		''' </summary>
		Public Sub AddSystemProperties(ByVal entityClassid As String, ByVal propInsts As IEnumerable(Of PropInst))
			For Each prop As PropInst In propInsts
				SystemProperties.Add(New KeyValuePair() With {
				 .Name = prop.ToDisplayName(),
				 .Value = prop.Val
				})
			Next
		End Sub

		''' <summary>
		''' Mirrors AddSystemProperties but fills UserDefinedProperties.
		''' </summary>
		Public Sub AddUserDefiniedProperties(ByVal entityClassid As String, ByVal propInsts As IEnumerable(Of PropInst))
			For Each prop As PropInst In propInsts
				UserDefinedProperties.Add(New KeyValuePair() With {
				 .Name = prop.ToDisplayName(),
				 .Value = prop.Val
				})
			Next
		End Sub

#End Region

		'*************************************************************************************
		'**** Fields
		'*************************************************************************************

#Region "-- Fields --"
		''' <summary>
		''' Cache keyed by EntityIterationId. Nothing in this class removes entries, so switching
		''' back to an earlier iteration reuses its image instead of fetching it again.
		''' </summary>
		Private Property _thumbNail As New Dictionary(Of Long, BitmapImage)

		''' <summary>
		''' On the first read for an iteration, the image is fetched through
		''' ExtensionMethods.Thumbnail and stored. Later reads return the cached image. It returns
		''' Nothing while Entity is unset.
		''' </summary>
		Public Overloads Property Thumbnail As BitmapImage
			Get
				If Entity IsNot Nothing Then
					If Not _thumbNail.ContainsKey(Entity.EntityIterationId) Then
						_thumbNail.Add(Entity.EntityIterationId, Utils.ExtensionMethods.Thumbnail(Entity))
					End If
					Return _thumbNail(Entity.EntityIterationId)
				Else
					Return Nothing
				End If
			End Get
			Set
				' Comparing against the getter may fetch the thumbnail first. Assigning a
				' non-Nothing image requires Entity to be set, because the cache key comes from
				' it.
				If Not Object.Equals(Thumbnail, Value) Then
					_thumbNail(Entity.EntityIterationId) = Value
				End If
			End Set
		End Property

#Region "-- SystemPropertiesExpanded --"
		''' <summary>
		''' Stored with GetSetting and SaveSetting under app "EntityPropertyDataGridRegistryKeys"
		''' and section "Gui". The value therefore persists per user and is shared by every
		''' instance. A missing key reads as "False", which CBool turns into False. The setter
		''' writes only when the value differs.
		''' </summary>
		Public Overloads Property SystemPropertiesExpanded As Boolean
			Get
				Dim setting As Boolean = CBool(GetSetting("EntityPropertyDataGridRegistryKeys", "Gui", "SystemPropertiesExpanded", CStr(False)))
				Return setting
			End Get
			Set
				If SystemPropertiesExpanded <> Value Then
					SaveSetting("EntityPropertyDataGridRegistryKeys", "Gui", "SystemPropertiesExpanded", CStr(Value))
				End If
			End Set
		End Property
#End Region

#Region "-- UserDefinedPropertiesExpanded --"
		''' <summary>
		''' Same stored-setting pattern as SystemPropertiesExpanded, under key
		''' "UserDefinedPropertiesExpanded".
		''' </summary>
		Public Overloads Property UserDefinedPropertiesExpanded As Boolean
			Get
				Dim setting As Boolean = CBool(GetSetting("EntityPropertyDataGridRegistryKeys", "Gui", "UserDefinedPropertiesExpanded", CStr(False)))
				Return setting
			End Get
			Set
				If UserDefinedPropertiesExpanded <> Value Then
					SaveSetting("EntityPropertyDataGridRegistryKeys", "Gui", "UserDefinedPropertiesExpanded", CStr(Value))
				End If
			End Set
		End Property
#End Region

#Region "-- ThumbnailExpanded --"
		''' <summary>
		''' Same stored-setting pattern, under key "ThumbnailExpanded", and it defaults to
		''' collapsed.
		''' </summary>
		Public Overloads Property ThumbnailExpanded As Boolean
			Get
				Dim setting As Boolean = CBool(GetSetting("EntityPropertyDataGridRegistryKeys", "Gui", "ThumbnailExpanded", CStr(False)))
				Return setting
			End Get
			Set
				If ThumbnailExpanded <> Value Then
					SaveSetting("EntityPropertyDataGridRegistryKeys", "Gui", "ThumbnailExpanded", CStr(Value))
				End If
			End Set
		End Property
#End Region
#End Region
	End Class
End Namespace
