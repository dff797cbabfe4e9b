' Loads the combobox's XAML, then gives it a view model holding a reference back to this control.
Imports Zalnomex.Common.Extension.Constants
Imports Zalnomex.Common.Resources.UI.Constants
Imports Zalnomex.Extension.iTools.ViewModels

Namespace Views.Controls
    Partial Public Class QuickNewFileCategoryCombobox
        Public Property ViewModel As QuickNewFileCategoryComboboxViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New QuickNewFileCategoryComboboxViewModel(Me)
            ' XAML bindings in this control resolve against the view model from here on.
            DataContext = ViewModel
        End Sub
    End Class
End Namespace
