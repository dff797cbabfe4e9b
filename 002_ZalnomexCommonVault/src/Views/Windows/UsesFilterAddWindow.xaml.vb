' Code-behind that creates its view model after InitializeComponent, with this window as the
' argument, and makes it the window's DataContext.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Custom.Extensions

Namespace Views.Windows
Public Class UsesFilterAddWindow

    Public ViewModel As UsesFilterAddWindowViewModel
    
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ViewModel = New UsesFilterAddWindowViewModel(Me)
        Me.DataContext = ViewModel

    End Sub
End Class
End Namespace
