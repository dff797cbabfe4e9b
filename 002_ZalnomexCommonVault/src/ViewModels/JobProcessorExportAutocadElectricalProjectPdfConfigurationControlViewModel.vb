' Holds the export settings for an AutoCAD Electrical project PDF job so a configuration control
' can bind to them; the constructor keeps nothing from the control it receives, so Configuration
' stays Nothing until assigned from outside.
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls
Namespace ViewModels
    Public Class JobProcessorExportAutocadElectricalProjectPdfConfigurationControlViewModel
        Implements INotifyPropertyChanged

#Region "Properties"
        Public Property Configuration As JobProcessorExportAutocadElectricalProjectPdf
#End Region

#Region "Constructors"
        Public Sub New(mainControl As JobProcessorExportAutocadElectricalProjectPdfConfigurationControl)

        End Sub
#End Region
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    End Class
End Namespace
