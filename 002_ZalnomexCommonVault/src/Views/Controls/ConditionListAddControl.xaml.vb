Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class ConditionListAddControl
    Inherits UserControl
    Implements IComponentConnector

    Public Property ViewModel As ConditionListAddControlViewModel

    ''' <summary>
    ''' The view model is created after InitializeComponent, so the control it receives already has
    ''' its layout built.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ConditionListAddControlViewModel(Me)
        DataContext = ViewModel
    End Sub

End Class
End Namespace
