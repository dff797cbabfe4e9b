' Configures the AutoCAD pdf export with a pdf attachment type and a PDF plotter configuration.
' The parameterless constructor uses fixed names, the second accepts other names, and both assign
' the same two defaults, so a change must be made in both.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportAutocadPdf
    Inherits JobProcessorExportAutocadPdfDwfBase

#Region "Constructors"

    Public Sub New()
        MyBase.New("Autocad pdf", "Autocad.Create.pdf")
        AttachmentType = AttachmentType.pdf
        PrinterName = "DWG To PDF.pc3"
    End Sub

    Public Sub New(jobProcessorConfigurationName As String, jobName As String)
        MyBase.New(jobProcessorConfigurationName, jobName)
        AttachmentType = AttachmentType.pdf
        PrinterName = "DWG To PDF.pc3"
    End Sub

#End Region

End Class
End Namespace
