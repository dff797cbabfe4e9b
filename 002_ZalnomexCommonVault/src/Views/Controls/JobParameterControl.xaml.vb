' Creates the parameter view model with a back-reference to this control and uses it as the
' DataContext for bindings.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class JobParameterControl
        Public Property ViewModel As JobParameterControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New JobParameterControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub
    End Class
End Namespace
