' Builds the control from its XAML before creating the view model, so the view model receives a
' control whose markup elements already exist.
Imports Zalnomex.Common.Resources.UI.Constants
Imports Zalnomex.Common.Extension.Constants
Imports Zalnomex.Extension.iTools.ViewModels

Namespace Views.Controls
    Partial Public Class QuickNewFileNumberingSchemeCombobox
        Public Property ViewModel As QuickNewFileNumberingSchemeComboboxViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New QuickNewFileNumberingSchemeComboboxViewModel(Me)
            DataContext = ViewModel
        End Sub
    End Class
End Namespace
