' Code-behind that creates this control's view model, binds the control to it, and can hand it a
' DataCardColumnBase to edit.
Imports Newtonsoft.Json.Linq
Imports System.Windows.Controls

Namespace Views.Controls

    Public Class DataCardColumnBaseConfigurationControl

        Public Property ViewModel As ViewModels.DataCardColumnBaseConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardColumnBaseConfigurationControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(ByVal model As Models.DataCardColumnBase)
            ' Runs the parameterless constructor first, so ViewModel exists before Configuration
            ' is assigned.
            Me.New
            ViewModel.Configuration = model
        End Sub

    End Class

End Namespace
