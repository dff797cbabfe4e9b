' Watermark job processor whose display name and job name are fixed PDF strings.
Imports Zalnomex.Common.Models

Namespace Models
Public Class JobProcessorWatermarkPdf
    Inherits JobProcessorWatermarkBase


    Public Sub New()
        MyBase.New("Watermark - pdf", "Watermark.pdf")
    End Sub
End Class
End Namespace
