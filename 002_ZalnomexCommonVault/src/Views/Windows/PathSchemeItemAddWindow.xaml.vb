' Code-behind that builds its view model around this window and binds to it.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
Public Class PathSchemeItemAddWindow

    ''' <summary>
    ''' This is a public field, not a property, so WPF binding paths cannot address it.
    ''' </summary>
    Public ViewModel As PathSchemeItemAddWindowViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New PathSchemeItemAddWindowViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

End Class
End Namespace
