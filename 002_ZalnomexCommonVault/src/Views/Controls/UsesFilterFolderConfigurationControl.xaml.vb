' Creates the folder filter view model and binds it. The UsesFilterFolder overload reuses that
' setup, then assigns the given model as the configuration.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class UsesFilterFolderConfigurationControl
        Public Property ViewModel As UsesFilterFolderConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New UsesFilterFolderConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(model As UsesFilterFolder)
            ' Chaining guarantees that ViewModel exists before the model is assigned.
            Me.New()
            ViewModel.Configuration = model
        End Sub
    End Class
End Namespace
