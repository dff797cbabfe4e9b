' PowerPoint-to-PDF job settings; AttachmentType is set to pdf after the base constructor runs, so
' it overrides any base default.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportPowerpointPdf
   Inherits JobProcessorExportWordExcelVisioPowerpointPdfBase
#Region "Ctor"
   Public Sub New()
      MyBase.New("Powerpoint pdf","Powerpoint.Create.pdf")
      AttachmentType = AttachmentType.pdf
   End Sub


#End Region


End Class
End Namespace
