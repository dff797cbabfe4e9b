Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Edits a data card column: its name, width and the condition lists that decide for which
    ''' entities the column is shown.
    ''' </summary>
    Public Class DataCardColumnBaseConfigurationControlViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Nothing in this class raises the event, so bindings are not told when Configuration
        ''' changes.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As DataCardColumnBaseConfigurationControl

        Private _configuration As DataCardColumnBase
        Public Property Configuration As DataCardColumnBase
            Get
                Return _configuration
            End Get
            Set(value As DataCardColumnBase)
                ' Reassigning the same column returns at once, so the condition list editor is not
                ' reloaded.
                If Object.Equals(_configuration, value) Then Return
                _configuration = value
                ' Setting Nothing skips this block, so the condition list editor keeps showing the
                ' lists of the previous column.
                If _configuration IsNot Nothing Then
                    MainControl.ConditionListConfigurationControl.ViewModel.ConditionLists = _configuration.ConditionLists
                    MainControl.ConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' MainControl has to be set before Configuration gets a column, since the setter reaches
        ''' the condition list editor through it.
        ''' </summary>
        Public Sub New(mainControl As DataCardColumnBaseConfigurationControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
