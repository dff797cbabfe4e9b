' Code-behind that binds a column list to its view model and keeps the view model's selected
' columns in step with the list's current selection.
Imports Autodesk.Connectivity.WebServicesTools
Imports Newtonsoft.Json.Linq
Imports Zalnomex.Common.Utility
Imports System.Windows.Controls

Namespace Views.Controls

    Public Class DataCardColumnConfigurationControl

        Public Property ViewModel As ViewModels.DataCardColumnConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardColumnConfigurationControlViewModel()
            Me.DataContext = ViewModel
        End Sub

        Private Sub DataCardColumnListView_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
            Dim listBox As ListView = TryCast(sender, ListView)
            Dim selectedItems As System.Collections.IList = listBox.SelectedItems
            ' OfType keeps only DataCardColumnBase items and ToArray takes a fresh snapshot, so an
            ' empty selection sets an empty array rather than Nothing.
            ViewModel.SelectedDataCardColumns = selectedItems.OfType(Of Models.DataCardColumnBase).ToArray()
        End Sub


    End Class

End Namespace
