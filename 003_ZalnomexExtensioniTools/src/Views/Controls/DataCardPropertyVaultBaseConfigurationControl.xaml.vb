' Code-behind that creates and binds the view model for a DataCardPropertyVaultBase editor,
' optionally loading the model passed in.
Imports Newtonsoft.Json.Linq

Namespace Views.Controls
    Public Class DataCardPropertyVaultBaseConfigurationControl

        Public Property ViewModel As ViewModels.DataCardPropertyVaultBaseConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardPropertyVaultBaseConfigurationControlViewModel()
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(ByVal model As Models.DataCardPropertyVaultBase)
            ' Runs first so the view model exists before Configuration is set.
            Me.New
            ViewModel.Configuration = model
        End Sub

    End Class

End Namespace
