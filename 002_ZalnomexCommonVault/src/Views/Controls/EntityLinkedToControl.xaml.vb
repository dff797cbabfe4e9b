Imports System.Windows.Markup
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class EntityLinkedToControl
    Inherits UserControl
    Implements IComponentConnector
    Public Property ViewModel As EntityLinkedToControlViewModel

    ''' <summary>
    ''' The view model is handed this control, so it is created only after InitializeComponent has
    ''' built the layout.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New EntityLinkedToControlViewModel(Me)
        DataContext = ViewModel
    End Sub

End Class
End Namespace
