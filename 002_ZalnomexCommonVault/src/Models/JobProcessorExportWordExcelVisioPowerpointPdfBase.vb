' Shared abstract base for document-to-PDF exports; forwards both names to
' JobProcessorExportFileBase and adds UpdateDocumentAttributes, False unless set.
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public MustInherit Class JobProcessorExportWordExcelVisioPowerpointPdfBase
   Inherits JobProcessorExportFileBase

#Region "Properties"
   Public Property UpdateDocumentAttributes As Boolean
#End Region

#Region "Ctor"
   Public Sub New(ByVal configurationName As String, jobName As String)
      MyBase.New(configurationName, jobName)
   End Sub
#End Region
End Class
End Namespace
