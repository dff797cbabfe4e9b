' Creates the file filter view model and binds it. The UsesFilterFile overload reuses that setup,
' then assigns the given model as the configuration.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class UsesFilterFileConfigurationControl
        Public Property ViewModel As UsesFilterFileConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New UsesFilterFileConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(model As UsesFilterFile)
            ' Chaining guarantees that ViewModel exists before the model is assigned.
            Me.New()
            ViewModel.Configuration = model
        End Sub
    End Class
End Namespace
