' Code-behind that creates and binds the view model for a DataCardPropertyVaultDatePicker editor,
' optionally loading the model passed in.
Namespace Views.Controls
    Public Class DataCardPropertyVaultDatePickerConfigurationControl

        Public Property ViewModel As ViewModels.DataCardPropertyVaultDatePickerConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardPropertyVaultDatePickerConfigurationControlViewModel()
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(ByVal model As Models.DataCardPropertyVaultDatePicker)
            ' Runs first so the view model exists before Configuration is set.
            Me.New
            ViewModel.Configuration = model
        End Sub

    End Class

End Namespace
