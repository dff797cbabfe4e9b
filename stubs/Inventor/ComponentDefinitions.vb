' Stand-in for the CAD program's API: the component definitions of parts and assemblies, with the
' model states, design views, sheet-metal flat pattern, occurrences and bill of materials the project
' asks for. There is no geometry: what exists is what the document's stored state or file says.

Imports System.IO

Namespace Inventor

	Public Class ComponentDefinition

		Friend ReadOnly Owner As Document

		Friend Sub New(owner As Document)
			Me.Owner = owner
		End Sub

		Public ReadOnly Property Document As Document
			Get
				Return Owner
			End Get
		End Property

		Public Overridable ReadOnly Property PropertySets As PropertySets
			Get
				Return Owner.PropertySets
			End Get
		End Property

		Public ReadOnly Property ModelStates As ModelStates
			Get
				Return New ModelStates(Owner)
			End Get
		End Property

		Public ReadOnly Property RepresentationsManager As RepresentationsManager
			Get
				Return New RepresentationsManager(Owner)
			End Get
		End Property

		Public ReadOnly Property DataIO As DataIO
			Get
				Return New DataIO(Me)
			End Get
		End Property

		Public ReadOnly Property BIMComponent As BIMComponent
			Get
				Return New BIMComponent(Owner)
			End Get
		End Property

		Public Overridable Property BOMStructure As BOMStructureEnum
			Get
				Return Owner.Store.BomStructure
			End Get
			Set(value As BOMStructureEnum)
				Owner.Store.BomStructure = value
				Owner.MarkDirty()
			End Set
		End Property

		Public ReadOnly Property BOMQuantity As BOMQuantity
			Get
				Return New BOMQuantity()
			End Get
		End Property

		Public ReadOnly Property MassProperties As MassProperties
			Get
				Return New MassProperties(Owner)
			End Get
		End Property

	End Class

	Public Class PartComponentDefinition
		Inherits ComponentDefinition

		Friend Sub New(owner As Document)
			MyBase.New(owner)
		End Sub

		''' <summary>The part's material, named by its "Material" property; Nothing when it names none.</summary>
		Public Property Material As Material
			Get
				Dim name = CStr(Owner.PropertySets.Item(Global.Inventor.PropertySets.DesignTrackingId).Item("Material").Value)
				Return If(String.IsNullOrEmpty(name), Nothing, New Material(name))
			End Get
			Set(value As Material)
				Owner.PropertySets.Item(Global.Inventor.PropertySets.DesignTrackingId).Item("Material").Value = If(value Is Nothing, "", value.Name)
			End Set
		End Property

		''' <summary>A content center member carries the content library property set.</summary>
		Public ReadOnly Property IsContentMember As Boolean
			Get
				Return Owner.PropertySets.Find("{B9600981-DEE8-4547-8D7C-E525B3A1727A}") IsNot Nothing
			End Get
		End Property

		Public ReadOnly Property IsiPartFactory As Boolean
			Get
				' Always False in this stub, unlike Inventor, which reports whether the part is an
				' iPart factory. IsiPartMember below is likewise fixed at False.
				Return False
			End Get
		End Property

		Public ReadOnly Property IsiPartMember As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>A part that refers to other files is derived from them.</summary>
		Public ReadOnly Property ReferenceComponents As ReferenceComponents
			Get
				Return New ReferenceComponents(Owner)
			End Get
		End Property

	End Class

	Public Class ReferenceComponents

		Private ReadOnly _owner As Document

		Friend Sub New(owner As Document)
			_owner = owner
		End Sub

		Public ReadOnly Property DerivedPartComponents As ObjectCollection
			Get
				Dim components As New ObjectCollection()
				' Adds the referenced file names as plain strings. Inventor's
				' DerivedPartComponents holds DerivedPartComponent objects instead.
				For Each name In _owner.ReferencedFileNames()
					components.Add(name)
				Next
				Return components
			End Get
		End Property

	End Class

	''' <summary>A sheet-metal part: its thickness and, once unfolded, its flat pattern.</summary>
	Public Class SheetMetalComponentDefinition
		Inherits PartComponentDefinition

		Friend Sub New(owner As Document)
			MyBase.New(owner)
		End Sub

		Public ReadOnly Property HasFlatPattern As Boolean
			Get
				Return Owner.Store.HasFlatPattern
			End Get
		End Property

		Public Sub Unfold()
			Owner.Store.HasFlatPattern = True
			Owner.MarkDirty()
		End Sub

		Public ReadOnly Property FlatPattern As FlatPattern
			Get
				Return If(HasFlatPattern, New FlatPattern(), Nothing)
			End Get
		End Property

		''' <summary>The thickness in centimetres, shown in millimetres.</summary>
		Public ReadOnly Property Thickness As Parameter
			Get
				Dim value = Owner.Store.Thickness
				Return New Parameter(value, $"{(value * 10).ToString(Globalization.CultureInfo.CurrentCulture)} mm")
			End Get
		End Property

	End Class

	Public Class Parameter

		Public ReadOnly Property Value As Object
		Public ReadOnly Property Expression As String

		Friend Sub New(value As Object, expression As String)
			Me.Value = value
			Me.Expression = expression
		End Sub

	End Class

	''' <summary>The flat pattern; without geometry its face has no edge loops and it has no bends.</summary>
	Public Class FlatPattern

		Friend Sub New()
		End Sub

		Public ReadOnly Property TopFace As Face
			Get
				Return New Face()
			End Get
		End Property

		Public ReadOnly Property FlatBendResults As ObjectCollection
			Get
				Return New ObjectCollection()
			End Get
		End Property

	End Class

	Public Class Face

		Friend Sub New()
		End Sub

		Public ReadOnly Property EdgeLoops As EdgeLoops
			Get
				Return New EdgeLoops()
			End Get
		End Property

	End Class

	Public Class EdgeLoops
		Inherits ItemCollection(Of EdgeLoop)

		Friend Sub New()
		End Sub

		Friend Overrides Function Matches(entry As EdgeLoop, name As String) As Boolean
			Return False
		End Function

	End Class

	Public Class EdgeLoop

		Friend Sub New()
		End Sub

		Public ReadOnly Property IsOuterEdgeLoop As Boolean

		Public ReadOnly Property Edges As Edges
			Get
				Return New Edges()
			End Get
		End Property

	End Class

	Public Class Edges
		Inherits ItemCollection(Of Edge)

		Friend Sub New()
		End Sub

		Friend Overrides Function Matches(entry As Edge, name As String) As Boolean
			Return False
		End Function

	End Class

	Public Class Edge

		Friend ReadOnly Length As Double

		Friend Sub New(length As Double)
			Me.Length = length
		End Sub

		Public ReadOnly Property Evaluator As CurveEvaluator
			Get
				Return New CurveEvaluator(Length)
			End Get
		End Property

	End Class

	''' <summary>A straight edge: parameters run from 0 to its length.</summary>
	Public Class CurveEvaluator

		Private ReadOnly _length As Double

		Friend Sub New(length As Double)
			_length = length
		End Sub

		Public Sub GetParamExtents(ByRef minParam As Double, ByRef maxParam As Double)
			minParam = 0
			maxParam = _length
		End Sub

		Public Sub GetLengthAtParam(fromParam As Double, toParam As Double, ByRef length As Double)
			length = Math.Abs(toParam - fromParam)
		End Sub

	End Class

	Public Class AssemblyComponentDefinition
		Inherits ComponentDefinition

		Friend Sub New(owner As Document)
			MyBase.New(owner)
		End Sub

		Private _occurrences As ComponentOccurrences

		Public ReadOnly Property Occurrences As ComponentOccurrences
			Get
				If _occurrences Is Nothing Then _occurrences = New ComponentOccurrences(Owner)
				Return _occurrences
			End Get
		End Property

		Private _bom As BOM

		Public ReadOnly Property BOM As BOM
			Get
				If _bom Is Nothing Then _bom = New BOM(Me)
				Return _bom
			End Get
		End Property

		''' <summary>
		''' Always False in this stub, as is IsiAssemblyMember below. Inventor reports whether the
		''' assembly is an iAssembly factory or member.
		''' </summary>
		Public ReadOnly Property IsiAssemblyFactory As Boolean
			Get
				Return False
			End Get
		End Property

		Public ReadOnly Property IsiAssemblyMember As Boolean
			Get
				Return False
			End Get
		End Property

	End Class

	''' <summary>A component with no file: its own properties, material and BOM structure.</summary>
	Public Class VirtualComponentDefinition
		Inherits ComponentDefinition

		Private ReadOnly _propertySets As PropertySets
		Private _bomStructure As BOMStructureEnum = BOMStructureEnum.kNormalBOMStructure

		Public ReadOnly Property DisplayName As String
		Public Property Material As Material

		Friend Sub New(owner As Document, displayName As String)
			MyBase.New(owner)
			Me.DisplayName = displayName
			_propertySets = New PropertySets(Nothing)
			_propertySets.AddStandardSets(displayName, "", "Virtual")
		End Sub

		Public Overrides ReadOnly Property PropertySets As PropertySets
			Get
				Return _propertySets
			End Get
		End Property

		Public Overrides Property BOMStructure As BOMStructureEnum
			Get
				Return _bomStructure
			End Get
			Set(value As BOMStructureEnum)
				_bomStructure = value
			End Set
		End Property

	End Class

	Public Class BOMQuantity

		Friend Sub New()
		End Sub

		''' <summary>
		''' Fixed values in this stub, unlike Inventor, which reads the base unit and unit quantity
		''' set on the component.
		''' </summary>
		Public ReadOnly Property BaseUnits As String = "Each"
		Public ReadOnly Property UnitQuantity As String = "1"

	End Class

	''' <summary>Mass properties as the document's "Volume" property gives them; 0 when it is empty.</summary>
	Public Class MassProperties

		Private ReadOnly _owner As Document

		Friend Sub New(owner As Document)
			_owner = owner
		End Sub

		Public ReadOnly Property Volume As Double
			Get
				Return NumberOf("Volume")
			End Get
		End Property

		Private Function NumberOf(name As String) As Double
			Dim text = Convert.ToString(_owner.PropertySets.Item(Global.Inventor.PropertySets.DesignTrackingId).Item(name).Value)
			Dim number As Double
			Return If(Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number), number, 0)
		End Function

	End Class

	Public Class Material

		Public ReadOnly Property Name As String

		Friend Sub New(name As String)
			Me.Name = name
		End Sub

		Public ReadOnly Property RenderStyle As RenderStyle
			Get
				Return New RenderStyle(Name)
			End Get
		End Property

	End Class

	Public Class RenderStyle

		Public ReadOnly Property Name As String

		Friend Sub New(name As String)
			Me.Name = name
		End Sub

	End Class

