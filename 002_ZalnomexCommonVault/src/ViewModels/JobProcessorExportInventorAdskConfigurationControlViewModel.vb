' Wraps a JobProcessorExportInventorAdsk model for a configuration control, and starts from a new
' default model rather than Nothing.
Imports System.ComponentModel


Namespace ViewModels


Public Class JobProcessorExportInventorAdskConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Public Property Configuration As Models.JobProcessorExportInventorAdsk
        Get
            Return _Configuration
        End Get
        Set(value As Models.JobProcessorExportInventorAdsk)
            If Equals(_Configuration, value) Then Return
            _Configuration = value
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private _Configuration As Models.JobProcessorExportInventorAdsk

    Public Sub New()
        Configuration = New Models.JobProcessorExportInventorAdsk
    End Sub

    Public Sub New(ByVal model As Models.JobProcessorExportInventorAdsk)
        ' The default created here is kept only if model equals it; otherwise model replaces it,
        ' and a Nothing model leaves Configuration empty.
        Configuration = New Models.JobProcessorExportInventorAdsk
        Configuration = model
    End Sub

End Class
End Namespace
