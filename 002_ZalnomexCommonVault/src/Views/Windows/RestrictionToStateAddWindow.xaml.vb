' Code-behind whose constructor loads the markup, then creates a view model given this window and
' binds the window to it.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows
Public Class RestrictionToStateAddWindow

    Public Property ViewModel As RestrictionToStateAddWindowViewModel
    
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ViewModel = New RestrictionToStateAddWindowViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

End Class
End Namespace
