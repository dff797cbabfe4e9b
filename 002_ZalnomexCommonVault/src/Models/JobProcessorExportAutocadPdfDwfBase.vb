' Holds the plot settings shared by the AutoCAD pdf and dwf exports: printer configuration, A3
' landscape and A4 portrait paper names, plot style table, plot area, border-to-paper mappings and
' layout options. The constructor sets defaults for every property here except PrinterName and
' ExcludeModelSpace, and the derived pdf and dwf constructors run afterwards to set PrinterName.
' Each setter ignores an equal value and otherwise stores it and raises NotifyPropertyChanged.
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.Interop.Common

Namespace Models
Public MustInherit Class JobProcessorExportAutocadPdfDwfBase
    Inherits JobProcessorExportAutocadBase

#Region "Constructor"
    Public Sub New(configurationName As String, jobName As String)
        MyBase.New(configurationName, jobName)

        ' Paper sizes are kept as exact text; the A3 entry lists the long side first and the A4
        ' entry the short side, in line with the landscape and portrait property names.
        PaperSizeA3Landscape = "ISO full bleed A3 (420.00 x 297.00 MM)"
        PaperSizeA4Portrait = "ISO full bleed A4 (210.00 x 297.00 MM)"

        ' A plot style table file name stored as text; PlotArea takes an AutoCAD interop
        ' AcPlotType value rather than text.
        PlotStyleTable = "acad.ctb"
        PlotArea = AcPlotType.acExtents

        ' Starts empty, so no border is mapped to a paper size until entries are added.
        BorderToPaperMappings = New ObservableCollection(Of BorderToPaperMapping)

        ' Only PrintAllLayouts gets a True default; ExcludeModelSpace keeps its False field value,
        ' and the two flags are stored independently.
        PrintAllLayouts = True

    End Sub
#End Region

#Region "Properties"

    Private _PrinterName As String
    ''' <summary>
    ''' Left Nothing by this class; the pdf and dwf classes assign their plotter file names after
    ''' this constructor finishes.
    ''' </summary>
    Public Property PrinterName As String
        Get
            Return _PrinterName
        End Get
        Set(value As String)
            If String.Equals(_PrinterName, value, StringComparison.Ordinal) Then Return
            _PrinterName = value
            NotifyPropertyChanged(NameOf(PrinterName))
        End Set
    End Property

    Private _PaperSizeA3Landscape As String
    Public Property PaperSizeA3Landscape As String
        Get
            Return _PaperSizeA3Landscape
        End Get
        Set(value As String)
            If String.Equals(_PaperSizeA3Landscape, value, StringComparison.Ordinal) Then Return
            _PaperSizeA3Landscape = value
            NotifyPropertyChanged(NameOf(PaperSizeA3Landscape))
        End Set
    End Property

    Private _PaperSizeA4Portrait As String
    Public Property PaperSizeA4Portrait As String
        Get
            Return _PaperSizeA4Portrait
        End Get
        Set(value As String)
            If String.Equals(_PaperSizeA4Portrait, value, StringComparison.Ordinal) Then Return
            _PaperSizeA4Portrait = value
            NotifyPropertyChanged(NameOf(PaperSizeA4Portrait))
        End Set
    End Property

    Private _PlotStyleTable As String
    Public Property PlotStyleTable As String
        Get
            Return _PlotStyleTable
        End Get
        Set(value As String)
            If String.Equals(_PlotStyleTable, value, StringComparison.Ordinal) Then Return
            _PlotStyleTable = value
            NotifyPropertyChanged(NameOf(PlotStyleTable))
        End Set
    End Property

    Private _PlotArea As AcPlotType
    Public Property PlotArea As AcPlotType
        Get
            Return _PlotArea
        End Get
        Set(value As AcPlotType)
            ' Enum values are compared directly, so reassigning the current plot type raises no
            ' notification.
            If _PlotArea = value Then Return
            _PlotArea = value
            NotifyPropertyChanged(NameOf(PlotArea))
        End Set
    End Property

    Private _BorderToPaperMappings As ObservableCollection(Of BorderToPaperMapping)
    Public Property BorderToPaperMappings As ObservableCollection(Of BorderToPaperMapping)
        Get
            Return _BorderToPaperMappings
        End Get
        Set(value As ObservableCollection(Of BorderToPaperMapping))
            ' Only assigning a different collection instance notifies; editing the mappings inside
            ' the collection does not.
            If Equals(BorderToPaperMappings, value) Then Return
            _BorderToPaperMappings = value
            NotifyPropertyChanged(NameOf(BorderToPaperMappings))
        End Set
    End Property

    Private _ExcludeModelSpace As Boolean
    Public Property ExcludeModelSpace As Boolean
        Get
            Return _ExcludeModelSpace
        End Get
        Set(value As Boolean)
            If _ExcludeModelSpace = value Then Return
            _ExcludeModelSpace = value
            NotifyPropertyChanged(NameOf(ExcludeModelSpace))
        End Set
    End Property

    Private _PrintAllLayouts As Boolean
    Public Property PrintAllLayouts As Boolean
        Get
            Return _PrintAllLayouts
        End Get
        Set(value As Boolean)
            If _PrintAllLayouts = value Then Return
            _PrintAllLayouts = value
            NotifyPropertyChanged(NameOf(PrintAllLayouts))
        End Set
    End Property

#End Region
End Class
End Namespace
