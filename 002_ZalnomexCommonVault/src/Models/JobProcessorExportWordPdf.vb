' Configures the Word-to-PDF export job, attached as a pdf by default.
Imports System
Imports System.Xml.Serialization
Imports Zalnomex.Common.Vault.Enums

Namespace Models

	Public Class JobProcessorExportWordPdf
		Inherits JobProcessorExportWordExcelVisioPdfBase


#Region "Constructor"

		Public Sub New()
			MyBase.New("Word pdf", "Word.Create.pdf")

			AttachmentType = AttachmentType.pdf
		End Sub

		''' <summary>
		''' This overload does not set AttachmentType, so the value comes only from the base
		''' constructors.
		''' </summary>
		Public Sub New(ByVal configurationName As String, ByVal jobName As String)
			MyBase.New(configurationName, jobName)
		End Sub

#End Region

	End Class

End Namespace
