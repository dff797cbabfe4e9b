' Stand-in for the CAD program's API: drawing documents, their sheets and views, and the title
' blocks, borders, sketched symbols, parts lists and styles the project's code walks. A drawing's
' sheets come from its stored state; a drawing the stand-in never saved has one A3 sheet showing the
' model beside it with the same name, if there is one.

Imports System.IO

Namespace Inventor

	Public Class DrawingDocument
		Inherits Document

		Private _sheets As Sheets
		Private ReadOnly _stylesManager As New DrawingStylesManager()
		Private ReadOnly _titleBlockDefinitions As New TitleBlockDefinitions()
		Private ReadOnly _borderDefinitions As New BorderDefinitions()
		Private ReadOnly _sketchedSymbolDefinitions As New SketchedSymbolDefinitions()

		Friend Sub New(session As Session, fullFileName As String, store As DocumentStore)
			MyBase.New(session, fullFileName, store)
			If Not store.Sheets.Any Then store.Sheets.Add(DefaultSheet(fullFileName))
		End Sub

		Private Shared Function DefaultSheet(fullFileName As String) As StoredSheet
			Dim sheet As New StoredSheet With {.Name = "Sheet:1", .Width = 42, .Height = 29.7}
			Dim model = {".iam", ".ipt", ".ipn"}.Select(Function(x) Path.ChangeExtension(fullFileName, x)).FirstOrDefault(Function(x) System.IO.File.Exists(x))
			If model IsNot Nothing Then sheet.Views.Add(model)
			Return sheet
		End Function

		Friend Overrides Function ReferencedFileNames() As IEnumerable(Of String)
			Return Store.Sheets.SelectMany(Function(x) x.Views).Concat(Store.References).Distinct(StringComparer.OrdinalIgnoreCase)
		End Function

		Public ReadOnly Property Sheets As Sheets
			Get
				If _sheets Is Nothing Then _sheets = New Sheets(Me)
				Return _sheets
			End Get
		End Property

		Public ReadOnly Property ActiveSheet As Sheet
			Get
				' Always the first stored sheet, since this stub has no way to activate another
				' one. Inventor returns whichever sheet is currently active, which need not be the
				' first.
				Return Sheets.Item(1)
			End Get
		End Property

		Public ReadOnly Property StylesManager As DrawingStylesManager
			Get
				Return _stylesManager
			End Get
		End Property

		Public ReadOnly Property TitleBlockDefinitions As TitleBlockDefinitions
			Get
				Return _titleBlockDefinitions
			End Get
		End Property

		Public ReadOnly Property BorderDefinitions As BorderDefinitions
			Get
				Return _borderDefinitions
			End Get
		End Property

		Public ReadOnly Property SketchedSymbolDefinitions As SketchedSymbolDefinitions
			Get
				Return _sketchedSymbolDefinitions
			End Get
		End Property

		Private _printManager As DrawingPrintManager

		Public ReadOnly Property PrintManager As DrawingPrintManager
			Get
				If _printManager Is Nothing Then _printManager = New DrawingPrintManager(Me)
				Return _printManager
			End Get
		End Property

		''' <summary>A DWG saved as the program's own drawing.</summary>
		Public ReadOnly Property IsInventorDWG As Boolean
			Get
				Return FullFileName.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase) AndAlso Store.InventorDwg
			End Get
		End Property

		Public Sub SaveAsInventorDWG(fullFileName As String, saveCopyAs As Boolean)
			Dim wasDwg = Store.InventorDwg
			Store.InventorDwg = True
			SaveAs(fullFileName, saveCopyAs)
			If saveCopyAs Then Store.InventorDwg = wasDwg
		End Sub

	End Class

	Public Class Sheets
		Inherits ItemCollection(Of Sheet)

		Friend Sub New(document As DrawingDocument)
			List.AddRange(document.Store.Sheets.Select(Function(x) New Sheet(document, x)))
		End Sub

		Friend Overrides Function Matches(entry As Sheet, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

	Public Class Sheet

		Private ReadOnly _document As DrawingDocument
		Friend ReadOnly Stored As StoredSheet

		Friend Sub New(document As DrawingDocument, stored As StoredSheet)
			_document = document
			Me.Stored = stored
		End Sub

		Public ReadOnly Property Name As String
			Get
				Return Stored.Name
			End Get
		End Property

		''' <summary>Width in centimetres.</summary>
		Public ReadOnly Property Width As Double
			Get
				Return Stored.Width
			End Get
		End Property

		Public ReadOnly Property Height As Double
			Get
				Return Stored.Height
			End Get
		End Property

		Public ReadOnly Property Size As DrawingSheetSizeEnum
			Get
				' A3 for every sheet, whatever Width and Height hold. In Inventor the size follows
				' the sheet's actual format, and a custom-sized sheet reports the custom size
				' value.
				Return DrawingSheetSizeEnum.kA3DrawingSheetSize
			End Get
		End Property

		Public ReadOnly Property Orientation As PageOrientationTypeEnum
			Get
				Return If(Width >= Height, PageOrientationTypeEnum.kLandscapePageOrientation, PageOrientationTypeEnum.kPortraitPageOrientation)
			End Get
		End Property

		Public ReadOnly Property DrawingViews As DrawingViews
			Get
				Return New DrawingViews(Stored.Views.Select(Function(x) New DrawingView(_document.Session, x)))
			End Get
		End Property

		Public Property TitleBlock As TitleBlock
		Public Property Border As Border

		Public ReadOnly Property SketchedSymbols As SketchedSymbols = New SketchedSymbols()
		Public ReadOnly Property PartsLists As PartsLists = New PartsLists()

		Public Function AddTitleBlock(definition As TitleBlockDefinition) As TitleBlock
			TitleBlock = New TitleBlock(Me, definition)
			Return TitleBlock
		End Function

		Public Function AddBorder(definition As BorderDefinition) As Border
			Border = New Border(Me, definition)
			Return Border
		End Function

	End Class

	Public Class DrawingViews
		Inherits ItemCollection(Of DrawingView)

		Friend Sub New(views As IEnumerable(Of DrawingView))
			List.AddRange(views)
		End Sub

		Friend Overrides Function Matches(entry As DrawingView, name As String) As Boolean
			Return False
		End Function

	End Class

	Public Class DrawingView

		Private ReadOnly _session As Session
		Private ReadOnly _fullDocumentName As String

		Friend Sub New(session As Session, fullDocumentName As String)
			_session = session
			_fullDocumentName = fullDocumentName
		End Sub

		Public ReadOnly Property ReferencedDocumentDescriptor As DocumentDescriptor
			Get
				Return New DocumentDescriptor(_session, _fullDocumentName)
			End Get
		End Property

	End Class

