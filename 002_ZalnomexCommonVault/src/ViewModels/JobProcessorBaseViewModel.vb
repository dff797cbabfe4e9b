' View models to which configuration screens for job processor settings can bind: each class holds
' one configuration model in its Configuration property and gets change notification from the
' PropertyChanged weaver attribute. The Inventor view model also offers the values of the Vault
' VersionGatheringOption enum as a bindable list.
Imports System.Collections.ObjectModel
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

    <AddINotifyPropertyChangedInterface>
    Public Class JobProcessorInventorBaseConfigurationControlViewModel
        ''' <summary>
        ''' No initializer here, so after the parameterless constructor Configuration stays Nothing
        ''' until a caller assigns it.
        ''' </summary>
        Public Property Configuration As JobProcessorInventorBase

        Public Sub New()

        End Sub


        Private Property _versionGatheringOptions As ObservableCollection(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption)

        Public Property VersionGatheringOptions As ObservableCollection(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption)
            Get
                ' The list is built lazily on first read, so every view model gets its own
                ' collection of all enum values without work in the constructor.
                If _versionGatheringOptions Is Nothing Then
                    _versionGatheringOptions = New ObservableCollection(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption)
                    Dim versions = [Enum].GetValues(GetType(Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption))
                    For Each vals In versions
                        _versionGatheringOptions.Add(vals)
                    Next
                End If
                Return _versionGatheringOptions
            End Get
            Set(value As ObservableCollection(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption))
                ' The comparison reads through the getter, so it may first build the default list.
                ' Setting Nothing stores Nothing, and the next read rebuilds the full enum list.
                If Equals(VersionGatheringOptions, value) Then Return
                _versionGatheringOptions = value
            End Set
        End Property
    End Class

    <AddINotifyPropertyChangedInterface>
    Public Class JobProcessorExportWordPdfConfigurationControlViewModel
        ''' <summary>
        ''' A fresh model is created up front, so binding has an object even after the parameterless
        ''' constructor. The other constructor replaces it with the caller's model.
        ''' </summary>
        Public Property Configuration As New JobProcessorExportWordPdf

        Public Sub New()

        End Sub

        Public Sub New(model As JobProcessorExportWordPdf)
            Configuration = model
        End Sub
    End Class

    <AddINotifyPropertyChangedInterface>
    Public Class JobProcessorExportVisioPdfConfigurationControlViewModel
        Public Property Configuration As New JobProcessorExportVisioPdf

        Public Sub New()

        End Sub

        Public Sub New(model As JobProcessorExportVisioPdf)
            Configuration = model
        End Sub
    End Class

    <AddINotifyPropertyChangedInterface>
    Public Class JobProcessorExportWordExcelVisioPdfBaseConfigurationControlViewModel
        ''' <summary>
        ''' Unlike the Word and Visio view models, this one has no default instance, so the
        ''' parameterless constructor leaves Configuration as Nothing.
        ''' </summary>
        Public Property Configuration As JobProcessorExportWordExcelVisioPdfBase

        Public Sub New()

        End Sub

        Public Sub New(model As JobProcessorExportWordExcelVisioPdfBase)
            Configuration = model
        End Sub
    End Class
End Namespace
