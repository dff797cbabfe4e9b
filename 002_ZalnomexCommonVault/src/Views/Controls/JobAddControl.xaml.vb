' Builds a JobAddControlViewModel that keeps a reference back to this control and sets it as the
' DataContext for the XAML bindings.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
    ''' <summary>
    ''' Interaktionslogik für JobAddControl.xaml
    ''' </summary>
    Public Class JobAddControl

        Public Property ViewModel As JobAddControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New JobAddControlViewModel(Me)
            Me.DataContext = ViewModel
        End Sub
    End Class
End Namespace
