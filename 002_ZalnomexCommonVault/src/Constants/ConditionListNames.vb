' Holds fixed label strings made of a prefix such as "Type: ", "Extension: " or "Classification: "
' followed by a name. Each *BaseKey member is a prefix alone, so DocumentExtensionBaseKey & "dwg"
' equals DocumentExtensionDwg. As Public Const members, the values are copied into compiled
' callers, so another assembly sees a changed value only after it is rebuilt.
Namespace Constants
    Public Class ConditionListNames
        Public Const DocumentExtensionBaseKey As String = "Extension: "
        Public Const StateBaseKey As String = "State: "
        ''' <summary>
        ''' StateHistoricalBaseKey does not begin with StateBaseKey: "State: " and "State
        ''' Historical: " differ at the sixth character (colon against space), so a StartsWith test
        ''' on "State: " never matches a historical entry.
        ''' </summary>
        Public Const StateHistoricalBaseKey As String = "State Historical: "
        Public Const CategoryBaseKey As String = "Category: "
        Public Const ProviderBaseKey As String = "Provider: "
        Public Const DocumentTypeBaseKey As String = "Type: "
        ''' <summary>
        ''' DocumentTypeBaseKey and EntityTypeBaseKey hold the same "Type: " string, so a
        ''' document-type value such as Word ("Type: Word") and an entity-type value such as
        ''' EntityTypeFiles ("Type: Files") cannot be told apart by prefix; only the text after it
        ''' differs.
        ''' </summary>
        Public Const EntityTypeBaseKey As String = "Type: "
        Public Const ClassificationBaseKey As String = "Classification: "
        Public Const InventorAndAutocadDrawings = "Type: Inventor and Autocad Drawings"
        Public Const AutocadDrawings = "Type: Autocad Drawings"
        Public Const InventorDrawings = "Type: Inventor Drawings"
        Public Const InventorDrawingsIdw = "Type: Inventor Drawings [idw]"
        Public Const InventorModels = "Type: Inventor Models"
        Public Const InventorParts = "Type: Inventor Parts"
        Public Const InventorAssemblies = "Type: Inventor Assemblies"
        Public Const InventorPresentations = "Type: Inventor Presentations"
        ''' <summary>
        ''' "Type: Inventor" is a prefix of all seven values above that begin that way,
        ''' InventorDrawingsIdw included, so a prefix test on it accepts every one of them while an
        ''' equality test accepts only this entry.
        ''' </summary>
        Public Const InventorDocuments = "Type: Inventor"
        Public Const AutocadElectricalProject = "Type: Autocad Electrical Project"
        Public Const SolidworksParts = "Type: Solidworks Parts"
        Public Const SolidworksAssemblies = "Type: Solidworks Assemblies"
        Public Const SolidworksDrawings = "Type: Solidworks Drawings"
        Public Const Word = "Type: Word"
        Public Const Excel = "Type: Excel"
        Public Const Visio = "Type: Visio"
        Public Const Powerpoint = "Type: Powerpoint"
        Public Const EntityTypeFiles = "Type: Files"
        Public Const EntityTypeItems = "Type: Items"
        Public Const EntityTypeChangeOrders = "Type: Change Orders"
        Public Const EntityTypeFolders = "Type: Folders"
        Public Const EntityTypeCustomObjects = "Type: Custom Objects"
        Public Const DocumentExtensionDwg As String = "Extension: dwg"
        Public Const DocumentExtensionIdw As String = "Extension: idw"
        Public Const ProviderInventor = "Provider: Inventor"
        Public Const ProviderAutocad = "Provider: Autocad"
        Public Const FileClassificationConfigurationFactory As String = "Classification: Configuration Factory"
        Public Const FileClassificationConfigurationMember As String = "Classification: Configuration Member"
        Public Const FileClassificationDesignDocument As String = "Classification: Design Document"
        Public Const FileClassificationDesignPresentation As String = "Classification: Design Presentation"
        Public Const FileClassificationDesignSubstitute As String = "Classification: Design Substitute"
        Public Const FileClassificationDesignVisualization As String = "Classification: Design Visualization"
        Public Const FileClassificationElectricalProject As String = "Classification: Electrical Project"
        Public Const FileClassificationDesignRepresentation As String = "Classification: Design Representation"
        Public Const FileClassificationNone As String = "Classification: None"
    End Class
End Namespace
