' Code-behind for the JobProcessorExportExcelPdf configuration control. It binds a new view model
' as DataContext, can load an existing configuration, and pushes the ListView's current
' multi-selection of sheets into the view model on each change.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models

Namespace Views.Controls
Public Class JobProcessorExportExcelPdfConfigurationControl

    Public Property ViewModel As JobProcessorExportExcelPdfConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New JobProcessorExportExcelPdfConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorExportExcelPdf)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

    Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim selectedItems As IList = CType(sender, ListView).SelectedItems

        ' OfType drops any selected entries that are not ExcelSheet, and ToArray hands the view
        ' model a new array each time. An empty selection gives an empty array, not Nothing.
        Me.ViewModel.SelectedSheets = selectedItems.OfType(Of ExcelSheet)().ToArray()
    End Sub

End Class
End Namespace
