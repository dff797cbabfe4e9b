' Exports an open AutoCAD drawing to a file by building one page setup per layout and running
' AutoCAD's publish command on a generated DSD file. SaveCopy chooses the layouts, creates a setup
' named DwgToPdfSetup_ plus the layout name for each one, and calls SetScaleAndPaperSize to pick
' the paper, rotation, style table and scale. It then sorts the layouts into tab order, drops the
' excluded ones, and has CreateDSDFile write the sheet list. LayoutsToPlot and LayoutsToExclude
' carry state between these steps and are cleared at the start of each SaveCopy. The Type value
' that a derived class supplies becomes the DSD target type.
Imports System.IO
Imports System.Text
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace Services
    Public MustInherit Class JobProcessorExportAutocadPdfDwfServiceBase
        Inherits JobProcessorExportAutocadServiceBase

        ''' <summary>
        ''' Holds layout names as strings, not layout objects: layouts whose extents are unset, plus
        ''' "Model" when model space is excluded.
        ''' </summary>
        Public Property LayoutsToExclude As New Collection
        ''' <summary>
        ''' Rebuilt on every SaveCopy call; after SaveCopy it holds only the plotted layouts, in tab
        ''' order, which is the order CreateDSDFile writes them.
        ''' </summary>
        Public Property LayoutsToPlot As New List(Of AcadLayout)
        Public Property ActiveLayout As AcadLayout

        ''' <summary>
        ''' Written into the DSD file's Target section as the Type= line.
        ''' </summary>
        Public MustOverride Property Type As Integer

        ''' <summary>
        ''' Casts the base configuration, so a configuration object of any other type fails on first
        ''' access.
        ''' </summary>
        Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportAutocadPdfDwfBase
            Get
                Return CType(MyBase.JobConfiguration, JobProcessorExportAutocadPdfDwfBase)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData, autocadDocument As AcadDocument)
            MyBase.New(jobConfiguration, jobData, autocadDocument)
        End Sub

        Public Overrides Sub SaveCopy()

            'Initialize
            LayoutsToExclude.Clear()
            LayoutsToPlot.Clear()

            'If PrintAllLayouts is selected, plot all the tabs/layouts
            If JobConfiguration.PrintAllLayouts Then
                For Each l As AcadLayout In AutocadDocument.Layouts
                    LayoutsToPlot.Add(l)
                Next
            Else
                LayoutsToPlot.Add(AutocadDocument.ActiveLayout)
            End If

            'Set PlotConfigName to None
            For Each l As AcadLayout In AutocadDocument.Layouts
                ' Every layout's ConfigName is reset before all named plot configurations are
                ' deleted and recreated per layout below.
                l.ConfigName = "None"
            Next

            'Delete custom plot configuration
            For Each pc As AcadPlotConfiguration In AutocadDocument.PlotConfigurations
                ' Removing all existing page setups means the Add call below never meets a setup
                ' name that already exists.
                pc.Delete()
            Next

            'Create an individual plot configuration for each layout
            For Each l As AcadLayout In LayoutsToPlot
                ' Switching the current tab with CTAB makes the EXTMAX, EXTMIN, LIMMAX, LIMMIN and
                ' ActiveSpace reads below refer to this layout; the pause gives AutoCAD time to
                ' run the sent command first.
                AutocadDocument.SendCommand("(command ""CTAB"" """ & l.Name & """)" + vbCr)
                ProcessService.DoEvents(1)

                'If the extents of the layout is not set don't plot this layout
                If AutocadDocument.GetVariable("EXTMAX")(0).ToString = "-1E+20" Then
                    ' Excluded layouts stay in LayoutsToPlot for now and are filtered out after
                    ' sorting.
                    LayoutsToExclude.Add(l.Name)
                    Continue For
                End If

                ' The second argument marks the setup as a model-space setup only when this layout
                ' is model space. The name must match the Setup= line that CreateDSDFile writes.
                Dim oPlotConfig = AutocadDocument.PlotConfigurations.Add("DwgToPdfSetup_" & l.Name, AutocadDocument.ActiveSpace = AcActiveSpace.acModelSpace)
                Dim maxExtents As Double() = CType(AutocadDocument.GetVariable("EXTMAX"), Double())
                Dim minExtents As Double() = CType(AutocadDocument.GetVariable("EXTMIN"), Double())

                Dim maxLimits As Double() = CType(AutocadDocument.GetVariable("LIMMAX"), Double())
                Dim minLimits As Double() = CType(AutocadDocument.GetVariable("LIMMIN"), Double())

                oPlotConfig.ConfigName = JobConfiguration.PrinterName

                Try
                    Try
                        oPlotConfig.StyleSheet = JobConfiguration.PlotStyleTable
                        ' A PlotStyle job parameter overrides the configured table. If either
                        ' assignment throws, the inner Catch retries with the configured table's
                        ' bare file name plus ".stb", even when it was the parameter value that
                        ' failed. The outer Catch is reached only if that retry also fails.
                        If JobData.Job.Params.Any(Function(p) p.Key = "PlotStyle") Then
                            oPlotConfig.StyleSheet = JobData.Job.Params.Item("PlotStyle")
                        End If
                    Catch ex As Exception
                        oPlotConfig.StyleSheet = Path.GetFileNameWithoutExtension(JobConfiguration.PlotStyleTable) & ".stb"
                    End Try
                Catch ex As Exception
                    Throw New Exception("Failed set Plot Style table: " + JobConfiguration.PlotStyleTable)
                End Try

                ' For any PlotArea other than extents or limits, the setup keeps its default plot
                ' type and rotation, and SetScaleAndPaperSize is not called.
                Select Case JobConfiguration.PlotArea
                    Case AcPlotType.acExtents
                        oPlotConfig.PlotType = AcPlotType.acExtents
                        'Based on the shape of the model found in model area set the plot rotation     
                        If maxExtents(0) - minExtents(0) > maxExtents(1) - minExtents(1) Then
                            oPlotConfig.PlotRotation = AcPlotRotation.ac180degrees
                            SetScaleAndPaperSize(AutocadDocument, l, oPlotConfig, JobConfiguration.BorderToPaperMappings, JobConfiguration.PaperSizeA3Landscape)
                        Else
                            oPlotConfig.PlotRotation = AcPlotRotation.ac0degrees
                            SetScaleAndPaperSize(AutocadDocument, l, oPlotConfig, JobConfiguration.BorderToPaperMappings, JobConfiguration.PaperSizeA4Portrait)
                        End If
                    Case AcPlotType.acLimits
                        If AutocadDocument.ActiveSpace = AcActiveSpace.acModelSpace Then
                            oPlotConfig.PlotType = AcPlotType.acLimits
                            'Based on the shape of the model found in model area set the plot rotation 
                            If maxLimits(0) - minLimits(0) > maxLimits(1) - minLimits(1) Then
                                oPlotConfig.PlotRotation = AcPlotRotation.ac180degrees
                                SetScaleAndPaperSize(AutocadDocument, l, oPlotConfig, JobConfiguration.BorderToPaperMappings, JobConfiguration.PaperSizeA3Landscape)
                            Else
                                oPlotConfig.PlotRotation = AcPlotRotation.ac0degrees
                                SetScaleAndPaperSize(AutocadDocument, l, oPlotConfig, JobConfiguration.BorderToPaperMappings, JobConfiguration.PaperSizeA4Portrait)
                            End If
                        Else
                            ' Limits apply only in model space, so a paper-space layout asked to
                            ' plot its limits is plotted by its extents instead.
                            oPlotConfig.PlotType = AcPlotType.acExtents
                            'Based on the shape of the model found in paperspace set the plot rotation if plot area is LIMMIN/LIMMAX.
                            If maxExtents(0) - minExtents(0) > maxExtents(1) - minExtents(1) Then
                                oPlotConfig.PlotRotation = AcPlotRotation.ac180degrees
                                SetScaleAndPaperSize(AutocadDocument, l, oPlotConfig, JobConfiguration.BorderToPaperMappings, JobConfiguration.PaperSizeA3Landscape)
                            Else
                                oPlotConfig.PlotRotation = AcPlotRotation.ac0degrees
                                SetScaleAndPaperSize(AutocadDocument, l, oPlotConfig, JobConfiguration.BorderToPaperMappings, JobConfiguration.PaperSizeA4Portrait)
                            End If
                        End If
                End Select
            Next

            'If plot modelspace is disabled remove that from the selected tabs/layouts
            If JobConfiguration.ExcludeModelSpace Then
                RemoveModelspace()
            End If

            'Sort the layout's into tab order
            Dim orderedLayoutsToPlot = New List(Of AcadLayout)
            ' Keyed by TabOrder so that enumerating the dictionary yields the layouts in ascending
            ' tab order. Layouts are matched by name, not by object reference.
            Dim sldLayoutsToPlot As New SortedDictionary(Of Integer, AcadLayout)
            For Each Layout As AcadLayout In AutocadDocument.Layouts
                If LayoutsToPlot.Any(Function(l) l.Name = Layout.Name) Then
                    sldLayoutsToPlot.Add(Layout.TabOrder, Layout)
                End If
            Next
            For Each kvp In sldLayoutsToPlot
                orderedLayoutsToPlot.Add(kvp.Value)
            Next
            LayoutsToPlot.Clear()

            'Finally populate the list with layout's to plot and exclude the layout that has no extents set
            For Each l In orderedLayoutsToPlot
                ' Exact, case-sensitive name match against the exclusion list.
                For Each i As String In LayoutsToExclude
                    If l.Name = i Then GoTo SKIP
                Next
                LayoutsToPlot.Add(l)
SKIP:
            Next

            ' Reached when every selected layout had unset extents or was model space with model
            ' space excluded.
            If (LayoutsToPlot.Count = 0) Then
                Throw New Exception("No layout's to plot")
            End If

            ' The DSD file sits next to the target and keeps its full file name plus ".dsd", so
            ' out\a.pdf becomes out\a.pdf.dsd.
            Dim dsdFileFullName = Path.Combine(Path.GetDirectoryName(TargetFileFullName), Path.GetFileName(TargetFileFullName) & ".dsd")
            CreateDSDFile(dsdFileFullName)

            'Set FILEDIA to 0 to suppress file navigation dialog boxes.
            AutocadDocument.SetVariable("FILEDIA", 0)

            'Set the PROXYNOTICE system variable to 0 to prevent warning messages for any drawings containing proxy objects.
            AutocadDocument.SetVariable("PROXYNOTICE", 0)

            'Use the EXPERT system variable (only when you set SDI to 1) to bypass certain dialog boxes and messages that require a user response. Valid values range from 0 through 5.
            AutocadDocument.SetVariable("EXPERT", 5)

            AutocadDocument.SetVariable("DWGCHECK", 2)

            'Set the BACKGROUNDPLOT system variable to 0 to disable background plotting in AutoCAD 2005 and later. Setting BACKGROUNDPLOT to 0 allows the –PLOT command to process in the foreground.
            AutocadDocument.SetVariable("BACKGROUNDPLOT", 0)

            'Set the PUBLISHCOLLATE system variable to 1 to collate sheets in the plot job. If you set PUBLISHCOLLATE to 0, the sheets in the plot job will be sorted by sheet.
            AutocadDocument.SetVariable("PUBLISHCOLLATE", 1)

            'Automatically fixes any errors during the audit.
            AutocadDocument.SendCommand("(command ""_audit"" ""y"")" + vbCr)

            'SEND THE -publish COMMAND INSTEAD OF THE PLOT COMMAND
            AutocadDocument.SendCommand("(command ""-publish"" """ & dsdFileFullName.Replace("\", "/") & """)" + vbCr)
            ' The publish command above receives the DSD path with its backslashes turned into
            ' forward slashes, because a backslash inside an AutoLISP string starts an escape.
            ' This pause lets AutoCAD process the queued audit and publish commands before
            ' SaveCopy returns.
            ProcessService.DoEvents(1)
        End Sub

        ''' <summary>
        ''' Model space is removed in two places: its name goes into the exclusion list, and a
        ''' case-insensitive match removes it from LayoutsToPlot.
        ''' </summary>
        Private Sub RemoveModelspace()

            If Not LayoutsToExclude.Contains("Model") Then
                LayoutsToExclude.Add(Item:="Model")
            End If

            If LayoutsToPlot.Any(Function(l) l.Name.ToUpper() = "MODEL") Then
                For Each Layout As AcadLayout In LayoutsToPlot
                    If Layout.Name.ToUpper() = "MODEL" Then
                        ' Exit For right after Remove stops the loop before it enumerates the list
                        ' it just changed.
                        LayoutsToPlot.Remove(Layout)
                        Exit For
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Scans the layout's block for the first block reference whose name matches a border
        ''' mapping. A match overrides the paper name, rotation and style table and sets a custom
        ''' scale derived from the block's X scale. With no match, the paper passed in is kept and
        ''' the plot is scaled to fit. In both cases the paper is chosen by name prefix and the plot
        ''' is centred with plot styles on.
        ''' </summary>
        Public Sub SetScaleAndPaperSize(ByRef oDoc As AcadDocument, ByRef Layout As AcadLayout, ByRef oPlotConfig As AcadPlotConfiguration, ByRef BorderToPaperMappings As System.Collections.ObjectModel.ObservableCollection(Of BorderToPaperMapping), Optional currPaperSize As String = Nothing)
            Dim assignedBorder As Boolean = False
            Dim blockRef As AcadBlockReference = Nothing
            If BorderToPaperMappings.Count <> 0 Then
                ' The outer loop stops at the first entity whose block name has a mapping.
                ' blockRef may still point to an unmatched reference afterwards, but it is only
                ' read when assignedBorder is True.
                For Each el As AcadEntity In Layout.Block
                    If TypeOf el Is AcadBlockReference Then
                        blockRef = CType(el, AcadBlockReference)
                        For Each border As BorderToPaperMapping In BorderToPaperMappings
                            If border.BorderName = blockRef.Name Then
                                assignedBorder = True
                                currPaperSize = border.PaperName
                                Select Case border.PlotRotation
                                    Case PlotRotation.ac0degrees
                                        oPlotConfig.PlotRotation = AcPlotRotation.ac0degrees
                                    Case PlotRotation.ac90degrees
                                        oPlotConfig.PlotRotation = AcPlotRotation.ac90degrees
                                    Case PlotRotation.ac180degrees
                                        oPlotConfig.PlotRotation = AcPlotRotation.ac180degrees
                                    Case PlotRotation.ac270degrees
                                        oPlotConfig.PlotRotation = AcPlotRotation.ac270degrees
                                End Select
                                ' Same fallback as in SaveCopy: retry with the file name plus
                                ' ".stb", and throw only if that also fails.
                                Try
                                    Try
                                        oPlotConfig.StyleSheet = border.PlotStyleTable
                                    Catch ex As System.Exception
                                        oPlotConfig.StyleSheet = Path.GetFileNameWithoutExtension(border.PlotStyleTable) & ".stb"
                                    End Try
                                Catch ex As Exception
                                    Throw New Exception("Failed set plot style table: " + border.PlotStyleTable)
                                End Try
                                Exit For
                            End If
                        Next
                    End If
                    If assignedBorder Then
                        Exit For
                    End If
                Next
            End If

            SetPaperSizeByName(currPaperSize, Layout, oPlotConfig)

            If assignedBorder Then
                ' Example: a border inserted at X scale 50 gives a custom scale of 1 to 50, and
                ' 0.5 gives 2 to 1. A mirrored insertion at -50 gives the same result as 50,
                ' because GetPlotScale drops the sign.
                oPlotConfig.SetCustomScale(GetPlotScale(blockRef.XScaleFactor)(0), GetPlotScale(blockRef.XScaleFactor)(1))
                oPlotConfig.UseStandardScale = False
                oDoc.Regen(AcRegenType.acActiveViewport)
            Else
                oPlotConfig.StandardScale = AcPlotScale.acScaleToFit
            End If
            oPlotConfig.PlotWithPlotStyles = True
            oPlotConfig.CenterPlot = True

        End Sub

        ''' <summary>
        ''' Returns a two-element array of plotted units and drawing units, with one side always 1.
        ''' Scales of 1 or more go on the drawing side, and smaller scales are inverted onto the
        ''' plotted side.
        ''' </summary>
        Private Function GetPlotScale(XScaleFactor As Double) As Double()
            Dim ret As Double() = New Double(1) {}
            XScaleFactor = Math.Abs(XScaleFactor)
            If XScaleFactor >= 1 Then
                ret(0) = 1
                ret(1) = XScaleFactor
            Else
                ret(0) = 1 / XScaleFactor
                ret(1) = 1
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Picks the first canonical media whose localized name starts with PaperSizeName, ignoring
        ''' case, since InStr returns 1 only for a prefix match. If nothing matches, the setup's
        ''' media stays unchanged.
        ''' </summary>
        Private Sub SetPaperSizeByName(PaperSizeName As String, ByRef Layout As AcadLayout, ByRef oPlotConfig As AcadPlotConfiguration)
            For Each media As String In Layout.GetCanonicalMediaNames()
                Dim mediaName = Layout.GetLocaleMediaName(media)
                If InStr(1, mediaName, PaperSizeName, CompareMethod.Text) = 1 Then
                    oPlotConfig.CanonicalMediaName = media
                    Return
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes an INI-style publish list: a version header, one sheet section per non-excluded
        ''' layout in LayoutsToPlot order, and a Target section whose DWF= line is the output file.
        ''' It returns True once the file is closed, and rethrows any write error.
        ''' </summary>
        Public Function CreateDSDFile(dsdFileFullName As String) As Boolean
            Dim writer = New StreamWriter(dsdFileFullName, False, Encoding.Default)
            Try
                With writer
                    .WriteLine("[DWF6Version]")
                    .WriteLine("Ver=1")

                    For Each Layout As AcadLayout In LayoutsToPlot
                        For Each l As String In LayoutsToExclude
                            If Layout.Name = l Then GoTo SKIP
                        Next
                        ' The sheet name is the drawing's file name without extension, a dash,
                        ' then the layout name.
                        .WriteLine("[DWF6Sheet:" & Path.GetFileNameWithoutExtension(AutocadDocument.Name) & "-" & Layout.Name & "]")
                        .WriteLine("DWG=""" & AutocadDocument.FullName & """")
                        .WriteLine("Layout=" & Layout.Name)
                        ' Refers to the page setup that SaveCopy created for this layout.
                        .WriteLine("Setup=DwgToPdfSetup_" & Layout.Name)
SKIP:
                    Next

                    .WriteLine("[Target]")
                    ' Type comes from the derived class.
                    .WriteLine(String.Format("Type={0}", Type))
                    .WriteLine("DWF=""" & (Me.TargetFileFullName & """"))
                    .WriteLine("OUT=")
                    .WriteLine("PWD=")
                    .Close()
                End With
                writer.Close()
                Return True
            Catch ex As System.Exception
                Throw ex
            Finally
                If (writer IsNot Nothing) Then
                    writer = Nothing
                End If
            End Try
            Return False
        End Function
    End Class

    Public Class JobProcessorExportAutocadPdfService
        Inherits JobProcessorExportAutocadPdfDwfServiceBase

        Public Overrides Property Type As Integer

        Public Sub New(jobConfiguration As Object, jobData As JobData, autocadDocument As AcadDocument)
            MyBase.New(jobConfiguration, jobData, autocadDocument)
            ' The Type value 6 ends up in the DSD Target section that CreateDSDFile writes.
            Me.Type = 6
        End Sub

    End Class
End Namespace
