' Code-behind that loads the markup, then creates a view model holding this window and sets it as
' DataContext.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
Public Class QuickNewAddWindow

    Public ViewModel As QuickNewAddWindowViewModel
    
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ViewModel = New QuickNewAddWindowViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

End Class
End Namespace
