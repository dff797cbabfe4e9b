' Holds the file name of a PDF plotter configuration, including its pc3 extension.
Namespace Constants
Public Class ExportAutocadToPdfPrinterNames
    Public Const DwgToPdf As String = "DWG To PDF.pc3"
End Class
End Namespace
