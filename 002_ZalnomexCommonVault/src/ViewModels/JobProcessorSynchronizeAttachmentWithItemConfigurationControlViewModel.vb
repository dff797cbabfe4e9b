' Exposes a JobProcessorSynchronizeAttachmentWithItem configuration for binding, storing it
' through a private property that sits behind the public one. There is no constructor, so
' Configuration stays Nothing until a caller assigns it.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
Public Class JobProcessorSynchronizeAttachmentWithItemConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private __configuration As JobProcessorSynchronizeAttachmentWithItem

    Private Property _configuration As JobProcessorSynchronizeAttachmentWithItem
        Get
            Return __configuration
        End Get
        Set(ByVal value As JobProcessorSynchronizeAttachmentWithItem)
            If Equals(__configuration, value) Then Return
            __configuration = value
            ' A change made through either property reports the public name Configuration, and the
            ' private name is reported too.
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Configuration)))
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(_configuration)))
        End Set
    End Property

    Public Property Configuration As JobProcessorSynchronizeAttachmentWithItem
        Get
            Return _configuration
        End Get
        Set(ByVal value As JobProcessorSynchronizeAttachmentWithItem)
            ' A changed value passes this check and the same Equals check again in the private
            ' setter.
            If Equals(Configuration, value) Then Return
            _configuration = value
            ' By this point the private setter has already raised Configuration and
            ' _configuration, so listeners receive Configuration twice for one public assignment.
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Configuration)))
        End Set
    End Property

    Protected Sub OnPropertyChanged(ByVal eventArgs As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, eventArgs)
    End Sub
End Class
End Namespace
