' Code-behind that creates and binds the view model for a DataCardPropertyVaultComboBox editor,
' optionally loading the model passed in.
Namespace Views.Controls
    Public Class DataCardPropertyVaultComboBoxConfigurationControl

        Public Property ViewModel As ViewModels.DataCardPropertyVaultComboBoxConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardPropertyVaultComboBoxConfigurationControlViewModel()
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(ByVal model As Models.DataCardPropertyVaultComboBox)
            ' Runs first so the view model exists before Configuration is set.
            Me.New
            ViewModel.Configuration = model
        End Sub

    End Class

End Namespace
