' Code-behind for a window that adds a hidden Vault Explorer command; all logic sits in the view
' model.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Services
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Namespace Views.Windows
Public Class VaultExplorerHiddenCommandAddWindow

    Public Property ViewModel As VaultExplorerHiddenCommandAddWindowViewModel

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Creating the view model after InitializeComponent means the window passed to it already
        ' holds its controls; assigning DataContext afterwards points every binding at that view
        ' model.
        ViewModel = New VaultExplorerHiddenCommandAddWindowViewModel(Me)
        Me.DataContext = ViewModel
    End Sub

End Class
End Namespace
