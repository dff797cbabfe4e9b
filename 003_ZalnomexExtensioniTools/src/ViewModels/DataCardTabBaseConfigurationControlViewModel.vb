Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Edits a data card tab: the condition lists that decide for which entities the tab is shown.
    ''' </summary>
    Public Class DataCardTabBaseConfigurationControlViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Nothing in this class raises the event, so bindings are not told when Configuration
        ''' changes.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As DataCardTabBaseConfigurationControl

        Private _configuration As DataCardTabBase
        Public Property Configuration As DataCardTabBase
            Get
                Return _configuration
            End Get
            Set(value As DataCardTabBase)
                ' Reassigning the same tab returns at once, so the condition list editor is not
                ' reloaded.
                If Object.Equals(_configuration, value) Then Return
                _configuration = value
                ' Setting Nothing skips this block, so the condition list editor keeps showing the
                ' lists of the previous tab.
                If _configuration IsNot Nothing Then
                    MainControl.ConditionListConfigurationControl.ViewModel.ConditionLists = _configuration.ConditionLists
                    MainControl.ConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' MainControl has to be set before Configuration gets a tab, since the setter reaches the
        ''' condition list editor through it.
        ''' </summary>
        Public Sub New(mainControl As DataCardTabBaseConfigurationControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
