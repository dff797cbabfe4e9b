Imports System.Windows.Markup
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class EntityClassListView
    Inherits UserControl
    Implements IComponentConnector
    Public Property ViewModel As EntityClassListViewViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New EntityClassListViewViewModel
        ' Set after InitializeComponent, so the layout's bindings resolve against this view model.
        DataContext = ViewModel
    End Sub

End Class
End Namespace
