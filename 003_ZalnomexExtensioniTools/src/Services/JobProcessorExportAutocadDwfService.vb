Imports Autodesk.AutoCAD.Interop
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models

Namespace Services
    ''' <summary>
    ''' Publishes the drawing's layouts to one DWF or DWFx file, as the configuration's attachment
    ''' type asks.
    ''' </summary>
    Public Class JobProcessorExportAutocadDwfService
        Inherits JobProcessorExportAutocadPdfDwfServiceBase

        Public Overrides Property Type As Integer

        Public Sub New(jobConfiguration As Object, jobData As JobData, autocadDocument As AcadDocument)
            MyBase.New(jobConfiguration, jobData, autocadDocument)
            ' Written as Type= in the target section of the sheet list: 4 is a multi-sheet DWFx,
            ' 1 a multi-sheet DWF.
            Me.Type = If(Me.JobConfiguration.AttachmentType = AttachmentType.dwfx, 4, 1)
        End Sub

    End Class
End Namespace
