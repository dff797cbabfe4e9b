' Stand-in for AutoCAD's COM interop: an open drawing, its system variables and the commands sent to it.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.Interop.Common

Namespace Autodesk.AutoCAD.Interop

	''' <summary>
	''' A drawing opened from a file (see DrawingFile for what is read of it). What the caller sets on it —
	''' variables, page setups, layout devices — is kept while it is open; the drawing file itself is not rewritten.
	''' </summary>
	Public Class AcadDocument

		Private ReadOnly _documents As AcadDocuments
		Private ReadOnly _variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
		Private _activeLayout As AcadLayout

		Friend Sub New(documents As AcadDocuments, fullName As String)
			_documents = documents
			Me.FullName = fullName
			Dim drawing As New DrawingFile(fullName)
			Layouts = New AcadLayouts(drawing)
			' A drawing saved in paper space opens on its first paper layout.
			_activeLayout = If(If(drawing.TileMode = 0, Layouts.FirstPaperLayout, Nothing), Layouts.Model)
		End Sub

		Public ReadOnly Property FullName As String

		Public ReadOnly Property Name As String
			Get
				Return Path.GetFileName(FullName)
			End Get
		End Property

		Public ReadOnly Property Layouts As AcadLayouts
		Public ReadOnly Property PlotConfigurations As New AcadPlotConfigurations

		Public ReadOnly Property ActiveLayout As AcadLayout
			Get
				Return _activeLayout
			End Get
		End Property

		Public ReadOnly Property ActiveSpace As AcActiveSpace
			Get
				Return If(_activeLayout.ModelType, AcActiveSpace.acModelSpace, AcActiveSpace.acPaperSpace)
			End Get
		End Property

