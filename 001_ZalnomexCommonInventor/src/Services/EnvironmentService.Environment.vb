Imports Inventor

Namespace Services
Partial Public Class EnvironmentService
    ''' <summary>
    ''' Hooks the context menu of the application, so OnContextMenu adds the commands of the
    ''' current selection; the tabs, panels and buttons are added by their Add methods.
    ''' </summary>
    Private Sub CreateEnvironment()
        AddHandler _userInputEvents.OnContextMenu, AddressOf OnContextMenu
    End Sub

    Private Sub DeleteOnContextMenu()
        RemoveHandler _userInputEvents.OnContextMenu, AddressOf OnContextMenu
    End Sub
End Class
End Namespace
