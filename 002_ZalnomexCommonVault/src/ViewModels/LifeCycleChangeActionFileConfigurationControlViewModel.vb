' Holds the settings object and the owning control for the file lifecycle change action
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
    Public Class LifeCycleChangeActionFileConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Configuration As LifeCycleChangeActionFile

        Public Property MainControl As LifeCycleChangeActionFileConfigurationControl

        ''' <summary>
        ''' The constructor stores only the control, so Configuration stays Nothing until a caller
        ''' assigns it.
        ''' </summary>
        Public Sub New(mainControl As LifeCycleChangeActionFileConfigurationControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
