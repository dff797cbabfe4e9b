' Stand-in for the CAD program's API: the add-ins the project looks up by id. The translators write
' the export file the call names, made from the document and the options; the 3D PDF add-in publishes
' a PDF; the iLogic add-in records each rule it is asked to run (there is no rule engine). An add-in of
' the project's own implements the add-in server interface and is activated through its site.

Imports System.IO

Namespace Inventor

	''' <summary>The interface of an add-in the application loads: activated with its site, deactivated when unloaded.</summary>
	Public Interface ApplicationAddInServer
		Sub Activate(addInSiteObject As ApplicationAddInSite, firstTime As Boolean)
		Sub Deactivate()
	End Interface

	''' <summary>What the application hands an add-in on activation.</summary>
	Public Class ApplicationAddInSite

		Public Sub New(application As Application)
			Me.Application = application
		End Sub

		Public ReadOnly Property Application As Application

	End Class

	Public Class ApplicationAddIns
		Inherits ItemCollection(Of ApplicationAddIn)

		Friend Sub New()
			For Each translator In {
				("{0AC6FD95-2F4D-42CE-8BE0-8AEA580399E4}", "DWF"),
				("{0AC6FD96-2F4D-42CE-8BE0-8AEA580399E4}", "PDF"),
				("{0AC6FD97-2F4D-42CE-8BE0-8AEA580399E4}", "DWFx"),
				("{16625A0E-F58C-4488-A969-E7EC4F99CACD}", "JT"),
				("{533E9A98-FC3B-11D4-8E7E-0010B541CD80}", "STL"),
				("{89162634-02B6-11D5-8E80-0010B541CD80}", "SAT"),
				("{8F9D3571-3CB8-42F7-8AFF-2DB2779C8465}", "Parasolid Text"),
				("{90AF7F40-0C01-11D5-8E83-0010B541CD80}", "STEP"),
				("{90AF7F44-0C01-11D5-8E83-0010B541CD80}", "IGES"),
				("{A8F8F8E5-BBAB-4F74-8B1B-AC011251F8AC}", "Parasolid Binary"),
				("{C24E3AC2-122E-11D5-8E91-0010B541CD80}", "DWG"),
				("{C24E3AC4-122E-11D5-8E91-0010B541CD80}", "DXF"),
				("{F539FB09-FC01-4260-A429-1818B14D6BAC}", "OBJ")}
				List.Add(New TranslatorAddIn(translator.Item1, $"Translator: {translator.Item2}", translator.Item2))
			Next
			List.Add(New ApplicationAddIn("{3EE52B28-D6E0-4EA4-8AA6-C2A266DEBB88}", "3D PDF Publisher", New PdfPublisherAutomation()))
			List.Add(New ApplicationAddIn("{3BDD8D79-2179-4B11-8A5A-257B1C0263AC}", "iLogic", New iLogicAutomation()))
		End Sub

		''' <summary>The add-in with that class id; an unknown id throws.</summary>
		Public Function ItemById(classIdString As String) As ApplicationAddIn
			Dim addIn = List.FirstOrDefault(Function(x) String.Equals(x.ClassIdString, classIdString, StringComparison.OrdinalIgnoreCase))
			If addIn Is Nothing Then Throw New ArgumentException($"No add-in with id '{classIdString}'.", NameOf(classIdString))
			Return addIn
		End Function

		Friend Overrides Function Matches(entry As ApplicationAddIn, name As String) As Boolean
			Return String.Equals(entry.DisplayName, name, StringComparison.OrdinalIgnoreCase)
		End Function

	End Class

	Public Class ApplicationAddIn

		Public ReadOnly Property ClassIdString As String
		Public ReadOnly Property DisplayName As String
		''' <summary>The stand-in's add-ins are loaded when the host starts.</summary>
		Public ReadOnly Property Activated As Boolean = True
		Private ReadOnly _automation As Object

		Friend Sub New(classIdString As String, displayName As String, automation As Object)
			Me.ClassIdString = classIdString
			Me.DisplayName = displayName
			_automation = automation
		End Sub

		Public Sub Activate()
			_Activated = True
		End Sub

		''' <summary>The add-in's own programming interface; Nothing for a translator.</summary>
		Public ReadOnly Property Automation As Object
			Get
				Return _automation
			End Get
		End Property

	End Class

	''' <summary>A translator: SaveCopyAs writes the file the data medium names.</summary>
	Public Class TranslatorAddIn
		Inherits ApplicationAddIn

		Private ReadOnly _format As String

		Friend Sub New(classIdString As String, displayName As String, format As String)
			MyBase.New(classIdString, displayName, Nothing)
			_format = format
		End Sub

		''' <summary>
		''' Writes sourceObject (a document) to targetData.FileName: a PDF page for PDF, a DXF with its
		''' data in comments for DXF, a text naming the source and options for any other format. A
		''' drawing of several sheets gives DWG and DXF one file per sheet ("name_Sheet_2.dwg").
		''' </summary>
		Public Sub SaveCopyAs(sourceObject As Object, context As TranslationContext, options As NameValueMap, targetData As DataMedium)
			Dim document = TryCast(sourceObject, Document)
			If document Is Nothing Then Throw New ArgumentException("The translator needs a document.", NameOf(sourceObject))
			If targetData Is Nothing OrElse String.IsNullOrWhiteSpace(targetData.FileName) Then Throw New ArgumentException("The data medium names no file.", NameOf(targetData))
			Dim title = $"{_format} export by the CAD program stand-in"
			Dim lines = Describe(document)
			lines.Add($"Translator: {ClassIdString}")
			If context IsNot Nothing Then lines.Add($"Context: {context.Type}")
			lines.AddRange(DescribeOptions(options))
			Dim drawing = TryCast(document, DrawingDocument)
			Select Case _format
				Case "PDF"
					If drawing Is Nothing Then
						WritePdf(targetData.FileName, title, {lines})
					Else
						WritePdf(targetData.FileName, title, SheetsInRange(drawing, options).Select(Function(x) lines.Concat({$"Sheet: {x.Name}"})))
					End If
				Case "DWG", "DXF"
					If drawing IsNot Nothing AndAlso drawing.Sheets.Count > 1 Then
						Dim baseName = Path.Combine(Path.GetDirectoryName(targetData.FileName), Path.GetFileNameWithoutExtension(targetData.FileName))
						For i = 1 To drawing.Sheets.Count
							Dim sheetLines = lines.Concat({$"Sheet: {drawing.Sheets.Item(i).Name}"})
							Dim target = If(i = 1, targetData.FileName, $"{baseName}_Sheet_{i}{Path.GetExtension(targetData.FileName)}")
							If _format = "DXF" Then WriteDxf(target, title, sheetLines) Else WriteText(target, title, sheetLines)
						Next
					ElseIf _format = "DXF" Then
						WriteDxf(targetData.FileName, title, lines)
					Else
						WriteText(targetData.FileName, title, lines)
					End If
				Case Else
					WriteText(targetData.FileName, title, lines)
			End Select
		End Sub

		''' <summary>
		''' The sheets a drawing's PDF holds, a page each, as its options' "Sheet_Range" names them: the
		''' active sheet, the sheet numbers (from 1) "Custom_Begin_Sheet" to "Custom_End_Sheet", or all.
		''' </summary>
		Private Shared Function SheetsInRange(drawing As DrawingDocument, options As NameValueMap) As IEnumerable(Of Sheet)
			Select Case If(options IsNot Nothing AndAlso options.Contains("Sheet_Range"), CType(options.Value("Sheet_Range"), PrintRangeEnum), PrintRangeEnum.kPrintAllSheets)
				Case PrintRangeEnum.kPrintCurrentSheet
					Return {drawing.ActiveSheet}
				Case PrintRangeEnum.kPrintSheetRange
					Dim first = CInt(options.Value("Custom_Begin_Sheet"))
					Return drawing.Sheets.List.Skip(first - 1).Take(CInt(options.Value("Custom_End_Sheet")) - first + 1)
				Case Else
					Return drawing.Sheets.List
			End Select
		End Function

	End Class

	Public Class TranslationContext

		Friend Sub New()
		End Sub

		Public Property Type As IOMechanismEnum

	End Class

	Public Class DataMedium

		Friend Sub New()
		End Sub

		Public Property FileName As String

	End Class

	''' <summary>The 3D PDF add-in's interface: Publish writes the PDF named by "FileOutputLocation".</summary>
	Public Class PdfPublisherAutomation

		Friend Sub New()
		End Sub

		Public Sub Publish(document As Document, options As NameValueMap)
			If options Is Nothing OrElse Not options.Contains("FileOutputLocation") Then Throw New ArgumentException("The options name no output file (FileOutputLocation).", NameOf(options))
			Dim lines = Describe(document)
			lines.AddRange(DescribeOptions(options))
			WritePdf(CStr(options.Value("FileOutputLocation")), "3D PDF published by the CAD program stand-in", {lines})
		End Sub

	End Class

	''' <summary>
	''' The iLogic add-in's interface. Running a rule records it: a line with the rule, the document
	''' and the arguments is added to "&lt;document&gt;.iLogic.log" beside the document. The result is 0
	''' when the rule was found (an external rule as a file in one of the external rule folders, an
	''' internal rule among the document's rules) and 1 when not.
	''' </summary>
	Public Class iLogicAutomation

		Friend Sub New()
		End Sub

		Public Property RulesOnEventsEnabled As Boolean = True
		Public Property RulesEnabled As Boolean = True
		Public ReadOnly Property FileOptions As New iLogicFileOptions()
		Public ReadOnly Property LogControl As New iLogicLogControl()

		Public Function RunExternalRuleWithArguments(document As Document, fileName As String, arguments As NameValueMap) As Integer
			Dim found = FindExternalRule(fileName)
			Record(document, $"External rule {fileName}", If(found, "(not found)"), arguments)
			Return If(found Is Nothing, 1, 0)
		End Function

		Public Function RunRule(document As Document, ruleName As String) As Integer
			Dim found = document.Store.Rules.Any(Function(x) x.Name = ruleName)
			Record(document, $"Rule {ruleName}", If(found, "(document rule)", "(not found)"), Nothing)
			Return If(found, 0, 1)
		End Function

		''' <summary>The document's rules, or Nothing when it has none.</summary>
		Public Function Rules(document As Document) As IEnumerable
			If Not document.Store.Rules.Any Then Return Nothing
			Return document.Store.Rules.Select(Function(x) New iLogicRule(x.Name, x.IsActive)).ToList()
		End Function

		Public Sub DeleteAllRules(document As Document)
			document.Store.Rules.Clear()
			document.MarkDirty()
		End Sub

		''' <summary>The rule file: a full path, or a name (with or without extension) in an external rule folder.</summary>
		Private Function FindExternalRule(fileName As String) As String
			If Path.IsPathRooted(fileName) Then Return If(System.IO.File.Exists(fileName), fileName, Nothing)
			For Each folder In If(FileOptions.ExternalRuleDirectories, {})
				If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Continue For
				Dim exact = Path.Combine(folder, fileName)
				If System.IO.File.Exists(exact) Then Return exact
				Dim withExtension = Directory.GetFiles(folder, fileName & ".*").FirstOrDefault()
				If withExtension IsNot Nothing Then Return withExtension
			Next
			Return Nothing
		End Function

		Private Sub Record(document As Document, rule As String, source As String, arguments As NameValueMap)
			Dim line = String.Join(vbTab, {Date.Now.ToString("o"), rule, source, document.FullFileName,
				If(arguments Is Nothing, "", String.Join("; ", arguments.Describe()))})
			System.IO.File.AppendAllText(document.FullFileName & ".iLogic.log", line & Environment.NewLine)
		End Sub

	End Class

	Public Class iLogicFileOptions

		Friend Sub New()
		End Sub

		Public Property AddinDirectory As String
		Public Property ExternalRuleDirectories As String()

	End Class

	Public Class iLogicLogControl

		Friend Sub New()
		End Sub

		Public Property Level As Object

	End Class

	Public Class iLogicRule

		Public ReadOnly Property Name As String
		Public ReadOnly Property IsActive As Boolean

		Friend Sub New(name As String, isActive As Boolean)
			Me.Name = name
			Me.IsActive = isActive
		End Sub

		Public Overrides Function ToString() As String
			Return Name
		End Function

	End Class

End Namespace
