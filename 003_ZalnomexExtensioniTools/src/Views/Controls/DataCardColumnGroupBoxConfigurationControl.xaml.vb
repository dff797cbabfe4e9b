' Code-behind that creates and binds the view model for a DataCardColumnGroupBox editor,
' optionally loading the group box passed to the constructor.
Imports Newtonsoft.Json.Linq
Imports System.Windows.Controls

Namespace Views.Controls

    Public Class DataCardColumnGroupBoxConfigurationControl

        Public Property ViewModel As ViewModels.DataCardColumnGroupBoxConfigurationControlViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.DataCardColumnGroupBoxConfigurationControlViewModel()
            Me.DataContext = ViewModel
        End Sub

        Public Sub New(ByVal model As Models.DataCardColumnGroupBox)
            ' Chaining to the parameterless constructor must come first; otherwise ViewModel is
            ' still Nothing on the next line.
            Me.New
            ViewModel.Configuration = model
        End Sub

    End Class

End Namespace
