' Supplies only the translator add-in ID. Options and the export steps come from
' JobProcessorExportInventorXbXtServiceBase.
Imports Zalnomex.Common.Vault.Models
Imports Inventor
Imports Zalnomex.Extension

Namespace Services

  Public Class JobProcessorExportInventorXtService
    Inherits JobProcessorExportInventorXbXtServiceBase

    Public Overrides ReadOnly Property TranslatorAddInId As String
      Get
        Return "{8F9D3571-3CB8-42F7-8AFF-2DB2779C8465}"
      End Get
    End Property

    Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document, activeModelStateName As String)
      MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
    End Sub

  End Class
End Namespace
