Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Edits the General section of a profile; its condition list control edits the lists that
    ''' filter the attachments tab.
    ''' </summary>
    Public Class iToolsGeneralConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As iToolsGeneralConfigurationControl

        ''' <summary>
        ''' Backing field for Configuration, because the setter has to push parts of the value into
        ''' the child condition list control.
        ''' </summary>
        Private _configuration As iToolsGeneralConfiguration
        Public Property Configuration As iToolsGeneralConfiguration
            Get
                Return _configuration
            End Get
            Set(value As iToolsGeneralConfiguration)
                ' Assigning the same instance again, or Nothing over Nothing, changes nothing and
                ' does not push the lists again.
                If Object.Equals(_configuration, value) Then Return
                _configuration = value
                ' Setting Nothing clears the field but leaves the condition list control showing
                ' the previous configuration's lists.
                If _configuration IsNot Nothing Then
                    MainControl.ConditionListConfigurationControlAttachmentTab.ViewModel.ConditionLists = _configuration.AttachmentTabAttachmentsConditionLists
                    ' Adding lists is switched on only after lists from a real configuration are
                    ' in place.
                    MainControl.ConditionListConfigurationControlAttachmentTab.ViewModel.AddConditionListEnabled = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' MainControl must be set before Configuration, because the Configuration setter reaches
        ''' into MainControl's child control and would fail on Nothing.
        ''' </summary>
        Public Sub New(mainControl As iToolsGeneralConfigurationControl)
            Me.MainControl = mainControl
        End Sub

    End Class
End Namespace
