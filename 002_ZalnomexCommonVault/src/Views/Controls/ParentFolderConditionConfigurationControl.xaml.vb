' Binds a new view model as DataContext. The model overload then passes the model's condition
' lists to the embedded list control and enables adding lists.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models
Namespace Views.Controls
Public Class ParentFolderConditionConfigurationControl
    Public Property ViewModel As ParentFolderConditionConfigurationControlViewModel
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ViewModel = New ParentFolderConditionConfigurationControlViewModel(Me)
        Me.DataContext = ViewModel
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Public Sub New(model As ParentFolderCondition)
        ' Runs InitializeComponent first, so the embedded list control exists before its view
        ' model is set.
        Me.New
        Me.ConditionListConfigurationControl.ViewModel.ConditionLists = model.ConditionLists
        Me.ConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
    End Sub
End Class
End Namespace
