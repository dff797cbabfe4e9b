' Configuration names as readable, space-separated strings. Most parallel a member of JobNames but
' are spelled differently, e.g. "Inventor pdf" here against "Inventor.Create.pdf" there. A string
' comparison between the two sets never matches, so code has to use the class whose form it
' stores.
Namespace Constants
    Public Class JobProcessorConfigurationNames

        ''' <summary>
        ''' The preprocessor names separate their parts with " - ", so the exact spacing is part of
        ''' the value.
        ''' </summary>
        Public Const PreProcessorFile As String = "PreProcessor - File"
        Public Const PreProcessorItem As String = "PreProcessor - Item"
        Public Const PreProcessorChangeOrder As String = "PreProcessor - Change Order"
        Public Const PreProcessorCustomObject As String = "PreProcessor - Custom Object"

        Public Const InventorPdf As String = "Inventor pdf"
        Public Const InventorPdf3d As String = "Inventor pdf3d"
        Public Const InventorDwg As String = "Inventor dwg"
        Public Const InventorDwg3d As String = "Inventor dwg3d"
        Public Const InventorDxf As String = "Inventor dxf"
        Public Const InventorDwf As String = "Inventor dwf"
        Public Const InventorRfa As String = "Inventor rfa"
        Public Const InventorIfc As String = "Inventor ifc"
        Public Const InventorAdsk As String = "Inventor adsk"
        Public Const InventorStp As String = "Inventor stp"
        Public Const InventorSat As String = "Inventor sat"
        Public Const InventorIgs As String = "Inventor igs"
        Public Const InventorJt As String = "Inventor jt"
        Public Const InventorXt As String = "Inventor x_t"
        Public Const InventorXb As String = "Inventor x_b"
        Public Const InventorObj As String = "Inventor obj"
        Public Const InventorStl As String = "Inventor stl"
        ''' <summary>
        ''' Written as lowercase "sheet metal dxf" with spaces, unlike the mixed-case SheetMetal
        ''' segment in JobNames.
        ''' </summary>
        Public Const InventorSheetMetalDxf As String = "Inventor sheet metal dxf"
        Public Const InventorPrint As String = "Inventor print"
        Public Const InventoriLogic As String = "Inventor iLogic"
        Public Const InventorImage As String = "Inventor image"
        ''' <summary>
        ''' A bare "Image", distinct from InventorImage, which holds "Inventor image".
        ''' </summary>
        Public Const Image As String = "Image"
        ''' <summary>
        ''' CopyFileToDisc and CopyFileToDiscLegacy hold identical text, "Entity to disc - file", so
        ''' a stored name equals both. CopyFileToDiscNew holds the different string "Copy file to
        ''' disc".
        ''' </summary>
        Public Const CopyFileToDisc As String = "Entity to disc - file"
        Public Const CopyFileToDiscNew As String = "Copy file to disc"
        Public Const CopyFileToDiscLegacy As String = "Entity to disc - file"
        Public Const DeleteAttachment As String = "Entity delete - attachment"

        Public Const WatermarkPdf As String = "Watermark - pdf"

        Public Const DetachAttachmentsFromItem As String = "Detach attachments from item"
        Public Const DetachAttachmentsFromFile As String = "Detach attachments from file"

        Public Const SynchronizeAttachmentWithItem As String = "Synchronize attachment with item"

        Public Const AutocadPdf As String = "Autocad pdf"
        Public Const AutocadDwg As String = "Autocad dwg"
        Public Const AutocadDxf As String = "Autocad dxf"
        Public Const AutocadDwf As String = "Autocad dwf"
        Public Const AutocadElectricalProjectPdf As String = "Autocad electrical project pdf"

        Public Const WordPdf As String = "Word pdf"
        Public Const ExcelPdf As String = "Excel pdf"
        Public Const VisioPdf As String = "Visio pdf"
        Public Const PowerpointPdf As String = "Powerpoint pdf"

        Public Const ItemUpdate As String = "Item update"
        Public Const ItemUpdateDefinition As String = "Item update definition"

        ''' <summary>
        ''' Here "jobgroup" is one lowercase word, whereas JobNames.QueueJobGroup is
        ''' "QueueJobGroup".
        ''' </summary>
        Public Const QueueJobGroup As String = "Queue jobgroup"

    End Class

End Namespace
