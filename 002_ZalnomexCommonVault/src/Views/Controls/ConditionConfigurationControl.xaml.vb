Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class ConditionConfigurationControl
    Inherits UserControl
    Implements IComponentConnector

    Public Property ViewModel As ConditionConfigurationControlViewModel

    ''' <summary>
    ''' The view model is handed this control, so it is created only after InitializeComponent has
    ''' built the layout.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ConditionConfigurationControlViewModel(Me)
        DataContext = ViewModel
    End Sub

End Class
End Namespace
