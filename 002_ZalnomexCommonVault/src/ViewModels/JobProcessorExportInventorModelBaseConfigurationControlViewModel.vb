' Holds the Inventor model-base export configuration for a configuration control, and the setter
' skips the assignment when the new value equals the current one.
Imports System.ComponentModel
Imports PropertyChanged

Namespace ViewModels
Public Class JobProcessorExportInventorModelBaseConfigurationControlViewModel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler _
        Implements INotifyPropertyChanged.PropertyChanged

    Private Property _configuration As Models.JobProcessorExportInventorModelBase
    Public Property Configuration As Models.JobProcessorExportInventorModelBase
        Get
            Return _configuration
        End Get
        Set(value As Models.JobProcessorExportInventorModelBase)
            ' Object.Equals accepts Nothing on either side, so assigning Nothing when the value is
            ' already Nothing does nothing.
            If Object.Equals(Configuration, value) Then Return

            _configuration = value
        End Set
    End Property

End Class
End Namespace
