' Holds one JobProcessorBase model for a configuration control and exposes it through
' Configuration, which views can bind to.
Imports System.ComponentModel

Namespace ViewModels


Public Class JobProcessorBaseConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Private Property _configuration As Models.JobProcessorBase
               
    Public Property Configuration As Models.JobProcessorBase
        Get
            Return _configuration
        End Get
        Set(ByVal value As Models.JobProcessorBase)
            ' Object.Equals compares references first, then calls the model's own Equals, so an
            ' equal replacement is ignored.
            If Equals(Configuration, value) Then Return
            _configuration = value
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    
End Class

End Namespace
