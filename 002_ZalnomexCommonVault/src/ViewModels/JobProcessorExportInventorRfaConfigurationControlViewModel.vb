' Holds one JobProcessorExportInventorRfa configuration for a control to bind to, and raises
' PropertyChanged when that whole object is replaced. Edits made inside the configuration object
' are not reported by this class.
Imports System.ComponentModel
Imports System.Windows
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
Public Class JobProcessorExportInventorRfaConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Configuration As JobProcessorExportInventorRfa

    Public Property Configuration As JobProcessorExportInventorRfa
        Get
            Return _Configuration
        End Get
        Set(ByVal value As JobProcessorExportInventorRfa)
            ' The shared Object.Equals tolerates Nothing on either side and, unless the model
            ' overrides Equals, compares references, so re-assigning the current instance stays
            ' silent.
            If Equals(_Configuration, value) Then Return
            _Configuration = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Configuration)))
        End Set
    End Property

    Public Sub New()
        Configuration = New JobProcessorExportInventorRfa()
    End Sub

    Public Sub New(model As JobProcessorExportInventorRfa)
        ' The default is overwritten immediately, so a Nothing argument leaves Configuration as
        ' Nothing; no handler can be subscribed yet.
        Configuration = New JobProcessorExportInventorRfa()
        Configuration = model
    End Sub

    Protected Sub OnPropertyChanged(ByVal eventArgs As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, eventArgs)
    End Sub
End Class
End Namespace
