' Creates the base filter view model and sets it as the DataContext. The overload taking a
' UsesFilterBase then makes that model the configuration being edited.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    Public Class UsesFilterBaseConfigurationControl
        Public Property ViewModel As UsesFilterBaseConfigurationControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New UsesFilterBaseConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel

        End Sub

        Public Sub New(model As UsesFilterBase)
            ' Runs the default setup first, so ViewModel is not Nothing when Configuration is set.
            Me.New()
            ViewModel.Configuration = model
        End Sub

    End Class
End Namespace
