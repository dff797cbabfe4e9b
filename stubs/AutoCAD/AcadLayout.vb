' Stand-in for AutoCAD's COM interop: a drawing's layouts, their entities and its named page setups.
Imports Autodesk.AutoCAD.Interop.Common

Namespace Autodesk.AutoCAD.Interop

	''' <summary>
	''' The layouts of a drawing: "Model" and the paper layouts the drawing file names, each holding the entities
	''' drawn on it.
	''' </summary>
	Public Class AcadLayouts
		Implements IEnumerable(Of AcadLayout)

		Private ReadOnly _layouts As New List(Of AcadLayout)

		Friend Sub New(drawing As DrawingFile)
			Dim modelRecord = drawing.Layouts.FirstOrDefault(Function(l) IsModel(l.Name))
			_layouts.Add(New AcadLayout(Me, "Model", 0, True, modelRecord?.ConfigName, modelRecord?.MediaName))
			For Each record In drawing.Layouts.Where(Function(l) Not IsModel(l.Name))
				_layouts.Add(New AcadLayout(Me, record.Name, record.TabOrder, False, record.ConfigName, record.MediaName))
			Next

			For Each record In drawing.Entities
				Dim layout As AcadLayout = Nothing
				If record.Layout IsNot Nothing Then
					layout = Find(record.Layout)
					If layout Is Nothing Then
						layout = New AcadLayout(Me, record.Layout, _layouts.Max(Function(l) l.TabOrder) + 1, False, Nothing, Nothing)
						_layouts.Add(layout)
					End If
				ElseIf record.PaperSpace Then
					layout = FirstPaperLayout
				End If
				If layout Is Nothing Then layout = Model
				layout.Entities.Add(If(record.Type = "INSERT",
									   New AcadBlockReference(record.Points, record.BlockName, record.XScale),
									   New AcadEntity(record.Points)))
			Next

			' The header keeps the limits of model space and of paper space.
			For Each layout In _layouts
				Dim prefix = If(layout.ModelType, "LIM", "PLIM")
				If drawing.Header.ContainsKey(prefix & "MIN") AndAlso drawing.Header.ContainsKey(prefix & "MAX") Then
					layout.LimitsMin = drawing.Header(prefix & "MIN")
					layout.LimitsMax = drawing.Header(prefix & "MAX")
				End If
			Next
		End Sub

		Private Shared Function IsModel(name As String) As Boolean
			Return String.Equals(name, "Model", StringComparison.OrdinalIgnoreCase)
		End Function

		Friend ReadOnly Property Model As AcadLayout
			Get
				Return _layouts(0)
			End Get
		End Property

		Friend ReadOnly Property FirstPaperLayout As AcadLayout
			Get
				Return _layouts.Where(Function(l) Not l.ModelType).OrderBy(Function(l) l.TabOrder).FirstOrDefault()
			End Get
		End Property

		Friend Function Find(name As String) As AcadLayout
			Return _layouts.FirstOrDefault(Function(l) String.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase))
		End Function

		''' <summary>
		''' The page media the drawing's layouts use: the stand-in's plot device offers these.
		''' </summary>
		Friend ReadOnly Property MediaNames As String()
			Get
				Return _layouts.Select(Function(l) l.MediaName).Where(Function(m) Not String.IsNullOrEmpty(m)).Distinct().ToArray()
			End Get
		End Property

		Public Function GetEnumerator() As IEnumerator(Of AcadLayout) Implements IEnumerable(Of AcadLayout).GetEnumerator
			Return _layouts.ToList().GetEnumerator()
		End Function

		Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function

	End Class

	Public Class AcadLayout

		Private ReadOnly _layouts As AcadLayouts

		Friend Sub New(layouts As AcadLayouts, name As String, tabOrder As Integer, modelType As Boolean, configName As String, mediaName As String)
			_layouts = layouts
			Me.Name = name
			Me.TabOrder = tabOrder
			Me.ModelType = modelType
			Me.ConfigName = configName
			Me.MediaName = mediaName
		End Sub

		Public ReadOnly Property Name As String
		Public ReadOnly Property TabOrder As Integer
		''' <summary>Plot device of the layout.</summary>
		Public Property ConfigName As String
		Friend ReadOnly Property ModelType As Boolean
		''' <summary>Canonical name of the layout's page media.</summary>
		Friend ReadOnly Property MediaName As String
		Friend ReadOnly Property Entities As New List(Of AcadEntity)
		Friend Property LimitsMin As Double()
		Friend Property LimitsMax As Double()

		''' <summary>
		''' The entities drawn on the layout.
		''' </summary>
		Public ReadOnly Property Block As IEnumerable(Of AcadEntity)
			Get
				Return Entities.AsReadOnly()
			End Get
		End Property

		Public Function GetCanonicalMediaNames() As String()
			Return _layouts.MediaNames
		End Function

		''' <summary>
		''' The displayed name of a canonical media name, which writes its spaces as underscores.
		''' </summary>
		Public Function GetLocaleMediaName(name As String) As String
			Return name.Replace("_"c, " "c)
		End Function

		''' <summary>
		''' Lower-left corner of everything drawn on the layout; 1E+20 in each coordinate when nothing is drawn.
		''' </summary>
		Friend Function ExtentsMin() As Double()
			Dim points = Entities.SelectMany(Function(e) e.Points).ToList()
			Return Enumerable.Range(0, 3).Select(Function(i) If(points.Count = 0, 1.0E+20, points.Min(Function(p) p(i)))).ToArray()
		End Function

		''' <summary>
		''' Upper-right corner of everything drawn on the layout; -1E+20 in each coordinate when nothing is drawn.
		''' </summary>
		Friend Function ExtentsMax() As Double()
			Dim points = Entities.SelectMany(Function(e) e.Points).ToList()
			Return Enumerable.Range(0, 3).Select(Function(i) If(points.Count = 0, -1.0E+20, points.Max(Function(p) p(i)))).ToArray()
		End Function

	End Class

	Public Class AcadEntity

		Friend Sub New(points As IEnumerable(Of Double()))
			Me.Points = points.ToList()
		End Sub

		Friend ReadOnly Property Points As List(Of Double())

	End Class

	Public Class AcadBlockReference
		Inherits AcadEntity

		Friend Sub New(points As IEnumerable(Of Double()), name As String, xScaleFactor As Double)
			MyBase.New(points)
			Me.Name = name
			Me.XScaleFactor = xScaleFactor
		End Sub

		Public ReadOnly Property Name As String
		Public ReadOnly Property XScaleFactor As Double

	End Class

	''' <summary>
	''' The named page setups of a drawing. Enumerating gives a snapshot, so a setup may be deleted while the
	''' caller walks the list.
	''' </summary>
	Public Class AcadPlotConfigurations
		Implements IEnumerable(Of AcadPlotConfiguration)

		Private ReadOnly _configurations As New List(Of AcadPlotConfiguration)

		''' <summary>
		''' Adds a page setup, or gives the one of that name the drawing already has.
		''' </summary>
		Public Function Add(name As String, modelType As Boolean) As AcadPlotConfiguration
			Dim configuration = Find(name)
			If configuration Is Nothing Then
				configuration = New AcadPlotConfiguration(Me, name, modelType)
				_configurations.Add(configuration)
			End If
			Return configuration
		End Function

		Friend Function Find(name As String) As AcadPlotConfiguration
			Return _configurations.FirstOrDefault(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
		End Function

		Friend Sub Remove(configuration As AcadPlotConfiguration)
			_configurations.Remove(configuration)
		End Sub

		Public Function GetEnumerator() As IEnumerator(Of AcadPlotConfiguration) Implements IEnumerable(Of AcadPlotConfiguration).GetEnumerator
			Return _configurations.ToList().GetEnumerator()
		End Function

		Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function

	End Class

	''' <summary>
	''' A named page setup: what a publish of a sheet that names it plots with.
	''' </summary>
	Public Class AcadPlotConfiguration

		Private ReadOnly _owner As AcadPlotConfigurations

		Friend Sub New(owner As AcadPlotConfigurations, name As String, modelType As Boolean)
			_owner = owner
			Me.Name = name
			Me.ModelType = modelType
		End Sub

		Public ReadOnly Property Name As String
		Friend ReadOnly Property ModelType As Boolean
		Public Property ConfigName As String
		Public Property StyleSheet As String
		Public Property PlotType As AcPlotType
		Public Property PlotRotation As AcPlotRotation
		Public Property CanonicalMediaName As String
		Public Property UseStandardScale As Boolean = True
		Public Property StandardScale As AcPlotScale
		Public Property PlotWithPlotStyles As Boolean
		Public Property CenterPlot As Boolean
		Friend Property ScaleNumerator As Double = 1
		Friend Property ScaleDenominator As Double = 1

		''' <summary>
		''' Paper units to drawing units, e.g. 1 and 50 for 1:50.
		''' </summary>
		Public Sub SetCustomScale(numerator As Double, denominator As Double)
			ScaleNumerator = numerator
			ScaleDenominator = denominator
		End Sub

		Public Sub Delete()
			_owner.Remove(Me)
		End Sub

	End Class

End Namespace
