' Code-behind that, once the markup is loaded, creates a view model holding this window and makes
' it the binding source.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
Public Class PathSchemeAddWindow

    Public Property ViewModel As PathSchemeAddWindowViewModel
    
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ViewModel = New PathSchemeAddWindowViewModel(Me)
        Me.DataContext = ViewModel

    End Sub
End Class
End Namespace
