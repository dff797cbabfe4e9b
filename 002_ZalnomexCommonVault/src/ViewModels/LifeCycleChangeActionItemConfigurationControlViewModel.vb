' Holds the item lifecycle change action settings and passes their nested item-file
' synchronization settings to a child control's view model whenever a different settings object is
' assigned. MainControl must already be set, as the constructor does, before Configuration is
' assigned, because the setter reaches the child through it.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Threading
Imports Autodesk.Connectivity.WebServices
Imports Newtonsoft.Json
Imports Zalnomex.Common.GeneralUtilities
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows
Imports Zalnomex.Common.Windows

Namespace ViewModels
    Public Class LifeCycleChangeActionItemConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private Property _configuration As LifeCycleChangeActionItem
        Public Property Configuration As LifeCycleChangeActionItem
            Get
                Return _configuration
            End Get
            Set
                ' An object that Equals treats as the current one returns early, so the child
                ' control is not reassigned.
                If Equals(_configuration, Value) Then Return
                _configuration = Value
                ' Once a non-Nothing value is held, assigning Nothing fails here with a
                ' NullReferenceException.
                MainControl.ItemFileSyncConfigurationControl.ViewModel.Configuration = _configuration.ItemFileSyncronizationConfiguration
            End Set
        End Property

        Public Property MainControl As LifeCycleChangeActionItemConfigurationControl

        Public Sub New(mainControl As LifeCycleChangeActionItemConfigurationControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
