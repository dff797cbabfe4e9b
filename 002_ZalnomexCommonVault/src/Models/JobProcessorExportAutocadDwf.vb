' Configures the AutoCAD dwf export: the base constructors run first, then this one sets the dwfx
' attachment type and a DWFx plotter configuration file name.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportAutocadDwf
    Inherits JobProcessorExportAutocadPdfDwfBase

#Region "Constructor"
    Public Sub New()
        MyBase.New("Autocad dwf", "Autocad.Create.dwf")
        AttachmentType = AttachmentType.dwfx
        PrinterName = "DWFx ePlot (XPS Compatible).pc3"
    End Sub
#End Region
End Class
End Namespace
