' AutoCAD Electrical project PDF export job. Both constructors set the attachment type to pdf and
' the printer to the DWG To PDF plotter configuration. The parameterless one also supplies a fixed
' display name and job name.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
    Public Class JobProcessorExportAutocadElectricalProjectPdf
        Inherits JobProcessorExportAutocadPdfDwfBase

        Public Sub New()
            MyBase.New("Autocad electrical project pdf", "Autocad.Create.ElectricalProject.pdf")
            AttachmentType = AttachmentType.pdf
            PrinterName = "DWG To PDF.pc3"
        End Sub

        Public Sub New(ByVal jobProcessorConfigurationName As String, ByVal jobName As String)
            MyBase.New(jobProcessorConfigurationName, jobName)
            AttachmentType = AttachmentType.pdf
            PrinterName = "DWG To PDF.pc3"
        End Sub
    End Class
End Namespace
