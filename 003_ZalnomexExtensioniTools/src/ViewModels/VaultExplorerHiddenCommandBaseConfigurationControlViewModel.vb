Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Edits a hidden explorer command: the computer groups and user groups for which the command
    ''' stays visible.
    ''' </summary>
    Public Class VaultExplorerHiddenCommandBaseConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As VaultExplorerHiddenCommandBaseConfigurationControl

        Public Property Configuration As VaultExplorerHiddenCommandBase

        ''' <summary>
        ''' The XAML hands this to the computer group control as its DataContext: the command whose
        ''' EnabledComputerGroupIds it edits.
        ''' </summary>
        <DependsOn(NameOf(Configuration))>
        Public ReadOnly Property ComputerGroupEnableDisableConfiguration As VaultExplorerHiddenCommandBase
            Get
                Return Configuration
            End Get
        End Property

        ''' <summary>
        ''' The XAML hands this to the user group control as its DataContext: the command whose
        ''' EnabledUserGroupIds it edits.
        ''' </summary>
        <DependsOn(NameOf(Configuration))>
        Public ReadOnly Property UserGroupEnableDisableConfiguration As VaultExplorerHiddenCommandBase
            Get
                Return Configuration
            End Get
        End Property

        Public Sub New(mainControl As VaultExplorerHiddenCommandBaseConfigurationControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
