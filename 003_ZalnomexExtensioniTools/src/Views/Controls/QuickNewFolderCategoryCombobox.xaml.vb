' Wires the folder category combobox to its own view model.
Imports Zalnomex.Common.Resources.UI.Constants
Imports Zalnomex.Common.Extension.Constants
Imports Zalnomex.Extension.iTools.ViewModels

Namespace Views.Controls
    Partial Public Class QuickNewFolderCategoryCombobox
        Public Property ViewModel As QuickNewFolderCategoryComboboxViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New QuickNewFolderCategoryComboboxViewModel(Me)
            ' Setting DataContext after the view model exists lets the control's XAML bindings
            ' resolve against it.
            DataContext = ViewModel
        End Sub
    End Class
End Namespace
