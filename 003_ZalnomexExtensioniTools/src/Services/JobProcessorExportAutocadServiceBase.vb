' Holds the AutoCAD document that export services act on; the constructor passes configuration and
' job data to the base service and stores the document for subclasses.
Imports Autodesk.AutoCAD.Interop
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace Services
    Public MustInherit Class JobProcessorExportAutocadServiceBase
        Inherits JobProcessorExportServiceBase

        Public Property AutocadDocument As AcadDocument

        Public Sub New(jobConfiguration As Object, jobData As JobData, autocadDocument As AcadDocument)
            MyBase.New(jobConfiguration, jobData)
            Me.AutocadDocument = autocadDocument
        End Sub
    End Class
End Namespace
