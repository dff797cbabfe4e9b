' Stand-in for the CAD program's API: material and appearance assets, the asset libraries and the
' content center. The stand-in ships no libraries' contents: its libraries and content center are
' empty, and a document's assets are those copied into it and the material its "Material" names.

Namespace Inventor

	Public Class AssetLibraries
		Inherits ItemCollection(Of AssetLibrary)

		Friend Overrides Function Matches(entry As AssetLibrary, name As String) As Boolean
			Return entry.DisplayName = name
		End Function

	End Class

	Public Class AssetLibrary

		Public ReadOnly Property DisplayName As String
		Public ReadOnly Property MaterialAssets As New AssetsEnumerator()
		Public ReadOnly Property AppearanceAssets As New AssetsEnumerator()

		Friend Sub New(displayName As String)
			Me.DisplayName = displayName
		End Sub

	End Class

	Public Class AssetsEnumerator
		Inherits ItemCollection(Of Asset)

		Friend Sub New()
		End Sub

		Friend Sub New(assets As IEnumerable(Of Asset))
			List.AddRange(assets)
		End Sub

		Friend Overrides Function Matches(entry As Asset, name As String) As Boolean
			Return entry.DisplayName = name OrElse entry.Name = name
		End Function

	End Class

	Public Class Asset

		Private ReadOnly _owner As Document

		Public ReadOnly Property DisplayName As String
		Public ReadOnly Property AssetType As AssetTypeEnum

		Friend Sub New(owner As Document, displayName As String, assetType As AssetTypeEnum)
			_owner = owner
			Me.DisplayName = displayName
			Me.AssetType = assetType
		End Sub

		Public ReadOnly Property Name As String
			Get
				' Gives the display name, unlike Inventor, where Name is the asset's internal name
				' and can differ from DisplayName.
				Return DisplayName
			End Get
		End Property

		''' <summary>Whether the document uses it: its material or its appearance.</summary>
		Public ReadOnly Property IsUsed As Boolean
			Get
				If _owner Is Nothing Then Return False
				Return DisplayName = If(AssetType = AssetTypeEnum.kMaterialAssetType, DocumentAssets.MaterialName(_owner), _owner.Store.Appearance)
			End Get
		End Property

		''' <summary>Copies the asset into a document; an asset of that name there is kept unless replaced.</summary>
		Public Function CopyTo(document As Document, Optional replaceExisting As Boolean = False) As Asset
			Dim stored = document.Store.Assets
			Dim existing = stored.FirstOrDefault(Function(x) x.Name = DisplayName AndAlso x.Type = AssetType)
			If existing Is Nothing Then
				stored.Add(New StoredAsset With {.Name = DisplayName, .Type = AssetType})
			ElseIf Not replaceExisting Then
				Throw New InvalidOperationException($"'{DisplayName}' exists already in '{document.DisplayName}'.")
			End If
			document.MarkDirty()
			Return New Asset(document, DisplayName, AssetType)
		End Function

		Public Sub Delete()
			If _owner Is Nothing Then Throw New InvalidOperationException("A library asset cannot be deleted here.")
			_owner.Store.Assets.RemoveAll(Function(x) x.Name = DisplayName AndAlso x.Type = AssetType)
			_owner.MarkDirty()
		End Sub

	End Class

	Public Class MaterialAsset
		Inherits Asset

		Friend Sub New(owner As Document, displayName As String)
			MyBase.New(owner, displayName, AssetTypeEnum.kMaterialAssetType)
		End Sub

	End Class

	''' <summary>The assets of a part or assembly, as both document kinds give them.</summary>
	Friend Module DocumentAssets

		Public Function MaterialName(document As Document) As String
			Return CStr(document.PropertySets.Item(PropertySets.DesignTrackingId).Item("Material").Value)
		End Function

		''' <summary>The copied material assets, with the material the document names.</summary>
		Public Function Materials(document As Document) As AssetsEnumerator
			Dim names = document.Store.Assets.Where(Function(x) x.Type = AssetTypeEnum.kMaterialAssetType).Select(Function(x) x.Name).ToList()
			Dim current = MaterialName(document)
			If Not String.IsNullOrEmpty(current) AndAlso Not names.Contains(current) Then names.Insert(0, current)
			Return New AssetsEnumerator(names.Select(Function(x) New MaterialAsset(document, x)))
		End Function

		Public Function Appearances(document As Document) As AssetsEnumerator
			Return New AssetsEnumerator(document.Store.Assets.Where(Function(x) x.Type = AssetTypeEnum.kAppearanceAssetType).Select(Function(x) New Asset(document, x.Name, x.Type)))
		End Function

		Public Function All(document As Document) As AssetsEnumerator
			Return New AssetsEnumerator(Materials(document).List.Concat(Appearances(document).List))
		End Function

	End Module

	Public Class ContentCenter

		Friend Sub New()
		End Sub

		Public ReadOnly Property TreeViewTopNode As New ContentTreeViewNode("Content Center")

	End Class

	Public Class ContentTreeViewNode

		Public ReadOnly Property DisplayName As String
		Public ReadOnly Property ChildNodes As New ContentTreeViewNodes()
		Public ReadOnly Property Families As New ContentFamilies()

		Friend Sub New(displayName As String)
			Me.DisplayName = displayName
		End Sub

	End Class

	Public Class ContentTreeViewNodes
		Inherits ItemCollection(Of ContentTreeViewNode)

		Friend Overrides Function Matches(entry As ContentTreeViewNode, name As String) As Boolean
			Return entry.DisplayName = name
		End Function

	End Class

	Public Class ContentFamilies
		Inherits ItemCollection(Of ContentFamily)

		Friend Overrides Function Matches(entry As ContentFamily, name As String) As Boolean
			Return entry.DisplayName = name
		End Function

	End Class

	Public Class ContentFamily

		Public ReadOnly Property DisplayName As String
		Public ReadOnly Property TableRows As New ContentTableRows()

		Friend Sub New(displayName As String)
			Me.DisplayName = displayName
		End Sub

		''' <summary>The stand-in's content center has no family files to make members from.</summary>
		Public Function CreateMember(row As ContentTableRow, ByRef failureReason As MemberManagerErrorsEnum, ByRef failureMessage As String) As String
			Throw New NotSupportedException($"The family '{DisplayName}' has no member files here.")
		End Function

	End Class

	Public Class ContentTableRows
		Inherits ItemCollection(Of ContentTableRow)

		Friend Overrides Function Matches(entry As ContentTableRow, name As String) As Boolean
			Return entry.ContentIdentifier = name
		End Function

	End Class

	Public Class ContentTableRow

		Public ReadOnly Property IsSuppressed As Boolean
		Public ReadOnly Property ContentIdentifier As String

	End Class

	Public Class UnitsOfMeasure

		Friend Sub New()
		End Sub

		''' <summary>A length in the internal unit (cm) as millimetres.</summary>
		Public Function GetStringFromValue(value As Double, unitsSpecifier As Object) As String
			' unitsSpecifier is ignored and the result is always in millimetres, unlike Inventor,
			' which formats the value in the units that argument names.
			Return $"{(value * 10).ToString(Globalization.CultureInfo.CurrentCulture)} mm"
		End Function

	End Class

End Namespace
