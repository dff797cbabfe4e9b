' Code-behind for a property list: the constructor builds and binds the view model, and the
' selection handler mirrors the list's selected properties into it.
Imports Autodesk.Connectivity.WebServicesTools
Imports Zalnomex.Common.Utility
Imports System.Windows.Controls

Namespace Views.Controls

    Public Class DataCardPropertiesConfigurationControl
        Inherits System.Windows.Controls.UserControl

        Public Property ViewModel As ViewModels.DataCardPropertiesConfigurationControlViewModel

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()
            ' Created after InitializeComponent and then set as DataContext, so the markup's
            ' bindings resolve against this instance.
            ViewModel = New ViewModels.DataCardPropertiesConfigurationControlViewModel()
            Me.DataContext = ViewModel

        End Sub

        Private Sub DataCardPropertyListView_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
            Dim listBox As ListView = TryCast(sender, ListView)
            Dim selectedItems As System.Collections.IList = listBox.SelectedItems
            ' Only DataCardPropertyBase items are kept, and each selection change replaces the
            ' previous array with a new snapshot.
            ViewModel.SelectedDataCardProperties = selectedItems.OfType(Of Models.DataCardPropertyBase).ToArray()
        End Sub

    End Class

End Namespace
