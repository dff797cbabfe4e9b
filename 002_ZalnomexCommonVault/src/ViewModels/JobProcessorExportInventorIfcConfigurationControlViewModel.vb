' Holds one JobProcessorExportInventorIfc configuration for a control to bind to, and raises
' PropertyChanged when that whole object is replaced. Edits made inside the configuration object
' are not reported by this class.
Imports System.ComponentModel
Imports System.Windows
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
Public Class JobProcessorExportInventorIfcConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Configuration As JobProcessorExportInventorIfc

    Public Property Configuration As JobProcessorExportInventorIfc
        Get
            Return _Configuration
        End Get
        Set(ByVal value As JobProcessorExportInventorIfc)
            ' The shared Object.Equals accepts Nothing on either side and, unless the model
            ' overrides Equals, compares references, so assigning the same instance again raises
            ' no event.
            If Equals(_Configuration, value) Then Return
            _Configuration = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Configuration)))
        End Set
    End Property

    Public Sub New()
        Configuration = New JobProcessorExportInventorIfc()
    End Sub

    Public Sub New(model As JobProcessorExportInventorIfc)
        ' The fresh default is replaced at once, so passing Nothing leaves Configuration as
        ' Nothing; no listener can be attached during construction.
        Configuration = New JobProcessorExportInventorIfc()
        Configuration = model
    End Sub

    Protected Sub OnPropertyChanged(ByVal eventArgs As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, eventArgs)
    End Sub
End Class
End Namespace
