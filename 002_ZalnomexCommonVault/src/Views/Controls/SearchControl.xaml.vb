' Code-behind for a search control whose constructor binds a new view model. Initialize then gives
' that view model the main window, a vault browser and a search configuration. Key, text and tab
' events are forwarded to the view model. Enter starts a search, and text or tab changes refresh
' the control state.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Services

Namespace Views.Controls
Partial Public Class SearchControl
    Public Property ViewModel As SearchControlViewModel
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New SearchControlViewModel()
        DataContext = ViewModel


    End Sub

    Public Sub Initialize(ByVal mainWindow As Window, vaultBrowser As VaultBrowserControl, ByVal config As Models.Controls.SearchControlConfiguration)
        ViewModel.Initialize(mainWindow, vaultBrowser, config)
    End Sub

    ''' <summary>
    ''' Enter in the property-value box runs the multi-property search. Other keys are left alone.
    ''' </summary>
    Private Sub SearchVaultPropertyTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Enter Then
            ViewModel.ExecuteBasicSearchMultipleProperties()
        End If
    End Sub

    ''' <summary>
    ''' Runs on every text edit, so the state follows each keystroke.
    ''' </summary>
    Private Sub BasicSearchTextTextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ViewModel.ToggleControlState()
    End Sub

    ''' <summary>
    ''' Tab switches use the same refresh, so the state matches the active tab.
    ''' </summary>
    Private Sub TabControl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ViewModel.ToggleControlState()
    End Sub

    ''' <summary>
    ''' Enter here runs the single basic search.
    ''' </summary>
    Private Sub BasicSearchTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Enter Then
            ViewModel.ExecuteBasicSearch()
        End If
    End Sub


End Class
End Namespace
