Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Inventor
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

    ''' <summary>
    ''' Represents the view model for the <seealso cref="JobProcessorExportInventorPdf"/> entity which is configurable in <seealso cref="JobProcessorConfigurationControl"/>.
    ''' </summary>
    Public Class JobProcessorExportInventorPdfConfigurationControlViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' No code here raises this event. PropertyChanged.Fody weaves notification into the
        ''' property setters.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

        Private Property _sheetRanges As ObservableCollection(Of PrintRangeEnum)

        Public Property SheetRanges As ObservableCollection(Of PrintRangeEnum)
            Get
                ' The list is built lazily on first read and offers only these two print ranges,
                ' not every value of PrintRangeEnum.
                If _sheetRanges Is Nothing Then
                    _sheetRanges = New ObservableCollection(Of PrintRangeEnum)
                    _sheetRanges.Add(PrintRangeEnum.kPrintAllSheets)
                    _sheetRanges.Add(PrintRangeEnum.kPrintCurrentSheet)
                End If
                Return _sheetRanges
            End Get
            Set(ByVal value As ObservableCollection(Of PrintRangeEnum))
                ' Assigning Nothing makes the next read rebuild the two default entries.
                _sheetRanges = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the configuration for <seealso cref="JobProcessorExportInventorPdf"/>
        ''' </summary>
        Public Property Configuration As New JobProcessorExportInventorPdf

#End Region

#Region "Constructors and methods"

        ''' <summary>
        ''' Creates a new instance of <seealso cref="JobProcessorExportInventorPdfConfigurationControlViewModel"/> with no initial values.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Creates a new instance of <seealso cref="JobProcessorExportInventorPdfConfigurationControlViewModel"/> with a given configuration.
        ''' </summary>
        ''' <param name="model">The initial configuration.</param>
        Public Sub New(ByVal model As JobProcessorExportInventorPdf)
            ' This replaces the default instance created by the property initializer.
            Configuration = model
        End Sub

#End Region

    End Class

End Namespace
