' Creates the item filter view model and binds it. The UsesFilterItem overload reuses that setup,
' then assigns the given model as the configuration.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class UsesFilterItemConfigurationControl
        Public Property ViewModel As UsesFilterItemConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New UsesFilterItemConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(model As UsesFilterItem)
            ' Chaining guarantees that ViewModel exists before the model is assigned.
            Me.New()
            ViewModel.Configuration = model
        End Sub
    End Class
End Namespace
