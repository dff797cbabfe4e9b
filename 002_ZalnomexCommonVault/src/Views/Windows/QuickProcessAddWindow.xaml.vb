' The constructor loads the markup first, then builds a view model around this window and uses it
' as the binding source.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
Public Class QuickProcessAddWindow

    Public ViewModel As QuickProcessAddWindowViewModel
    
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ViewModel = New QuickProcessAddWindowViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

End Class
End Namespace
