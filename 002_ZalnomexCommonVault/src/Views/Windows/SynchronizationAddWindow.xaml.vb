' Code-behind that loads the markup, then sets a view model built around this window as its
' DataContext.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
Public Class SynchronizationAddWindow

    Public ViewModel As SynchronizationAddWindowViewModel
    
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ViewModel = New SynchronizationAddWindowViewModel(Me)
        Me.DataContext = ViewModel
    End Sub
End Class
End Namespace
