' Code-behind that binds the control to a view model, which also receives the control itself, and
' can seed that view model with a configuration's data cards.
Imports Zalnomex.Common.Utility

Namespace Views.Controls

    Public Class DataCardConfigurationControl
        Public Property ViewModel As ViewModels.DataCardConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(ByVal config As Models.DataCardConfiguration)
            Me.New
            ViewModel.DataCards = config.DataCards
        End Sub
    End Class

End Namespace
