' Supplies only the translator add-in ID. Options and the export steps come from
' JobProcessorExportInventorXbXtServiceBase.
Imports Zalnomex.Common.Vault.Models
Imports Inventor
Imports Zalnomex.Extension

Namespace Services

  Public Class JobProcessorExportInventorXbService
    Inherits JobProcessorExportInventorXbXtServiceBase

    Public Overrides ReadOnly Property TranslatorAddInId As String
      Get
        Return "{A8F8F8E5-BBAB-4F74-8B1B-AC011251F8AC}"
      End Get
    End Property

    Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document, activeModelStateName As String)
      MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
    End Sub

  End Class
End Namespace
