Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels
Namespace Views.Controls
Public Class PropertyDefinitionListControl

    Public Property ViewModel As PropertyDefinitionListControlViewModel
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' The view model gets this control and is created before DataContext is set, so bindings
        ' find it.
        ViewModel = New PropertyDefinitionListControlViewModel(Me)
        Me.DataContext = ViewModel
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

End Class
End Namespace
