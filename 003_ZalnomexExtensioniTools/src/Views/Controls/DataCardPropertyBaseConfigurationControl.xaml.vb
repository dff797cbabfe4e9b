' Code-behind that creates and binds the view model for editing one DataCardPropertyBase,
' optionally set from the constructor argument.
Imports Newtonsoft.Json.Linq

Namespace Views.Controls
    Public Class DataCardPropertyBaseConfigurationControl

        Public Property ViewModel As ViewModels.DataCardPropertyBaseConfigurationControlViewModel


        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardPropertyBaseConfigurationControlViewModel()
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(ByVal model As Models.DataCardPropertyBase)
            ' Must run first so ViewModel is not Nothing when Configuration is assigned.
            Me.New()
            ViewModel.Configuration = model
        End Sub

    End Class

End Namespace
