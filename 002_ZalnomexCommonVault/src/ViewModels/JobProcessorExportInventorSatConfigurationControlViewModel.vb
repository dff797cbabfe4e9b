Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

    ''' <summary>
    ''' Represents the view model for the <seealso cref="JobProcessorExportInventorSat"/> entity which is configurable in <seealso cref="JobProcessorConfigurationControl"/>.
    ''' </summary>
    Public Class JobProcessorExportInventorSatConfigurationControlViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' No code here raises this event. PropertyChanged.Fody weaves notification into the
        ''' property setters for the bound Configuration.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the configuration for <seealso cref="JobProcessorExportInventorSat"/>
        ''' </summary>
        Public Property Configuration As New JobProcessorExportInventorSat

#End Region

#Region "Constructors and methods"

        ''' <summary>
        ''' Creates a new instance of <seealso cref="JobProcessorExportInventorSatConfigurationControlViewModel"/> with no initial values.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Creates a new instance of <seealso cref="JobProcessorExportInventorSatConfigurationControlViewModel"/> with a given configuration.
        ''' </summary>
        ''' <param name="model">The initial configuration.</param>
        Public Sub New(ByVal model As JobProcessorExportInventorSat)
            ' This replaces the default instance created by the property initializer with the
            ' configuration being edited.
            Configuration = model
        End Sub

#End Region

    End Class

End Namespace
