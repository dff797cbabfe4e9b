' Code-behind that creates and binds the view model for a DataCardPropertyVaultCheckBox editor,
' optionally loading the model passed in.
Namespace Views.Controls
    Public Class DataCardPropertyVaultCheckBoxConfigurationControl

        Public Property ViewModel As ViewModels.DataCardPropertyVaultCheckBoxConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardPropertyVaultCheckBoxConfigurationControlViewModel()
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(ByVal model As Models.DataCardPropertyVaultCheckBox)
            ' Runs first so the view model exists before Configuration is set.
            Me.New
            ViewModel.Configuration = model
        End Sub

    End Class

End Namespace