#Region "Model states and representations"

	Public Class ModelStates
		Inherits ItemCollection(Of ModelState)

		Friend Sub New(owner As Document)
			List.AddRange(owner.ModelStateList)
		End Sub

		Friend Overrides Function Matches(entry As ModelState, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

	''' <summary>A model state; a state other than the primary one keeps the property values that differ.</summary>
	Public Class ModelState

		Private ReadOnly _owner As Document
		Friend ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

		Public ReadOnly Property Name As String

		Friend Sub New(owner As Document, name As String, stored As IEnumerable(Of StoredProperty))
			_owner = owner
			Me.Name = name
			If stored IsNot Nothing Then
				For Each entry In stored
					Values(entry.Name) = entry.ToValue()
				Next
			End If
		End Sub

		Public Sub Activate()
			_owner.ActiveModelState = Me
		End Sub

		Friend Function ToStore() As StoredModelState
			Return New StoredModelState With {.Name = Name, .Properties = Values.Select(Function(x) StoredProperty.FromValue(x.Key, 0, x.Value)).ToList()}
		End Function

	End Class

	Public Class RepresentationsManager

		Private ReadOnly _owner As Document

		Friend Sub New(owner As Document)
			_owner = owner
		End Sub

		''' <summary>The stored design views, or "Master" alone.</summary>
		Public ReadOnly Property DesignViewRepresentations As DesignViewRepresentations
			Get
				Dim names = If(_owner.Store.DesignViews.Any, _owner.Store.DesignViews, New List(Of String) From {"Master"})
				Return New DesignViewRepresentations(names.Select(Function(x) New DesignViewRepresentation(_owner, x)))
			End Get
		End Property

		Public ReadOnly Property ActiveDesignViewRepresentation As DesignViewRepresentation
			Get
				Dim views = DesignViewRepresentations
				Return If(views.List.FirstOrDefault(Function(x) x.Name = _owner.Store.ActiveDesignView), views.List.First())
			End Get
		End Property

		''' <summary>Levels of detail answer to the model states' names.</summary>
		Public ReadOnly Property LevelOfDetailRepresentations As LevelOfDetailRepresentations
			Get
				Return New LevelOfDetailRepresentations(_owner)
			End Get
		End Property

	End Class

	Public Class DesignViewRepresentations
		Inherits ItemCollection(Of DesignViewRepresentation)

		Friend Sub New(views As IEnumerable(Of DesignViewRepresentation))
			List.AddRange(views)
		End Sub

		Friend Overrides Function Matches(entry As DesignViewRepresentation, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

	Public Class DesignViewRepresentation

		Private ReadOnly _owner As Document

		Public ReadOnly Property Name As String

		Friend Sub New(owner As Document, name As String)
			_owner = owner
			Me.Name = name
		End Sub

		Public Sub Activate()
			_owner.Store.ActiveDesignView = Name
		End Sub

	End Class

	Public Class LevelOfDetailRepresentations
		Inherits ItemCollection(Of LevelOfDetailRepresentation)

		Friend Sub New(owner As Document)
			List.AddRange(owner.ModelStateList.Select(Function(x) New LevelOfDetailRepresentation(x)))
		End Sub

		Friend Overrides Function Matches(entry As LevelOfDetailRepresentation, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

	Public Class LevelOfDetailRepresentation

		Private ReadOnly _state As ModelState

		Friend Sub New(state As ModelState)
			_state = state
		End Sub

		Public ReadOnly Property Name As String
			Get
				Return _state.Name
			End Get
		End Property

		''' <summary>
		''' skipUpdate is ignored here. Activating a level of detail only activates the model state
		''' it wraps.
		''' </summary>
		Public Sub Activate(Optional skipUpdate As Boolean = False)
			_state.Activate()
		End Sub

	End Class

#End Region

End Namespace
