' Wraps a JobProcessorDetachAttachmentFromItemFileBase model for a configuration control; the
' model comes either through the constructor or through a later assignment to Configuration.
Imports System.ComponentModel

Namespace ViewModels

Public Class JobProcessorDetachAttachmentFromItemFileBaseConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Private Property _configuration As Models.JobProcessorDetachAttachmentFromItemFileBase
               
    Public Property Configuration As Models.JobProcessorDetachAttachmentFromItemFileBase
        Get
            Return _configuration
        End Get
        Set(ByVal value As Models.JobProcessorDetachAttachmentFromItemFileBase)
            ' The new model is not stored when it is the same reference as the current one or
            ' equal to it by the model's Equals.
            If Equals(Configuration, value) Then Return
            _configuration = value
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Configuration stays Nothing until a caller assigns it.
    ''' </summary>
    Sub New()
        
    End Sub
    Sub New(ByVal model As Models.JobProcessorDetachAttachmentFromItemFileBase)
        Configuration = model
    End Sub

    
End Class

End Namespace
