Imports System.Xml.Serialization
Imports Zalnomex.Common.Vault.Enums

Namespace Models

	Public Class JobProcessorExportVisioPdf
		Inherits JobProcessorExportWordExcelVisioPdfBase


#Region "Constructor"

		''' <summary>
		''' Initializes a new instance of the <see cref="JobProcessorExportVisioPdf"/> class.
		''' </summary>
		Public Sub New()
			' The base receives the configuration name and queue job name. The attachment type is
			' set to PDF afterwards.
			MyBase.New("Visio pdf", "Visio.Create.pdf")

			AttachmentType = AttachmentType.pdf
		End Sub

#End Region

	End Class

End Namespace
