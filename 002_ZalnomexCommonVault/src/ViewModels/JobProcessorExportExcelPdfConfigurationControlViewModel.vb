Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits an Excel PDF export: the active sheet or a list of named sheets.
	''' </summary>
	Public Class JobProcessorExportExcelPdfConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As JobProcessorExportExcelPdf

		''' <summary>
		''' Starts empty rather than Nothing, so RemoveSheets removes nothing when no rows have been
		''' selected.
		''' </summary>
		Public Property SelectedSheets As IEnumerable(Of ExcelSheet) = Enumerable.Empty(Of ExcelSheet)()

		Private _addSheetCommand As RelayCommand
		Public ReadOnly Property AddSheetCommand As RelayCommand
			Get
				' Returns the cached command once the field is set; otherwise returns what
				' AssignCommand gives for a new command bound to AddSheet.
				Return If(_addSheetCommand, ProcessService.AssignCommand(_addSheetCommand, New RelayCommand(AddressOf AddSheet)))
			End Get
		End Property

		Private Sub AddSheet()
			' With no configuration there is no sheet list to add to.
			If Configuration Is Nothing Then Return

			' Only an OK answer adds a sheet. The typed text is used as the name as it stands, so
			' an empty name or a name already in the list is added as well.
			Dim answer = DialogService.GetStringFromUser("Enter sheet name", Nothing)
			If answer.result = DialogResult.OK Then Configuration.ExportSheets.Add(New ExcelSheet(answer.input))
		End Sub

		Private _removeSheetsCommand As RelayCommand
		Public ReadOnly Property RemoveSheetsCommand As RelayCommand
			Get
				' Built lazily in the same way as AddSheetCommand, bound to RemoveSheets.
				Return If(_removeSheetsCommand, ProcessService.AssignCommand(_removeSheetsCommand, New RelayCommand(AddressOf RemoveSheets)))
			End Get
		End Property

		Private Sub RemoveSheets()
			If Configuration Is Nothing Then Return

			' ToList copies the selection before removing anything, so the loop does not walk a
			' sequence that the removals could change while it runs.
			SelectedSheets.ToList().ForEach(Sub(x) Configuration.ExportSheets.Remove(x))
		End Sub

	End Class
End Namespace
