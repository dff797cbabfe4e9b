' Creates the main filter view model with a back-reference to this control and sets it as the
' DataContext for the XAML bindings.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class UsesFilterMainConfigurationControl
        Public Property ViewModel As UsesFilterMainConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New UsesFilterMainConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub
    End Class
End Namespace
