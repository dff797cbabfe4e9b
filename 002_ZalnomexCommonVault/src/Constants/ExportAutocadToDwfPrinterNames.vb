' Holds the file name of a DWFx plotter configuration, including its pc3 extension.
Namespace Constants
Public Class ExportAutocadToDwfPrinterNames
    Public Const DWFxePlotXPSCompatible As String = "DWFx ePlot (XPS Compatible).pc3"
End Class
End Namespace
