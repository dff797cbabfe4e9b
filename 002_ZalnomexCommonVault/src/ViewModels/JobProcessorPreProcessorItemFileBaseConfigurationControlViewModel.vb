' Holds a JobProcessorPreProcessorItemFileBase model for a configuration control, and callers read
' or replace it through Configuration.
Imports System.ComponentModel

Namespace ViewModels

Public Class JobProcessorPreProcessorItemFileBaseConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Private Property _configuration As Models.JobProcessorPreProcessorItemFileBase
               
    Public Property Configuration As Models.JobProcessorPreProcessorItemFileBase
        Get
            Return _configuration
        End Get
        Set(ByVal value As Models.JobProcessorPreProcessorItemFileBase)
            ' While Configuration is still Nothing, only a Nothing value counts as equal and is
            ' skipped.
            If Equals(Configuration, value) Then Return
            _configuration = value
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Configuration starts as Nothing, so callers must set it before reading the model.
    ''' </summary>
    Sub New()
        
    End Sub

    
End Class

End Namespace
