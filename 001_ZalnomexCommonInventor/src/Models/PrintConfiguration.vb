' Holds a named set of print options: printer, paper size, orientation, colour mode, scale mode
' and range, plus flags for black output, line weights and rotation. The parameterless constructor
' keeps the defaults. The other constructor sets seven values and leaves the name, line weight and
' rotation flags and the paper source at their defaults.
Imports Inventor
Imports System
Namespace Models
    Public Class PrintConfiguration
        Public Property ConfigurationName() As String = String.Empty
        ''' <summary>
        ''' There is no default, so Printer stays Nothing unless it is set.
        ''' </summary>
        Public Property Printer() As String
        ''' <summary>
        ''' The defaults are raw numbers cast straight to Inventor enum values.
        ''' </summary>
        Public Property PaperSize() As PaperSizeEnum = CType(14340, PaperSizeEnum)
        Public Property Orientation() As PrintOrientationEnum = CType(13570, PrintOrientationEnum)
        Public Property ColorMode() As PrintColorModeEnum = CType(13315, PrintColorModeEnum)
        Public Property ScaleMode() As PrintScaleModeEnum = CType(13826, PrintScaleModeEnum)
        Public Property PrintRange() As PrintRangeEnum = CType(14081, PrintRangeEnum)
        Public Property AllColorsAsBlack() As Boolean = False
        Public Property RemoveLineWeights() As Boolean = False
        Public Property Rotate90Degrees() As Boolean = False
        ''' <summary>
        ''' The default is -1 unless a caller sets a paper source.
        ''' </summary>
        Public Property PaperSource() As Integer = -1

        Public Sub New()
        End Sub

        Public Sub New(ByVal printerName As String, ByVal sheetPaperSize As PaperSizeEnum, ByVal printOrientation As PrintOrientationEnum, ByVal printColorMode As PrintColorModeEnum, ByVal printScaleMode As PrintScaleModeEnum, ByVal printRangeEnum As PrintRangeEnum, ByVal allBlack As Boolean)
            Me.Printer = printerName
            Me.PaperSize = sheetPaperSize
            Me.Orientation = printOrientation
            Me.ColorMode = printColorMode
            Me.ScaleMode = printScaleMode
            Me.PrintRange = printRangeEnum
            Me.AllColorsAsBlack = allBlack
        End Sub
    End Class
End Namespace