#Region "Title blocks, borders and sketched symbols"

	''' <summary>A definition's sketch: the text boxes, prompted ones written "&lt;Prompt&gt;name&lt;/Prompt&gt;".</summary>
	Public Class DrawingSketch

		Public ReadOnly Property TextBoxes As TextBoxes = New TextBoxes()

	End Class

	Public Class TextBoxes
		Inherits ItemCollection(Of TextBox)

		Friend Overrides Function Matches(entry As TextBox, name As String) As Boolean
			Return entry.FormattedText = name
		End Function

	End Class

	Public Class TextBox

		Public ReadOnly Property FormattedText As String

		Friend Sub New(formattedText As String)
			Me.FormattedText = formattedText
		End Sub

		''' <summary>The text without its tags: a prompt shows its name.</summary>
		Friend ReadOnly Property PlainText As String
			Get
				Return Text.RegularExpressions.Regex.Replace(FormattedText, "<[^>]*>", "")
			End Get
		End Property

	End Class

	''' <summary>What title blocks, borders and sketched symbols share: a named definition with a sketch.</summary>
	Public MustInherit Class SketchDefinition

		Friend Owner As IList

		Public ReadOnly Property Name As String
		Public ReadOnly Property Sketch As DrawingSketch = New DrawingSketch()

		Friend Sub New(name As String)
			Me.Name = name
		End Sub

		Public Sub Delete()
			Owner?.Remove(Me)
		End Sub

	End Class

	''' <summary>A placed title block, border or symbol: its definition and the answers to its prompts.</summary>
	Public MustInherit Class SketchInstance

		Private ReadOnly _results As New Dictionary(Of TextBox, String)

		Friend Sub New()
		End Sub

		Public Function GetResultText(textBox As TextBox) As String
			Dim result As String = Nothing
			Return If(_results.TryGetValue(textBox, result), result, textBox.PlainText)
		End Function

		Public Sub SetPromptResultText(textBox As TextBox, text As String)
			_results(textBox) = text
		End Sub

	End Class

	Public Class TitleBlockDefinition
		Inherits SketchDefinition

		Friend Sub New(name As String)
			MyBase.New(name)
		End Sub

		''' <summary>Copies the definition into another drawing, replacing one of the same name when asked.</summary>
		Public Function CopyTo(targetDocument As DrawingDocument, Optional replaceExisting As Boolean = False) As TitleBlockDefinition
			Return targetDocument.TitleBlockDefinitions.Take(Me, replaceExisting)
		End Function

	End Class

	Public Class BorderDefinition
		Inherits SketchDefinition

		Friend Sub New(name As String)
			MyBase.New(name)
		End Sub

		Public Function CopyTo(targetDocument As DrawingDocument, Optional replaceExisting As Boolean = False) As BorderDefinition
			Return targetDocument.BorderDefinitions.Take(Me, replaceExisting)
		End Function

	End Class

	Public Class SketchedSymbolDefinition
		Inherits SketchDefinition

		Friend Sub New(name As String)
			MyBase.New(name)
		End Sub

		Public Function CopyTo(targetDocument As DrawingDocument, Optional replaceExisting As Boolean = False) As SketchedSymbolDefinition
			Return targetDocument.SketchedSymbolDefinitions.Take(Me, replaceExisting)
		End Function

	End Class

	Public Class DefinitionCollection(Of T As SketchDefinition)
		Inherits ItemCollection(Of T)

		Friend Sub New()
		End Sub

		Friend Overrides Function Matches(entry As T, name As String) As Boolean
			Return entry.Name = name
		End Function

		''' <summary>Adds a copy of a definition from another drawing.</summary>
		Friend Function Take(source As T, replaceExisting As Boolean) As T
			Dim existing = List.FirstOrDefault(Function(x) x.Name = source.Name)
			If existing IsNot Nothing Then
				If Not replaceExisting Then Throw New InvalidOperationException($"'{source.Name}' exists already.")
				List.Remove(existing)
			End If
			Dim copy = CType(Activator.CreateInstance(GetType(T), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {source.Name}, Nothing), T)
			For Each box In source.Sketch.TextBoxes
				copy.Sketch.TextBoxes.List.Add(New TextBox(box.FormattedText))
			Next
			copy.Owner = List
			List.Add(copy)
			Return copy
		End Function

	End Class

	Public Class TitleBlockDefinitions
		Inherits DefinitionCollection(Of TitleBlockDefinition)
	End Class

	Public Class BorderDefinitions
		Inherits DefinitionCollection(Of BorderDefinition)
	End Class

	Public Class SketchedSymbolDefinitions
		Inherits DefinitionCollection(Of SketchedSymbolDefinition)
	End Class

	Public Class TitleBlock
		Inherits SketchInstance

		Private ReadOnly _sheet As Sheet

		Public ReadOnly Property Definition As TitleBlockDefinition

		Friend Sub New(sheet As Sheet, definition As TitleBlockDefinition)
			_sheet = sheet
			Me.Definition = definition
		End Sub

		Public ReadOnly Property Name As String
			Get
				Return Definition.Name
			End Get
		End Property

		Public Sub Delete()
			If _sheet.TitleBlock Is Me Then _sheet.TitleBlock = Nothing
		End Sub

	End Class

	Public Class Border
		Inherits SketchInstance

		Private ReadOnly _sheet As Sheet

		Public ReadOnly Property Definition As BorderDefinition

		Friend Sub New(sheet As Sheet, definition As BorderDefinition)
			_sheet = sheet
			Me.Definition = definition
		End Sub

		Public ReadOnly Property Name As String
			Get
				Return Definition.Name
			End Get
		End Property

		Public Sub Delete()
			If _sheet.Border Is Me Then _sheet.Border = Nothing
		End Sub

	End Class

	Public Class SketchedSymbol
		Inherits SketchInstance

		Public ReadOnly Property Definition As SketchedSymbolDefinition

		Friend Sub New(definition As SketchedSymbolDefinition)
			Me.Definition = definition
		End Sub

		Public ReadOnly Property Name As String
			Get
				Return Definition.Name
			End Get
		End Property

	End Class

	Public Class SketchedSymbols
		Inherits ItemCollection(Of SketchedSymbol)

		Friend Overrides Function Matches(entry As SketchedSymbol, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

#End Region

#Region "Parts lists"

	Public Class PartsLists
		Inherits ItemCollection(Of PartsList)

		Friend Overrides Function Matches(entry As PartsList, name As String) As Boolean
			Return False
		End Function

	End Class

	Public Class PartsList

		Public Property Style As PartsListStyle
		Public ReadOnly Property PartsListColumns As PartsListColumns = New PartsListColumns()
		Public ReadOnly Property PartsListRows As PartsListRows = New PartsListRows()

	End Class

	Public Class PartsListColumns
		Inherits ItemCollection(Of PartsListColumn)

		Friend Overrides Function Matches(entry As PartsListColumn, name As String) As Boolean
			Return entry.Title = name
		End Function

	End Class

	Public Class PartsListColumn

		Public ReadOnly Property Title As String
		Public ReadOnly Property PropertyType As PropertyTypeEnum

	End Class

	Public Class PartsListRows
		Inherits ItemCollection(Of PartsListRow)

		Friend Overrides Function Matches(entry As PartsListRow, name As String) As Boolean
			Return False
		End Function

	End Class

	Public Class PartsListRow
		Inherits ItemCollection(Of PartsListCell)

		Public ReadOnly Property Ballooned As Boolean
		Public ReadOnly Property Visible As Boolean
		Public ReadOnly Property Expanded As Boolean
		Public ReadOnly Property Expandable As Boolean
		Public ReadOnly Property Custom As Boolean
		Public ReadOnly Property ReferencedFiles As ReferencedFileDescriptors

		Friend Overrides Function Matches(entry As PartsListCell, name As String) As Boolean
			Return False
		End Function

	End Class

	Public Class ReferencedFileDescriptors
		Inherits ItemCollection(Of ReferencedFileDescriptor)

		Friend Overrides Function Matches(entry As ReferencedFileDescriptor, name As String) As Boolean
			Return Documents.SamePath(entry.FullFileName, name)
		End Function

	End Class

	''' <summary>A file a parts list row stands for.</summary>
	Public Class ReferencedFileDescriptor

		Public ReadOnly Property FullFileName As String

		Public ReadOnly Property DocumentType As DocumentTypeEnum
			Get
				Return Document.TypeOfFile(FullFileName)
			End Get
		End Property

	End Class

	Public Class PartsListCell

		Public ReadOnly Property [Static] As Boolean
		Public ReadOnly Property Value As String

	End Class

#End Region

#Region "Styles"

	''' <summary>The drawing's styles; the stand-in's drawings keep none until the code adds them.</summary>
	Public Class DrawingStylesManager

		Public ReadOnly Property Styles As Styles = New Styles()
		Public ReadOnly Property StandardStyles As Styles = New Styles()
		Public ReadOnly Property PartsListStyles As PartsListStyles = New PartsListStyles()
		Public Property ActiveStandardStyle As Style

	End Class

	Public Class Styles
		Inherits ItemCollection(Of Style)

		Friend Overrides Function Matches(entry As Style, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

	Public Class Style

		Friend Owner As IList

		Public ReadOnly Property Name As String
		Public ReadOnly Property StyleType As StyleTypeEnum
		Public ReadOnly Property StyleLocation As StyleLocationEnum = StyleLocationEnum.kLocalStyleLocation
		Public ReadOnly Property UpToDate As Boolean = True
		Public ReadOnly Property InUse As Boolean

		Public Sub UpdateFromGlobal()
			' Only the flag changes here; nothing is read from a style library. Inventor replaces
			' the local style's definition with the library's copy before it counts as up to date.
			_UpToDate = True
		End Sub

		Public Sub Delete()
			Owner?.Remove(Me)
		End Sub

	End Class

	Public Class PartsListStyles
		Inherits ItemCollection(Of PartsListStyle)

		Friend Overrides Function Matches(entry As PartsListStyle, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

	Public Class PartsListStyle

		Public ReadOnly Property Name As String

	End Class

#End Region

End Namespace
