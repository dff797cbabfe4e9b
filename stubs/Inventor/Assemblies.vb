' Stand-in for the CAD program's API: an assembly's occurrences (one for each file it refers to) and
' its bill of materials, counted from those occurrences.

Imports System.IO

Namespace Inventor

	Public Class ComponentOccurrences
		Inherits ItemCollection(Of ComponentOccurrence)

		Private ReadOnly _owner As Document

		Friend Sub New(owner As Document)
			_owner = owner
			For Each name In owner.ReferencedFileNames()
				List.Add(New ComponentOccurrence(Me, _owner, name, NextName(name)))
			Next
		End Sub

		''' <summary>Places a file; the assembly refers to it from then on.</summary>
		Public Function Add(fullFileName As String, position As Matrix) As ComponentOccurrence
			If Not System.IO.File.Exists(fullFileName) Then Throw New FileNotFoundException("File not found.", fullFileName)
			_owner.Store.References.Add(fullFileName)
			_owner.MarkDirty()
			Dim occurrence As New ComponentOccurrence(Me, _owner, fullFileName, NextName(fullFileName)) With {.Position = position}
			List.Add(occurrence)
			Return occurrence
		End Function

		''' <summary>"Bracket:1", "Bracket:2", … for the occurrences of Bracket.ipt.</summary>
		Friend Function NextName(fullFileName As String) As String
			Dim baseName = Path.GetFileNameWithoutExtension(fullFileName)
			Dim number = 1
			While List.Any(Function(x) x.Name = $"{baseName}:{number}")
				number += 1
			End While
			Return $"{baseName}:{number}"
		End Function

		Friend Overrides Function Matches(entry As ComponentOccurrence, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

	Public Class ComponentOccurrence

		Private ReadOnly _parent As ComponentOccurrences
		Private ReadOnly _owner As Document
		Private _name As String
		Friend Position As Matrix

		Friend ReadOnly FullFileName As String

		Friend Sub New(parent As ComponentOccurrences, owner As Document, fullFileName As String, name As String)
			_parent = parent
			_owner = owner
			Me.FullFileName = fullFileName
			_name = name
		End Sub

		''' <summary>An empty name gives the default one; a name another occurrence has is refused.</summary>
		Public Property Name As String
			Get
				Return _name
			End Get
			Set(value As String)
				If String.IsNullOrEmpty(value) Then
					_name = Nothing
					_name = _parent.NextName(FullFileName)
					Return
				End If
				If _parent.List.Any(Function(x) x IsNot Me AndAlso x.Name = value) Then Throw New ArgumentException($"The name '{value}' is taken.", NameOf(value))
				_name = value
			End Set
		End Property

		Public ReadOnly Property Suppressed As Boolean
			Get
				' Always False in this stub, unlike Inventor, which reports whether the occurrence
				' is suppressed.
				Return False
			End Get
		End Property

		''' <summary>The referenced document's definition; Nothing when its file is missing.</summary>
		Public ReadOnly Property Definition As ComponentDefinition
			Get
				Return ReferencedDocumentDescriptor.ReferencedDocument?.ComponentDefinition
			End Get
		End Property

		Public ReadOnly Property ReferencedDocumentDescriptor As DocumentDescriptor
			Get
				Return New DocumentDescriptor(_owner.Session, FullFileName)
			End Get
		End Property

		Public ReadOnly Property ReferencedFileDescriptor As FileDescriptor
			Get
				Return New FileDescriptor(_owner.Session, FullFileName)
			End Get
		End Property

		''' <summary>The occurrences of a placed assembly; Nothing for a part.</summary>
		Public ReadOnly Property SubOccurrences As ComponentOccurrences
			Get
				Dim definition = TryCast(Me.Definition, AssemblyComponentDefinition)
				Return definition?.Occurrences
			End Get
		End Property

		''' <summary>Without geometry each occurrence is a 1 cm cube at its placement.</summary>
		Public ReadOnly Property RangeBox As Box
			Get
				' Only the Y translation (row 2, column 4) of the placement is read. Rotation and
				' the X and Z translations are ignored, unlike Inventor, which gives the box of
				' the geometry in assembly space.
				Dim y = If(Position Is Nothing, 0, Position.Cell(2, 4))
				Return New Box(New Point(0, y, 0), New Point(1, y + 1, 1))
			End Get
		End Property

	End Class

	''' <summary>The document a view or occurrence shows.</summary>
	Public Class DocumentDescriptor

		Private ReadOnly _session As Session

		Public ReadOnly Property FullDocumentName As String

		Friend Sub New(session As Session, fullDocumentName As String)
			_session = session
			Me.FullDocumentName = fullDocumentName
		End Sub

		Public ReadOnly Property ReferencedDocumentType As DocumentTypeEnum
			Get
				Return Document.TypeOfFile(FullDocumentName)
			End Get
		End Property

		Public ReadOnly Property ReferenceMissing As Boolean
			Get
				Return Not System.IO.File.Exists(FullDocumentName)
			End Get
		End Property

		Public ReadOnly Property ReferencedFileDescriptor As FileDescriptor
			Get
				Return New FileDescriptor(_session, FullDocumentName)
			End Get
		End Property

		Public ReadOnly Property ReferencedDocument As Document
			Get
				Return _session.Documents.Reference(FullDocumentName)
			End Get
		End Property

	End Class

	Public Class Box

		Public ReadOnly Property MinPoint As Point
		Public ReadOnly Property MaxPoint As Point

		Friend Sub New(minPoint As Point, maxPoint As Point)
			Me.MinPoint = minPoint
			Me.MaxPoint = maxPoint
		End Sub

	End Class

	Public Class Point

		Public ReadOnly Property X As Double
		Public ReadOnly Property Y As Double
		Public ReadOnly Property Z As Double

		Friend Sub New(x As Double, y As Double, z As Double)
			Me.X = x
			Me.Y = y
			Me.Z = z
		End Sub

	End Class

	Public Class TransientGeometry

		Friend Sub New()
		End Sub

		Public Function CreateMatrix() As Matrix
			Return New Matrix()
		End Function

	End Class

	''' <summary>A 4 x 4 placement matrix, identity when created; cells are counted from 1.</summary>
	Public Class Matrix

		Private ReadOnly _cells(3, 3) As Double

		Friend Sub New()
			For i = 0 To 3
				_cells(i, i) = 1
			Next
		End Sub

		Public Property Cell(row As Integer, column As Integer) As Double
			Get
				Return _cells(row - 1, column - 1)
			End Get
			Set(value As Double)
				_cells(row - 1, column - 1) = value
			End Set
		End Property

	End Class

#Region "Bill of materials"

	''' <summary>The assembly's bill of materials, counted from its occurrences.</summary>
	Public Class BOM

		Private ReadOnly _definition As AssemblyComponentDefinition

		Friend Sub New(definition As AssemblyComponentDefinition)
			_definition = definition
		End Sub

		Public Property StructuredViewEnabled As Boolean
		Public Property PartsOnlyViewEnabled As Boolean
		Public Property StructuredViewDelimiter As String = "."
		Public Property StructuredViewFirstLevelOnly As Boolean

		''' <summary>"Unnamed" (model data) always; "Structured" and "Parts Only" once enabled.</summary>
		Public ReadOnly Property BOMViews As BOMViews
			Get
				Dim views As New List(Of BOMView) From {New BOMView(Me, "Unnamed")}
				If StructuredViewEnabled Then views.Add(New BOMView(Me, "Structured"))
				If PartsOnlyViewEnabled Then views.Add(New BOMView(Me, "Parts Only"))
				Return New BOMViews(views)
			End Get
		End Property

		Friend Function Rows(viewName As String) As BOMRowsEnumerator
			Select Case viewName
				Case "Parts Only"
					Dim counts As New List(Of (definition As ComponentDefinition, quantity As Integer))
					CountParts(_definition.Occurrences, 1, counts)
					Return New BOMRowsEnumerator(counts.Select(Function(x, i) New BOMRow(x.definition, (i + 1).ToString(), x.quantity, Nothing)))
				Case "Structured"
					Return Structured(_definition.Occurrences, "", StructuredViewFirstLevelOnly)
				Case Else
					Return Structured(_definition.Occurrences, "", False)
			End Select
		End Function

		''' <summary>One row per placed file, in placement order; reference components are left out.</summary>
		Private Function Structured(occurrences As ComponentOccurrences, prefix As String, firstLevelOnly As Boolean) As BOMRowsEnumerator
			Dim rows As New List(Of BOMRow)
			' A phantom component becomes a row of its own here, unlike Inventor, which leaves the
			' phantom out and lists its children in its place.
			Dim groups = occurrences.List.Where(Function(x) x.Definition IsNot Nothing AndAlso x.Definition.BOMStructure <> BOMStructureEnum.kReferenceBOMStructure).
				GroupBy(Function(x) x.FullFileName, StringComparer.OrdinalIgnoreCase)
			For Each group In groups
				Dim itemNumber = prefix & (rows.Count + 1).ToString()
				Dim first = group.First()
				Dim children = If(firstLevelOnly OrElse first.SubOccurrences Is Nothing, Nothing, Structured(first.SubOccurrences, itemNumber & StructuredViewDelimiter, False))
				rows.Add(New BOMRow(first.Definition, itemNumber, group.Count(), children))
			Next
			Return New BOMRowsEnumerator(rows)
		End Function

		Private Shared Sub CountParts(occurrences As ComponentOccurrences, factor As Integer, counts As List(Of (definition As ComponentDefinition, quantity As Integer)))
			For Each occurrence In occurrences.List.Where(Function(x) x.Definition IsNot Nothing AndAlso x.Definition.BOMStructure <> BOMStructureEnum.kReferenceBOMStructure)
				' Every subassembly is expanded here, whatever its BOM structure. Inventor instead
				' lists a purchased subassembly in the Parts Only view as a single row.
				If occurrence.SubOccurrences IsNot Nothing Then
					CountParts(occurrence.SubOccurrences, factor, counts)
					Continue For
				End If
				Dim index = counts.FindIndex(Function(x) x.definition.Document Is occurrence.Definition.Document)
				If index < 0 Then
					counts.Add((occurrence.Definition, factor))
				Else
					counts(index) = (counts(index).definition, counts(index).quantity + factor)
				End If
			Next
		End Sub

	End Class

	Public Class BOMViews
		Inherits ItemCollection(Of BOMView)

		Friend Sub New(views As IEnumerable(Of BOMView))
			List.AddRange(views)
		End Sub

		Friend Overrides Function Matches(entry As BOMView, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

	Public Class BOMView

		Private ReadOnly _bom As BOM

		Public ReadOnly Property Name As String

		Friend Sub New(bom As BOM, name As String)
			_bom = bom
			Me.Name = name
		End Sub

		Public ReadOnly Property BOMRows As BOMRowsEnumerator
			Get
				Return _bom.Rows(Name)
			End Get
		End Property

	End Class

	Public Class BOMRowsEnumerator
		Inherits ItemCollection(Of BOMRow)

		Friend Sub New(rows As IEnumerable(Of BOMRow))
			List.AddRange(rows)
		End Sub

		Friend Overrides Function Matches(entry As BOMRow, name As String) As Boolean
			Return entry.ItemNumber = name
		End Function

	End Class

	Public Class BOMRow

		Private ReadOnly _definition As ComponentDefinition

		Public ReadOnly Property ItemNumber As String
		Public ReadOnly Property ItemQuantity As Integer
		''' <summary>The rows of a subassembly; Nothing for a part or when only the first level is shown.</summary>
		Public ReadOnly Property ChildRows As BOMRowsEnumerator

		Friend Sub New(definition As ComponentDefinition, itemNumber As String, itemQuantity As Integer, childRows As BOMRowsEnumerator)
			_definition = definition
			Me.ItemNumber = itemNumber
			Me.ItemQuantity = itemQuantity
			Me.ChildRows = childRows
		End Sub

		Public ReadOnly Property BOMStructure As BOMStructureEnum
			Get
				Return _definition.BOMStructure
			End Get
		End Property

		Public ReadOnly Property ComponentDefinitions As ComponentDefinitionsEnumerator
			Get
				Return New ComponentDefinitionsEnumerator({_definition})
			End Get
		End Property

		Public ReadOnly Property ReferencedFileDescriptor As FileDescriptor
			Get
				Return New FileDescriptor(_definition.Document.Session, _definition.Document.FullFileName)
			End Get
		End Property

	End Class

	Public Class ComponentDefinitionsEnumerator
		Inherits ItemCollection(Of ComponentDefinition)

		Friend Sub New(definitions As IEnumerable(Of ComponentDefinition))
			List.AddRange(definitions)
		End Sub

		Friend Overrides Function Matches(entry As ComponentDefinition, name As String) As Boolean
			Return False
		End Function

	End Class

#End Region

End Namespace
