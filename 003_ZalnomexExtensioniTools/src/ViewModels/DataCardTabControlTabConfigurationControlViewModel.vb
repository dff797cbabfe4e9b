Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Holds the data card tab edited by its configuration control.
    ''' </summary>
    Public Class DataCardTabControlTabConfigurationControlViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Nothing here raises the event, so a changed Configuration is not reported to bindings.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As DataCardTabControlTabConfigurationControl

        ''' <summary>
        ''' A plain holder that the control sets and reads, with no checks when it is assigned.
        ''' </summary>
        Public Property Configuration As DataCardTabControlTab

        Public Sub New(mainControl As DataCardTabControlTabConfigurationControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
