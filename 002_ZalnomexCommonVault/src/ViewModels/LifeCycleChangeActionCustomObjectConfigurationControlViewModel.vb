' Holds the settings object and the owning control for the custom-object lifecycle change action
' configuration view. The control is fixed at construction, and Configuration is assigned
' separately afterwards.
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
    Public Class LifeCycleChangeActionCustomObjectConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Configuration As LifeCycleChangeActionCustomObject

        Public Property MainControl As LifeCycleChangeActionCustomObjectConfigurationControl

        ''' <summary>
        ''' The constructor stores only the control, so Configuration stays Nothing until a caller
        ''' assigns it.
        ''' </summary>
        Public Sub New(mainControl As LifeCycleChangeActionCustomObjectConfigurationControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