#Region "System variables"

		''' <summary>
		''' CTAB switches to the layout of that name; any other variable is kept as given.
		''' </summary>
		Public Sub SetVariable(name As String, value As Object)
			If String.Equals(name, "CTAB", StringComparison.OrdinalIgnoreCase) Then
				Dim layout = Layouts.Find(CStr(value))
				If layout Is Nothing Then Throw New ArgumentException("No layout named " & CStr(value) & ".", NameOf(value))
				_activeLayout = layout
				Return
			End If
			_variables(name) = value
		End Sub

		''' <summary>
		''' CTAB, the extents (EXTMIN, EXTMAX) and the limits (LIMMIN, LIMMAX) are those of the current layout; any
		''' other variable gives what was set, or Nothing.
		''' </summary>
		Public Function GetVariable(name As String) As Object
			Select Case name.ToUpperInvariant()
				Case "CTAB" : Return _activeLayout.Name
				Case "EXTMIN" : Return _activeLayout.ExtentsMin()
				Case "EXTMAX" : Return _activeLayout.ExtentsMax()
				Case "LIMMIN" : Return CType(If(_activeLayout.LimitsMin, _activeLayout.ExtentsMin()).Clone(), Double())
				Case "LIMMAX" : Return CType(If(_activeLayout.LimitsMax, _activeLayout.ExtentsMax()).Clone(), Double())
			End Select
			Dim value As Object = Nothing
			_variables.TryGetValue(name, value)
			Return value
		End Function

#End Region

#Region "Commands"

		''' <summary>
		''' Runs an AutoLISP "(command …)" call: CTAB (switch layout), audit, saveas (DWG, or DXF when the first
		''' option is "dxf") and -publish (a sheet list). AutoCAD reports a failed sent command on its own command
		''' line rather than to the sender, so a command the stand-in doesn't know changes nothing.
		''' </summary>
		Public Sub SendCommand(command As String)
			Dim words = Regex.Matches(command, """((?:[^""\\]|\\.)*)""").Cast(Of Match)().
				Select(Function(m) Regex.Replace(m.Groups(1).Value, "\\(.)", "$1")).ToList()
			If words.Count = 0 Then Return
			Dim options = words.Skip(1).ToList()
			Select Case words(0).TrimStart("_"c, "."c, "-"c).ToUpperInvariant()
				Case "CTAB"
					Dim layout = If(options.Count > 0, Layouts.Find(options(0)), Nothing)
					If layout IsNot Nothing Then _activeLayout = layout
				Case "AUDIT"
					' Nothing to mend: the stand-in only reads the drawing.
				Case "SAVEAS"
					If options.Count > 0 Then SaveAs(options)
				Case "PUBLISH"
					If options.Count > 0 Then Publish(options(0))
			End Select
		End Sub

		''' <summary>
		''' Writes the file named by the last option, with the format's options before it.
		''' </summary>
		Private Sub SaveAs(options As List(Of String))
			Dim format = If(String.Equals(options(0), "dxf", StringComparison.OrdinalIgnoreCase), "DXF", "DWG")
			Dim lines As New List(Of String) From {
				"Source: " & FullName,
				"Options: " & String.Join(" ", options.Take(options.Count - 1))
			}
			For Each layout In Layouts.OrderBy(Function(l) l.TabOrder)
				lines.Add(String.Format("Layout {0} (tab {1}): {2} entities", layout.Name, layout.TabOrder, layout.Entities.Count))
			Next
			OutputFile.WriteText(options.Last(), format & " drawing saved by the AutoCAD stand-in", lines)
		End Sub

		''' <summary>
		''' Plots the sheets of a sheet list (DSD) to its target: a PDF when the target's Type is 6, otherwise a DWF
		''' text body. Each sheet names a drawing, one of its layouts and the page setup to plot it with.
		''' </summary>
		Private Sub Publish(dsdFileFullName As String)
			Dim sheets As New List(Of Dictionary(Of String, String))
			Dim target As Dictionary(Of String, String) = Nothing
			Dim section As Dictionary(Of String, String) = Nothing
			For Each line In File.ReadAllLines(dsdFileFullName, Encoding.Default)
				If line.StartsWith("[") Then
					section = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
					If line.StartsWith("[DWF6Sheet:", StringComparison.OrdinalIgnoreCase) Then
						section("Sheet") = line.Substring("[DWF6Sheet:".Length).TrimEnd("]"c)
						sheets.Add(section)
					ElseIf String.Equals(line, "[Target]", StringComparison.OrdinalIgnoreCase) Then
						target = section
					End If
				ElseIf section IsNot Nothing AndAlso line.Contains("=") Then
					section(line.Substring(0, line.IndexOf("="c))) = line.Substring(line.IndexOf("="c) + 1).Trim(""""c)
				End If
			Next
			If target Is Nothing OrElse String.IsNullOrEmpty(Value(target, "DWF")) Then Return

			Dim lines As New List(Of String) From {"Sheet list: " & dsdFileFullName}
			For Each sheet In sheets
				lines.AddRange(DescribeSheet(sheet))
			Next
			If Value(target, "Type") = "6" Then
				OutputFile.WritePdf(target("DWF"), "Published by the AutoCAD stand-in from " & Name, lines)
			Else
				OutputFile.WriteText(target("DWF"), "DWF (type " & Value(target, "Type") & ") published by the AutoCAD stand-in from " & Name, lines)
			End If
		End Sub

		Private Shared Function Value(section As Dictionary(Of String, String), key As String) As String
			Dim result As String = Nothing
			section.TryGetValue(key, result)
			Return result
		End Function

		Private Function DescribeSheet(sheet As Dictionary(Of String, String)) As IEnumerable(Of String)
			Dim drawingName = Value(sheet, "DWG")
			Dim drawing As AcadDocument = Me
			If Not String.Equals(drawingName, FullName, StringComparison.OrdinalIgnoreCase) Then
				drawing = _documents?.Find(drawingName)
				If drawing Is Nothing Then
					If Not File.Exists(drawingName) Then Return {String.Format("Sheet {0}: drawing {1} not found", sheet("Sheet"), drawingName)}
					drawing = New AcadDocument(Nothing, drawingName)
				End If
			End If

			Dim layout = drawing.Layouts.Find(Value(sheet, "Layout"))
			If layout Is Nothing Then Return {String.Format("Sheet {0}: {1} has no layout {2}", sheet("Sheet"), drawing.Name, Value(sheet, "Layout"))}
			Dim lines As New List(Of String) From {
				String.Format("Sheet {0}: {1}, layout {2}, {3} entities, extents {4} to {5}", sheet("Sheet"), drawing.Name, layout.Name,
							  layout.Entities.Count, Point(layout.ExtentsMin()), Point(layout.ExtentsMax()))
			}
			Dim setup = drawing.PlotConfigurations.Find(Value(sheet, "Setup"))
			If setup Is Nothing Then
				lines.Add(String.Format("  no page setup {0}; layout device {1}, paper {2}", Value(sheet, "Setup"), layout.ConfigName, layout.MediaName))
			Else
				lines.Add(String.Format("  page setup {0}: device {1}, plot style table {2}, area {3}, rotation {4}, paper {5}, scale {6}, centered {7}, plot styles {8}",
										setup.Name, setup.ConfigName, setup.StyleSheet, setup.PlotType, setup.PlotRotation, setup.CanonicalMediaName,
										If(setup.UseStandardScale, setup.StandardScale.ToString(), setup.ScaleNumerator.ToString(CultureInfo.InvariantCulture) & ":" & setup.ScaleDenominator.ToString(CultureInfo.InvariantCulture)),
										setup.CenterPlot, setup.PlotWithPlotStyles))
			End If
			Return lines
		End Function

		Private Shared Function Point(coordinates As Double()) As String
			Return "(" & String.Join(", ", coordinates.Select(Function(c) c.ToString(CultureInfo.InvariantCulture))) & ")"
		End Function

#End Region

		''' <summary>
		''' Nothing is shown here, so there is no view to regenerate.
		''' </summary>
		Public Sub Regen(type As AcRegenType)
		End Sub

		''' <summary>
		''' Closes the drawing. The stand-in keeps its changes in memory only, so the file stays as it was either way.
		''' </summary>
		Public Sub Close(saveChanges As Boolean)
			_documents?.Remove(Me)
		End Sub

	End Class

End Namespace
