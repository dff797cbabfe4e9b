Imports System.Windows.Markup
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class EntityClassCombobox
    Inherits UserControl
    Implements IComponentConnector
    Public Property ViewModel As EntityClassComboboxViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New EntityClassComboboxViewModel
        ' Set after InitializeComponent, so bindings in the layout resolve against this view
        ' model.
        DataContext = ViewModel
    End Sub

End Class
End Namespace
