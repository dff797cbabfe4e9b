' Code-behind that initializes the markup, then attaches a view model constructed with this window
' as DataContext.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
Public Class QuickProjectAddWindow

    Public ViewModel As QuickProjectAddWindowViewModel
    
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ViewModel = New QuickProjectAddWindowViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

End Class
End Namespace
