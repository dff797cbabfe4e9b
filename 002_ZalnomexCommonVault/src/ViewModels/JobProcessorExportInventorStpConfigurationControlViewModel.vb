Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

    ''' <summary>
    ''' Represents the view model for the <seealso cref="JobProcessorExportInventorStp"/> entity which is configurable in <seealso cref="JobProcessorConfigurationControl"/>.
    ''' </summary>
    Public Class JobProcessorExportInventorStpConfigurationControlViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' No code here raises this event. PropertyChanged.Fody weaves notification into the
        ''' property setters.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

        Private Property _applicationProtocolTypes As ObservableCollection(Of StepExportApplicationProtocols)

        Public Property ApplicationProtocolTypes As ObservableCollection(Of StepExportApplicationProtocols)
            Get
                ' The list is filled on first read with every value defined in
                ' StepExportApplicationProtocols, so new enum members appear without changes here.
                If _applicationProtocolTypes Is Nothing Then
                    _applicationProtocolTypes = New ObservableCollection(Of StepExportApplicationProtocols)
                    For Each protocol In [Enum].GetValues(GetType(StepExportApplicationProtocols))
                        ' Enum.GetValues returns an untyped Array, so each item is converted
                        ' before it goes into the typed collection.
                        _applicationProtocolTypes.Add(CType(protocol, StepExportApplicationProtocols))
                    Next
                End If
                Return _applicationProtocolTypes
            End Get
            Set(ByVal value As ObservableCollection(Of StepExportApplicationProtocols))
                ' Assigning Nothing makes the next read rebuild the full list from the enum.
                _applicationProtocolTypes = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the configuration for <seealso cref="JobProcessorExportInventorStp"/>
        ''' </summary>
        Public Property Configuration As New JobProcessorExportInventorStp

#End Region

#Region "Constructors and methods"

        ''' <summary>
        ''' Creates a new instance of <seealso cref="JobProcessorExportInventorStpConfigurationControlViewModel"/> with no initial values.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Creates a new instance of <seealso cref="JobProcessorExportInventorStpConfigurationControlViewModel"/> with a given configuration.
        ''' </summary>
        ''' <param name="model">The initial configuration.</param>
        Public Sub New(ByVal model As JobProcessorExportInventorStp)
            ' This replaces the default instance created by the property initializer.
            Configuration = model
        End Sub

#End Region

    End Class

End Namespace
