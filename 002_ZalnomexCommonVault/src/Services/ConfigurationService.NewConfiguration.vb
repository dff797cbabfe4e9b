' Builds blank job-processor and attachment-collector configuration objects from a display name,
' and gathers mixed configuration objects into one observable collection. ToNewCommonConfiguration
' maps a name to a new instance, presets a few of them, raises OnToNewCommonConfiguration so
' subscribers can see the result, and returns it. ToCommonConfigurations keeps objects that
' already derive from ConfigurationBase and passes every other object through
' ToCommonConfiguration. The caller must set the remaining parameters on each new object after it
' is returned.
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Shared
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Serialization
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Shared

Namespace Services
Partial Public Class ConfigurationService
    Inherits Zalnomex.Common.Services.ConfigurationService

    ''' <summary>
    ''' Several configuration properties have been intercepted and stored inside their associated configuration file. This function checks a name and returns a new configuration based on the name. Parameters have to be added afterwards.
    ''' </summary>
    Public Shared Function ToNewCommonConfiguration(configurationTypeName As String) As Object
        ' Stays Nothing when the name matches no case, and Nothing is then what the event receives
        ' and what the function returns.
        Dim configuration As Object = Nothing

        ' The name is compared against these literal labels. A name that is not listed falls
        ' through without an error, so adding a new configuration type means adding a case here.
        Select Case configurationTypeName
            Case "PreProcessor - File"
                configuration = New JobProcessorPreProcessorFile

            Case "PreProcessor - Item"
                configuration = New JobProcessorPreProcessorItem

            Case "PreProcessor - Change Order"
                configuration = New JobProcessorPreProcessorChangeOrder

            Case "PreProcessor - Custom Object"
                configuration = New JobProcessorPreProcessorCustomObject

            Case "Inventor pdf"
                configuration = New JobProcessorExportInventorPdf

            Case "Inventor pdf3d"
                configuration = New JobProcessorExportInventorPdf3d

            Case "Inventor dwg"
                ' Unlike most cases, the dwg export is given a preset Configuration value from the
                ' inherited ExportInventorDrawingToDwgConfiguration member when it is created.
                configuration = New JobProcessorExportInventorDwg With {
                    .Configuration = ExportInventorDrawingToDwgConfiguration
                }

            Case "Inventor dwg3d"
                configuration = New JobProcessorExportInventorDwg3d

            Case "Inventor dxf"
                ' The dxf export is preset the same way, using
                ' ExportInventorDrawingToDxfConfiguration instead.
                configuration = New JobProcessorExportInventorDxf With {
                    .Configuration = ExportInventorDrawingToDxfConfiguration
                }

            Case "Inventor dwf"
                configuration = New JobProcessorExportInventorDwf

            Case "Inventor rfa"
                configuration = New JobProcessorExportInventorRfa

            Case "Inventor ifc"
                configuration = New JobProcessorExportInventorIfc

            Case "Inventor adsk"
                configuration = New JobProcessorExportInventorAdsk

            Case "Inventor stp"
                configuration = New JobProcessorExportInventorStp

            Case "Inventor sat"
                configuration = New JobProcessorExportInventorSat

            Case "Inventor igs"
                configuration = New JobProcessorExportInventorIgs

            Case "Inventor jt"
                configuration = New JobProcessorExportInventorJt

            Case "Inventor x_t"
                configuration = New JobProcessorExportInventorXt

            Case "Inventor x_b"
                configuration = New JobProcessorExportInventorXb

            Case "Inventor stl"
                configuration = New JobProcessorExportInventorStl

            Case "Inventor obj"
                configuration = New JobProcessorExportInventorObj

            Case "Inventor sheet metal dxf"
                configuration = New JobProcessorExportInventorSheetMetalDxf

            Case "Inventor image"
                configuration = New JobProcessorExportInventorImage

            Case "Inventor print"
                configuration = New JobProcessorInventorPrint

            Case "Item update"
                configuration = New JobProcessorItemUpdate

            Case "Item update definition"
                configuration = New JobProcessorItemUpdateDefinition

            Case "Inventor iLogic"
                configuration = New JobProcessorInventoriLogic

            Case "Image"
                configuration = New JobProcessorExportImage

            Case "Entity to disc - file"
                configuration = New JobProcessorCopyFileToDisc

            Case "Watermark - pdf"
                configuration = New JobProcessorWatermarkPdf

            Case "Autocad dwg"
                configuration = New JobProcessorExportAutocadDwg

            Case "Autocad dxf"
                configuration = New JobProcessorExportAutocadDxf

            Case "Autocad pdf"
                configuration = New JobProcessorExportAutocadPdf

            Case "Autocad electrical project pdf"
                configuration = New JobProcessorExportAutocadElectricalProjectPdf

            Case "Autocad dwf"
                configuration = New JobProcessorExportAutocadDwf

            Case "Entity delete - attachment"
                configuration = New JobProcessorDeleteAttachment

            Case "Detach attachments from item"
                configuration = New JobProcessorDetachAttachmentFromItem
                ' The new object starts with one attachment condition list. That list is the Clone
                ' result, not the shared FileClassificationDesignRepresentationConditionList
                ' object itself. The file variant below is set up the same way.
                DirectCast(configuration, JobProcessorDetachAttachmentFromItem).AttachmentConditionLists.Add(FileClassificationDesignRepresentationConditionList.Clone)

            Case "Detach attachments from file"
                configuration = New JobProcessorDetachAttachmentFromFile
                DirectCast(configuration, JobProcessorDetachAttachmentFromFile).AttachmentConditionLists.Add(FileClassificationDesignRepresentationConditionList.Clone)

            Case "Synchronize attachment with item"
                configuration = New JobProcessorSynchronizeAttachmentWithItem

            Case "Word pdf"
                configuration = New JobProcessorExportWordPdf

            Case "Excel pdf"
                configuration = New JobProcessorExportExcelPdf

            Case "Visio pdf"
                configuration = New JobProcessorExportVisioPdf

            Case "Powerpoint pdf"
                configuration = New JobProcessorExportPowerpointPdf

            Case "Queue jobgroup"
                configuration = New JobProcessorQueueJobGroup

            Case "AttachmentCollectorBase"
                ' The collector types are the only cases that pass an argument to their
                ' constructor, and each passes its own case label.
                configuration = New AttachmentCollectorBase("AttachmentCollectorBase")

            Case "AttachmentCollectorPdf"
                configuration = New AttachmentCollectorPdf("AttachmentCollectorPdf")
                ' The pdf collector starts with the Clone result of the condition list that
                ' ExtensionConditionList returns for "pdf".
                DirectCast(configuration, AttachmentCollectorPdf).AttachmentPropertyConditionLists.Add(ExtensionConditionList("pdf").Clone)

        End Select

        ' Raised after the Select, so subscribers run for every name, including unmatched ones,
        ' and they receive the instance before the caller does.
        RaiseEvent OnToNewCommonConfiguration(configurationTypeName, configuration)

        ' The return type is Object, so callers must cast the result to the concrete configuration
        ' type themselves.
        Return configuration

    End Function

    ''' <summary>
    ''' Produces a new collection in the same order as the input. An empty sequence gives an empty
    ''' collection.
    ''' </summary>
    Public Shared Function ToCommonConfigurations(configurations As IEnumerable(Of Object)) As ObservableCollection(Of Object)
        Dim commonConfigurations As New ObservableCollection(Of Object)

        For Each configuration As Object In configurations
            ' An object that already derives from ConfigurationBase is added as the same
            ' reference, with no conversion.
            If TypeOf configuration Is ConfigurationBase Then
                commonConfigurations.Add(configuration)
            Else
                ' Every other object is replaced by whatever ToCommonConfiguration returns for it,
                ' so the result can contain different objects than the input.
                commonConfigurations.Add(ToCommonConfiguration(configuration))
            End If
        Next configuration

        ' A fresh ObservableCollection is returned on every call, so changes made to it do not
        ' alter the sequence that was passed in.
        Return commonConfigurations
    End Function

End Class
End Namespace
