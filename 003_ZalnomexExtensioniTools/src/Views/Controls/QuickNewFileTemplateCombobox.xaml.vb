' Initializes the template combobox's markup, then creates a view model that is handed this
' control and becomes both the public ViewModel and the binding source.
Imports Zalnomex.Common.Resources.UI.Constants
Imports Zalnomex.Common.Extension.Constants
Imports Zalnomex.Extension.iTools.ViewModels


Namespace Views.Controls
    Partial Public Class QuickNewFileTemplateCombobox
        Public Property ViewModel As QuickNewFileTemplateComboboxViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New QuickNewFileTemplateComboboxViewModel(Me)
            DataContext = ViewModel
        End Sub
    End Class
End Namespace
