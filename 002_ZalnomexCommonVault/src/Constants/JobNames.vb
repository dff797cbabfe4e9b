' Job type names, held as string constants so the rest of the program can refer to them by member
' name. Most application families are built by joining a base key, the shared CreateBaseKey and a
' lowercase format suffix with dots. For example, "Autocad" & "." & "Create" & ".pdf" gives
' "Autocad.Create.pdf". Because these are Const values, the compiler folds each expression into a
' literal and embeds it in every assembly that references it, so a changed value only takes effect
' in code that is recompiled.
Namespace Constants
    Public Class JobNames

        ''' <summary>
        ''' The preprocessor names are plain words with no dots. The same-named members of
        ''' JobProcessorConfigurationNames hold different strings, e.g. "PreProcessFile" here versus
        ''' "PreProcessor - File" there.
        ''' </summary>
        Public Const PreProcessorFile As String = "PreProcessFile"
        Public Const PreProcessorItem As String = "PreProcessItem"
        Public Const PreProcessorChangeOrder As String = "PreProcessChangeOrder"
        Public Const PreProcessorCustomObject As String = "PreProcessCustomObject"

        ''' <summary>
        ''' The Autodesk.Vault names are written out as full literals, not composed. Only the last
        ''' dotted segment, the source file extension, varies.
        ''' </summary>
        Public Const AutodeskPdfDwg As String = "Autodesk.Vault.PDF.Create.dwg"
        Public Const AutodeskPdfIdw As String = "Autodesk.Vault.PDF.Create.idw"

        Public Const AutodeskDwfIpt As String = "Autodesk.Vault.DWF.Create.ipt"
        Public Const AutodeskDwfIam As String = "Autodesk.Vault.DWF.Create.iam"
        Public Const AutodeskDwfIpn As String = "Autodesk.Vault.DWF.Create.ipn"
        Public Const AutodeskDwfIdw As String = "Autodesk.Vault.DWF.Create.idw"
        Public Const AutodeskDwfDwg As String = "Autodesk.Vault.DWF.Create.dwg"
        Public Const AutodeskDwfSldprt As String = "Autodesk.Vault.DWF.Create.sldprt"
        Public Const AutodeskDwfSldasm As String = "Autodesk.Vault.DWF.Create.sldasm"
        Public Const AutodeskDwfSlddrw As String = "Autodesk.Vault.DWF.Create.slddrw"


        Public Const InventorBaseKey As String = "Inventor"
        Public Const CreateBaseKey As String = "Create"
        ''' <summary>
        ''' Built from the literal "Inventor" rather than from InventorBaseKey, so editing
        ''' InventorBaseKey leaves this value and every Inventor.Create.* value unchanged.
        ''' </summary>
        Public Const InventorCreateBaseKey As String = "Inventor." & CreateBaseKey
        ''' <summary>
        ''' Evaluates to "Inventor.Create.pdf". The members below differ only in their suffix.
        ''' </summary>
        Public Const InventorCreatePdf As String = InventorCreateBaseKey & ".pdf"
        Public Const InventorCreatePdf3d As String = InventorCreateBaseKey & ".pdf3d"
        Public Const InventorCreateDwf As String = InventorCreateBaseKey & ".dwf"
        Public Const InventorCreateStp As String = InventorCreateBaseKey & ".stp"
        Public Const InventorCreateSat As String = InventorCreateBaseKey & ".sat"
        Public Const InventorCreateIgs As String = InventorCreateBaseKey & ".igs"
        Public Const InventorCreateJt As String = InventorCreateBaseKey & ".jt"
        ''' <summary>
        ''' The suffixes keep their underscore, giving "Inventor.Create.x_t" and
        ''' "Inventor.Create.x_b".
        ''' </summary>
        Public Const InventorCreateXt As String = InventorCreateBaseKey & ".x_t"
        Public Const InventorCreateXb As String = InventorCreateBaseKey & ".x_b"
        Public Const InventorCreateObj As String = InventorCreateBaseKey & ".obj"
        Public Const InventorCreateStl As String = InventorCreateBaseKey & ".stl"
        ''' <summary>
        ''' Has a two-segment suffix, giving "Inventor.Create.SheetMetal.dxf", and keeps mixed case,
        ''' unlike the other suffixes.
        ''' </summary>
        Public Const InventorCreateSheetMetalDxf As String = InventorCreateBaseKey & ".SheetMetal.dxf"
        Public Const InventorCreateDwg As String = InventorCreateBaseKey & ".dwg"
        Public Const InventorCreateDwg3d As String = InventorCreateBaseKey & ".dwg3d"
        Public Const InventorCreateDxf As String = InventorCreateBaseKey & ".dxf"
        Public Const InventorCreateImage As String = InventorCreateBaseKey & ".image"
        Public Const InventorCreateRfa As String = InventorCreateBaseKey & ".rfa"
        Public Const InventorCreateIfc As String = InventorCreateBaseKey & ".ifc"
        Public Const InventorCreateAdsk As String = InventorCreateBaseKey & ".adsk"
        ''' <summary>
        ''' Not under Create. It yields "Inventor.print" from literals, while InventoriLogic yields
        ''' "Inventor.iLogic" from InventorBaseKey.
        ''' </summary>
        Public Const InventorPrint As String = "Inventor" & ".print"
        Public Const InventoriLogic As String = InventorBaseKey & ".iLogic"


        Public Const AutocadBaseKey As String = "Autocad"
        ''' <summary>
        ''' Unlike the Inventor chain, this one reuses its own base key, giving "Autocad.Create".
        ''' </summary>
        Public Const AutocadCreateBaseKey As String = AutocadBaseKey & "." & CreateBaseKey
        Public Const AutocadCreatePdf As String = AutocadCreateBaseKey & ".pdf"
        Public Const AutocadCreateDwf As String = AutocadCreateBaseKey & ".dwf"
        Public Const AutocadCreateDxf As String = AutocadCreateBaseKey & ".dxf"
        Public Const AutocadCreateDwg As String = AutocadCreateBaseKey & ".dwg"
        ''' <summary>
        ''' Evaluates to "Autocad.Create.ElectricalProject.pdf".
        ''' </summary>
        Public Const AutocadCreateElectricalProjectPdf As String = AutocadCreateBaseKey & ".ElectricalProject.pdf"

        Public Const ImageBaseKey As String = "Image"
        ''' <summary>
        ''' Gives "Image.Create". No format-specific Image constant is defined in this class.
        ''' </summary>
        Public Const ImageCreateBaseKey As String = ImageBaseKey & "." & CreateBaseKey


        Public Const WordBaseKey As String = "Word"
        Public Const WordCreateBaseKey As String = WordBaseKey & "." & CreateBaseKey
        ''' <summary>
        ''' Each Office family follows the same three-part pattern, e.g. "Word.Create.pdf", and only
        ''' PDF targets exist for them.
        ''' </summary>
        Public Const WordCreatePdf As String = WordCreateBaseKey & ".pdf"

        Public Const ExcelBaseKey As String = "Excel"
        Public Const ExcelCreateBaseKey As String = ExcelBaseKey & "." & CreateBaseKey
        Public Const ExcelCreatePdf As String = ExcelCreateBaseKey & ".pdf"

        Public Const VisioBaseKey As String = "Visio"
        Public Const VisioCreateBaseKey As String = VisioBaseKey & "." & CreateBaseKey
        Public Const VisioCreatePdf As String = VisioCreateBaseKey & ".pdf"

        Public Const PowerpointBaseKey As String = "Powerpoint"
        Public Const PowerpointCreateBaseKey As String = PowerpointBaseKey & "." & CreateBaseKey
        Public Const PowerpointCreatePdf As String = PowerpointCreateBaseKey & ".pdf"

        ''' <summary>
        ''' Entity jobs use a two-segment form, such as "EntityToDisc.File", rather than the Create
        ''' pattern.
        ''' </summary>
        Public Const CopyFileToDisc As String = "EntityToDisc.File"
        Public Const DeleteAttachment As String = "EntityDelete.Attachment"

        Public Const WatermarkBaseKey As String = "Watermark"
        ''' <summary>
        ''' Evaluates to "Watermark.pdf", with no Create segment.
        ''' </summary>
        Public Const WatermarkPdf As String = WatermarkBaseKey & ".pdf"

        Public Const ItemBaseKey As String = "Item"
        ''' <summary>
        ''' This suffix already starts with its dot, so ItemUpdate joins without a separator. "Item"
        ''' &amp; ".Update" gives "Item.Update", and ItemUpdateDefinition gives
        ''' "Item.Update.Definition".
        ''' </summary>
        Public Const ItemUpdateBaseKey As String = ".Update"
        Public Const ItemUpdate As String = ItemBaseKey & ItemUpdateBaseKey
        Public Const ItemUpdateDefinition As String = ItemUpdate & ".Definition"

        Public Const SynchronizeAttachmentWithItem As String = "SynchronizeAttachmentWithItem"
        Public Const DetachAttachmentsFromItem As String = "DetachAttachmentsFromItem"
        Public Const DetachAttachmentsFromFile As String = "DetachAttachmentsFromFile"

        ''' <summary>
        ''' The iConnect names are full literals. The value for iConnectItemsStateChange ends in
        ''' "StatusUpdate".
        ''' </summary>
        Public Const iConnectDocument As String = "iConnect.Jobserver.Addin.Documents.Connect"
        Public Const iConnectItems As String = "iConnect.Jobserver.Addin.Items.Connect"
        Public Const iConnectItemsStateChange As String = "iConnect.Jobserver.Addin.Items.StatusUpdate"
        Public Const iConnectChangeOrder As String = "iConnect.Jobserver.Addin.ChangeOrder.Connect"

        ''' <summary>
        ''' Ends with its own dot, so ScheduledJobRoute is "Scheduled.Job.Route", the same text as
        ''' JobScheduledConfigurationNames.JobRoute.
        ''' </summary>
        Public Const ScheduledBaseKey As String = "Scheduled."
        Public Const ScheduledJobRoute As String = ScheduledBaseKey & "Job.Route"
        Public Const ScheduledJobPurge As String = ScheduledBaseKey & "Job.Purge"

        Public Const QueueJobGroup As String = "QueueJobGroup"

    End Class
End Namespace
