' Exports a workbook from the job's work folder to PDF through Excel automation. When
' UpdateDocumentAttributes is on, SaveCopy first checks the file out and has UpdateExcelDocument
' open and re-save it in the same Excel instance. It then checks the file back in and reopens it
' for export. The export covers the active sheet, a named group of sheets or the whole workbook.
' ProcessService.KillExcel runs in the Finally block on success and failure alike.
Imports System.IO
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Zalnomex.Common
Imports Zalnomex.Common.Services
Imports System.Reflection
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace Services

	Public Class JobProcessorExportExcelPdfService
		Inherits JobProcessorExportServiceBase

#Region "Properties"

		''' <summary>
		''' DirectCast throws InvalidCastException when the constructor received a configuration of
		''' another type.
		''' </summary>
		Public Shadows ReadOnly Property JobConfiguration() As JobProcessorExportExcelPdf
			Get
				Return DirectCast(MyBase.JobConfiguration, JobProcessorExportExcelPdf)
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New(ByVal jobConfiguration As Object, ByVal jobData As JobData)
			MyBase.New(jobConfiguration, jobData)
		End Sub

#End Region

#Region "Methods"

		Public Overrides Sub SaveCopy()
			Dim fileCheckedOutByJob As Boolean = False
			Try
				Dim oExcelApp As Microsoft.Office.Interop.Excel.Application

				oExcelApp = New Microsoft.Office.Interop.Excel.Application

				oExcelApp.Visible = True

				Dim oExcelDocument As Microsoft.Office.Interop.Excel.Workbook

				If (JobConfiguration.UpdateDocumentAttributes = True) Then
					JobData.CheckOutFile(True)
					' Set after checkout and cleared after check-in, so the Catch undoes only a
					' checkout that is still open; an export failure after check-in leaves the
					' checked-in file as it is.
					fileCheckedOutByJob = True
					UpdateExcelDocument(JobData.EntityWorkFolderFullName, oExcelApp)
					JobData.CheckInFile("Property fields updated")
					fileCheckedOutByJob = False
					oExcelDocument = oExcelApp.Workbooks.Open(JobData.EntityWorkFolderFullName)
				Else
					oExcelDocument = oExcelApp.Workbooks.Open(JobData.EntityWorkFolderFullName)
				End If

				Dim xlFixFormat As Microsoft.Office.Interop.Excel.XlFixedFormatType = Microsoft.Office.Interop.Excel.XlFixedFormatType.xlTypePDF
				Dim xlFixQuality As Microsoft.Office.Interop.Excel.XlFixedFormatQuality = Microsoft.Office.Interop.Excel.XlFixedFormatQuality.xlQualityStandard
				' False keeps the workbook's print areas; the page bounds stay Type.Missing,
				' meaning all pages, unless ExportSpecifiedPages supplies them.
				Dim ibIgnorePrintAreas = False
				Dim bOpenAfterPublish = True
				Dim bIncludeDocProperties = False
				Dim vFromPage As Object = Type.Missing
				Dim vToPage As Object = Type.Missing

				If (JobConfiguration.ExportSpecifiedPages = True) Then
					vFromPage = JobConfiguration.ExportFromPage
					vToPage = JobConfiguration.ExportToPage
				End If

				' The first True flag wins: ExportActiveSheet beats ExportSpecifiedSheets, and
				' with neither set the whole workbook is exported.
				Select Case True
					Case JobConfiguration.ExportActiveSheet
						oExcelDocument.ActiveSheet.ExportAsFixedFormat(xlFixFormat, TargetFileFullName, xlFixQuality, bIncludeDocProperties, ibIgnorePrintAreas, vFromPage, vToPage, bOpenAfterPublish)
					Case JobConfiguration.ExportSpecifiedSheets
						Dim exportSheets = JobConfiguration.ExportSheets

						Try
							' The named sheets are selected as a group before the export is issued
							' through ActiveSheet; any missing name makes this call fail, and the
							' Catch kills Excel and reports all requested names.
							oExcelDocument.Sheets(exportSheets.Select(Function(x) x.Name).ToArray()).Select()
						Catch ex As System.Exception
							ProcessService.KillExcel()

							Throw New Exception(String.Format("Failed select sheets to export, probably one or many sheets ({0}) is missing", String.Join(", ", exportSheets.Select(Function(x) x.Name).ToArray())))
						End Try

						oExcelDocument.ActiveSheet.ExportAsFixedFormat(xlFixFormat, TargetFileFullName, xlFixQuality, bIncludeDocProperties, ibIgnorePrintAreas, vFromPage, vToPage, bOpenAfterPublish)

					Case Else
						oExcelDocument.ExportAsFixedFormat(xlFixFormat, TargetFileFullName, xlFixQuality, bIncludeDocProperties, ibIgnorePrintAreas, vFromPage, vToPage, bOpenAfterPublish)
				End Select

				oExcelDocument.Close(False)

				oExcelApp.Quit()
			Catch ex As Exception
				' A checkout the job made and did not check in is undone.
				If fileCheckedOutByJob Then JobData.UndoCheckOutFile()
				Throw ex
			Finally
				ProcessService.KillExcel()
			End Try
		End Sub

		''' <summary>
		''' Attributes are reset to Normal so a read-only file can still be saved; the workbook is
		''' saved only if it has an active sheet, and Close(False) then discards nothing beyond that
		''' save.
		''' </summary>
		Public Shared Sub UpdateExcelDocument(ByVal documentFullName As String, ByVal app As Microsoft.Office.Interop.Excel.Application)
			FileService.SetFileAttributes(documentFullName, FileAttributes.Normal)

			Dim oWorksheet As Microsoft.Office.Interop.Excel.Workbook
			oWorksheet = app.Workbooks.Open(documentFullName)

			If (oWorksheet.ActiveSheet IsNot Nothing) Then
				oWorksheet.Save()
			End If

			oWorksheet.Close(False)
		End Sub

#End Region

	End Class

End Namespace
