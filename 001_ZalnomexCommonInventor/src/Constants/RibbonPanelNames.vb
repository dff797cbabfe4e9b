' Holds a readable name and an identifier string for each ribbon panel, as Public Const strings
' grouped by document type and then by environment or tab. The class has no methods and no state.
' Constants come in pairs: one ending in Name and one ending in Id, with the same prefix. The
' constant's own name records the document type, tab or environment, and panel, while the value
' holds only the text. Many Id values recur across groups, so an Id alone does not show which
' group it was taken from. VB copies Const values into the calling code when that code is
' compiled, so a changed value only reaches other assemblies once they are rebuilt.
Namespace Constants

    ''' <summary>
    ''' Has only Const members, so callers read it through the class name, as in
    ''' RibbonPanelNames.Part_Sketch_ConstrainId, and never need an instance. Member names follow
    ''' the pattern document type, then environment or tab, then panel, then Name or Id. For
    ''' example, Part_SheetMetal_FlatPatternName and Part_SheetMetal_FlatPatternId describe one
    ''' panel. Name values such as "Sketch", "Create", "Manage" and "Exit" repeat across many
    ''' groups, so a Name value cannot tell one panel from another on its own.
    ''' </summary>
    Public Class RibbonPanelNames

        'Document Type: ZeroDoc
        'Tab: Get Started
        Public Const ZeroDoc_GetStarted_LaunchName As String = "Launch"
        ''' <summary>
        ''' The Launch, My Home, New Features and Videos and Tutorials Ids in this group have
        ''' exactly the same values as the matching Get Started constants of the Part, Assembly,
        ''' Drawing, Presentation, iFeatures and UnknownDocument groups. Any of these constants
        ''' therefore yields the same string, whichever document type's constant a caller picks.
        ''' </summary>
        Public Const ZeroDoc_GetStarted_LaunchId As String = "id_Panel_Launch"
        Public Const ZeroDoc_GetStarted_MyHomeName As String = "My Home"
        Public Const ZeroDoc_GetStarted_MyHomeId As String = "id_Panel_MyHome"
        Public Const ZeroDoc_GetStarted_NewFeaturesName As String = "New Features"
        Public Const ZeroDoc_GetStarted_NewFeaturesId As String = "id_Panel_GetStartedWhatsNew"
        Public Const ZeroDoc_GetStarted_VideosandTutorialsName As String = "Videos and Tutorials"
        Public Const ZeroDoc_GetStarted_VideosandTutorialsId As String = "id_Panel_Tutorial"
        Public Const ZeroDoc_GetStarted_WindowsName As String = "Windows"
        ''' <summary>
        ''' Every Windows constant here has this same value, including the View-tab ones of Part,
        ''' Assembly, Drawing, Presentation, iFeatures and UnknownDocument. This is the only one
        ''' filed under Get Started, which shows that the tab segment in a constant's name does not
        ''' change its Id value.
        ''' </summary>
        Public Const ZeroDoc_GetStarted_WindowsId As String = "id_PanelP_ViewWindow"
        'Tab: Tools
        Public Const ZeroDoc_Tools_OptionsName As String = "Options"
        ''' <summary>
        ''' The Options Id is the same for the ZeroDoc, Part, Assembly, Drawing, Presentation,
        ''' iFeatures and UnknownDocument Tools groups. Any of those constants can stand in for
        ''' another without changing the string used.
        ''' </summary>
        Public Const ZeroDoc_Tools_OptionsId As String = "id_PanelP_ToolsOptions"
        Public Const ZeroDoc_Tools_ContentCenterName As String = "Content Center"
        ''' <summary>
        ''' Unlike Options, the Content Center Id differs for each document type: ZeroDoc, Part,
        ''' Assembly, Drawing, Presentation, iFeatures and UnknownDocument each have their own
        ''' value. Picking the constant from the wrong document type's group therefore gives a
        ''' different string.
        ''' </summary>
        Public Const ZeroDoc_Tools_ContentCenterId As String = "id_PanelZ_ToolsContentCenter"
        Public Const ZeroDoc_Tools_iLogicName As String = "iLogic"
        ''' <summary>
        ''' This value does not start with "id_", unlike nearly every other Id in the class. Code
        ''' that picks out Ids by that prefix would pass over it. The same value is used for the
        ''' ZeroDoc Tools, Part Manage, Assembly Manage and Drawing Manage iLogic constants.
        ''' </summary>
        Public Const ZeroDoc_Tools_iLogicId As String = "iLogic.RibbonPanel"
        Public Const ZeroDoc_Tools_WebName As String = "Web"
        ''' <summary>
        ''' One Web Id value sits under three different tab segments. It appears under Tools for
        ''' ZeroDoc, Presentation, iFeatures and UnknownDocument, under Collaborate for Part and
        ''' Assembly, and under Manage for Drawing.
        ''' </summary>
        Public Const ZeroDoc_Tools_WebId As String = "id_PanelP_ToolsWebTools"
        'Tab: Collaborate
        Public Const ZeroDoc_Collaborate_ShareName As String = "Share"
        ''' <summary>
        ''' Every Collaborate Share Id in the class has this value, for all seven document-type
        ''' groups that define one.
        ''' </summary>
        Public Const ZeroDoc_Collaborate_ShareId As String = "id_Panel_OnlineDocument"

        'Document type: Part
        'Environment: Sheet Metal
        'Tab: Home
        Public Const Part_SheetMetal_SketchName As String = "Sketch"
        ''' <summary>
        ''' The Sheet Metal, Flat Pattern, 3D Model and Sketch groups of Part all give their Sketch
        ''' panel this same Id. The Assembly Sketch constants use a different value, and so do the
        ''' Drawing ones, so the Sketch Id depends on document type but not on the Part environment.
        ''' </summary>
        Public Const Part_SheetMetal_SketchId As String = "id_PanelP_Model2DSketchCreate"
        Public Const Part_SheetMetal_CreateName As String = "Create"
        ''' <summary>
        ''' The Create, Modify, Pattern, Setup and Flat Pattern Ids of this group contain
        ''' "SheetMetal" and appear nowhere else. The Sketch, Work Features, Parameters and Measure
        ''' Ids are the same values the Part 3D Model group uses.
        ''' </summary>
        Public Const Part_SheetMetal_CreateId As String = "id_PanelP_SheetMetalCreate"
        Public Const Part_SheetMetal_ModifyName As String = "Modify"
        Public Const Part_SheetMetal_ModifyId As String = "id_PanelP_SheetMetalModify"
        Public Const Part_SheetMetal_WorkFeaturesName As String = "Work Features"
        ''' <summary>
        ''' Every Work Features constant in the class has this value. That covers the Part Sheet
        ''' Metal, Flat Pattern, 3D Model, 3DSketch, Edit Base Solid, 3D Print and Freeform groups,
        ''' and the Assembly Assemble, 3DModel and Weld groups.
        ''' </summary>
        Public Const Part_SheetMetal_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"
        Public Const Part_SheetMetal_PatternName As String = "Pattern"
        Public Const Part_SheetMetal_PatternId As String = "id_PanelP_SheetMetalPattern"
        Public Const Part_SheetMetal_SetupName As String = "Setup"
        ''' <summary>
        ''' The name is "Setup" but the Id ends in SheetMetalManage. A panel's Name and the wording
        ''' inside its Id need not agree, so one cannot be built from the other.
        ''' </summary>
        Public Const Part_SheetMetal_SetupId As String = "id_PanelP_SheetMetalManage"
        Public Const Part_SheetMetal_FlatPatternName As String = "Flat Pattern"
        ''' <summary>
        ''' Pairs with the Flat Pattern environment below. There the "Folded Part" panel has an Id
        ''' ending in FlatPatternExit, and that group has no constant named Exit.
        ''' </summary>
        Public Const Part_SheetMetal_FlatPatternId As String = "id_PanelP_SheetMetalManageUnfold"
        Public Const Part_SheetMetal_ParametersName As String = "Parameters"
        ''' <summary>
        ''' This Parameters Id is shared by the Part Sheet Metal, 3D Model, Sketch, Inspect, Manage,
        ''' 3DSketch and Route groups, by Assembly Tube and Pipe and Pipe Run, and by Drawing
        ''' Manage. The Assembly 3DModel and Weld Parameters constants use other values, so the name
        ''' "Parameters" maps to three distinct Ids.
        ''' </summary>
        Public Const Part_SheetMetal_ParametersId As String = "id_PanelP_ToolsParameters"
        Public Const Part_SheetMetal_MeasureName As String = "Measure"
        ''' <summary>
        ''' The name "Measure" maps to six different Ids across the class. Part Tools-style Measure
        ''' constants use this value and Part Inspect uses an Analysis-based one. Assembly has its
        ''' own Tools and Analysis pair, Drawing has its own Tools value, and Drawing Review has a
        ''' separate one.
        ''' </summary>
        Public Const Part_SheetMetal_MeasureId As String = "id_PanelP_ToolsMeasure"

        'Document type: Part
        'Environment: Flat Pattern
        'Tab: Home
        Public Const Part_FlatPattern_SketchName As String = "Sketch"
        ''' <summary>
        ''' The Sketch Id is the same value as in the Sheet Metal group. Create, Modify, Pattern,
        ''' Insert and Manage get Ids containing "FlatPattern" that are used only in this group.
        ''' </summary>
        Public Const Part_FlatPattern_SketchId As String = "id_PanelP_Model2DSketchCreate"
        Public Const Part_FlatPattern_CreateName As String = "Create"
        Public Const Part_FlatPattern_CreateId As String = "id_PanelP_FlatPatternCreate"
        Public Const Part_FlatPattern_ModifyName As String = "Modify"
        Public Const Part_FlatPattern_ModifyId As String = "id_PanelP_FlatPatternModify"
        Public Const Part_FlatPattern_WorkFeaturesName As String = "Work Features"
        Public Const Part_FlatPattern_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"
        Public Const Part_FlatPattern_PatternName As String = "Pattern"
        Public Const Part_FlatPattern_PatternId As String = "id_PanelP_FlatPatternPattern"
        Public Const Part_FlatPattern_InsertName As String = "Insert"
        Public Const Part_FlatPattern_InsertId As String = "id_PanelP_FlatPatternInsert"
        Public Const Part_FlatPattern_ManageName As String = "Manage"
        Public Const Part_FlatPattern_ManageId As String = "id_PanelP_FlatPatternManage"
        Public Const Part_FlatPattern_FoldedPartName As String = "Folded Part"
        ''' <summary>
        ''' The only Id in this group that contains "Exit" is attached to the "Folded Part" name
        ''' rather than to a constant named Exit.
        ''' </summary>
        Public Const Part_FlatPattern_FoldedPartId As String = "id_PanelP_FlatPatternExit"

        'Document type: Part
        'Environment: 3D Model
        'Tab: Home
        Public Const Part_3DModel_SketchName As String = "Sketch"
        Public Const Part_3DModel_SketchId As String = "id_PanelP_Model2DSketchCreate"
        Public Const Part_3DModel_PrimitivesName As String = "Primitives"
        ''' <summary>
        ''' Primitives appears only in the Part 3D Model group, so no other constant shares this
        ''' value.
        ''' </summary>
        Public Const Part_3DModel_PrimitivesId As String = "id_PanelP_ModelPrimitives"
        Public Const Part_3DModel_CreateName As String = "Create"
        Public Const Part_3DModel_CreateId As String = "id_PanelP_ModelCreate"
        Public Const Part_3DModel_ModifyName As String = "Modify"
        Public Const Part_3DModel_ModifyId As String = "id_PanelP_ModelModify"
        Public Const Part_3DModel_ExploreName As String = "Explore"
        Public Const Part_3DModel_ExploreId As String = "id_PanelP_ModelExplore"
        Public Const Part_3DModel_WorkFeaturesName As String = "Work Features"
        Public Const Part_3DModel_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"
        Public Const Part_3DModel_PatternName As String = "Pattern"
        Public Const Part_3DModel_PatternId As String = "id_PanelP_ModelPattern"
        Public Const Part_3DModel_CreateFreeformName As String = "Create Freeform"
        ''' <summary>
        ''' Same value as Part_Freeform_CreateFreeformId, which belongs to the Freeform tab group
        ''' further down.
        ''' </summary>
        Public Const Part_3DModel_CreateFreeformId As String = "id_PanelP_FreeformCreate"
        Public Const Part_3DModel_SurfaceName As String = "Surface"
        Public Const Part_3DModel_SurfaceId As String = "id_PanelP_ModelSurface"
        Public Const Part_3DModel_ParametersName As String = "Parameters"
        Public Const Part_3DModel_ParametersId As String = "id_PanelP_ToolsParameters"
        Public Const Part_3DModel_PlasticPartName As String = "Plastic Part"
        Public Const Part_3DModel_PlasticPartId As String = "id_PanelP_PlasticPart"
        Public Const Part_3DModel_MeasureName As String = "Measure"
        Public Const Part_3DModel_MeasureId As String = "id_PanelP_ToolsMeasure"
        Public Const Part_3DModel_InsertName As String = "Insert"
        ''' <summary>
        ''' Same Insert value as Part_Manage_InsertId. The Part Sketch, 3DSketch and Flat Pattern
        ''' Insert constants each use a different value.
        ''' </summary>
        Public Const Part_3DModel_InsertId As String = "id_PanelP_ToolsInsert"
        Public Const Part_3DModel_HarnessName As String = "Harness"
        Public Const Part_3DModel_HarnessId As String = "id_PanelP_ModelHarness"
        Public Const Part_3DModel_iPartiAssemblyName As String = "iPart/iAssembly"
        ''' <summary>
        ''' The value is shared with Assembly_Assemble_iPartiAssemblyId, so a Part and an Assembly
        ''' constant give the same string here. The Tube and Pipe iPart/iAssembly constant has its
        ''' own value.
        ''' </summary>
        Public Const Part_3DModel_iPartiAssemblyId As String = "id_PanelA_AssembleIPartIAssembly"
        Public Const Part_3DModel_SimulationName As String = "Simulation"
        ''' <summary>
        ''' The name "Simulation" is paired with an Id built from Analysis and FEA, not from the
        ''' word Simulation.
        ''' </summary>
        Public Const Part_3DModel_SimulationId As String = "id_PanelP_AnalysisFEA"
        Public Const Part_3DModel_ConvertName As String = "Convert"
        ''' <summary>
        ''' The Convert and 3D Print values here match the Part Environments tab constants exactly.
        ''' The Assembly Environments Convert and 3D Print constants use different values.
        ''' </summary>
        Public Const Part_3DModel_ConvertId As String = "id_PanelP_ConvertSheetMetal"
        Public Const Part_3DModel_3DPrintName As String = "3D Print"
        Public Const Part_3DModel_3DPrintId As String = "id_PanelP_3DPrint"

        'Document type: Part
        'Environment: Sketch
        'Tab: Home
        Public Const Part_Sketch_SketchName As String = "Sketch"
        ''' <summary>
        ''' Only this group's Sketch, Parameters and Insert Ids are shared with other groups.
        ''' Create, Modify, Pattern, Constrain, Layout, Format and Return to 3D carry Ids used
        ''' nowhere else.
        ''' </summary>
        Public Const Part_Sketch_SketchId As String = "id_PanelP_Model2DSketchCreate"
        Public Const Part_Sketch_CreateName As String = "Create"
        Public Const Part_Sketch_CreateId As String = "id_PanelP_2DSketchDraw"
        Public Const Part_Sketch_ModifyName As String = "Modify"
        Public Const Part_Sketch_ModifyId As String = "id_PanelP_2DSketchModify"
        Public Const Part_Sketch_PatternName As String = "Pattern"
        Public Const Part_Sketch_PatternId As String = "id_PanelP_2DSketchPattern"
        Public Const Part_Sketch_ConstrainName As String = "Constrain"
        Public Const Part_Sketch_ConstrainId As String = "id_PanelP_2DSketchConstrain"
        Public Const Part_Sketch_LayoutName As String = "Layout"
        Public Const Part_Sketch_LayoutId As String = "id_PanelP_2DSketchLayout"
        Public Const Part_Sketch_InsertName As String = "Insert"
        ''' <summary>
        ''' This Insert Id uses the same value in the Part, Assembly and Drawing sketch groups.
        ''' Their other sketch panel Ids differ from one document type to the next, so Insert is the
        ''' exception.
        ''' </summary>
        Public Const Part_Sketch_InsertId As String = "id_PanelA_2DSketchInsert"
        Public Const Part_Sketch_FormatName As String = "Format"
        Public Const Part_Sketch_FormatId As String = "id_PanelP_2DSketchFormat"
        Public Const Part_Sketch_Returnto3DName As String = "Return to 3D"
        ''' <summary>
        ''' Leaving the Part 2D sketch has two constants: this Return to 3D panel, and the separate
        ''' Part_Exit2DSketch pair with its own Id.
        ''' </summary>
        Public Const Part_Sketch_Returnto3DId As String = "id_PanelP_2DSketchReturnTo3D"
        Public Const Part_Sketch_ParametersName As String = "Parameters"
        Public Const Part_Sketch_ParametersId As String = "id_PanelP_ToolsParameters"
        'Tab: Inspect
        Public Const Part_Inspect_MeasureName As String = "Measure"
        ''' <summary>
        ''' The Part Inspect Measure Id is not the same value as the Part Tools Measure Id. Two Part
        ''' constants named Measure therefore yield different strings.
        ''' </summary>
        Public Const Part_Inspect_MeasureId As String = "id_PanelP_AnalysisMeasure"
        Public Const Part_Inspect_AnalysisName As String = "Analysis"
        ''' <summary>
        ''' The same panel word appears in the Assembly Inspect Interference Id, but with the
        ''' Assembly-style letter. The two strings are different, and the names "Analysis" and
        ''' "Interference" differ too.
        ''' </summary>
        Public Const Part_Inspect_AnalysisId As String = "id_PanelP_ToolsAnalysis"
        Public Const Part_Inspect_AutoLimitsName As String = "AutoLimits"
        Public Const Part_Inspect_AutoLimitsId As String = "id_PanelP_ToolsAutoLimits"
        Public Const Part_Inspect_ParametersName As String = "Parameters"
        Public Const Part_Inspect_ParametersId As String = "id_PanelP_ToolsParameters"
        'Tab: Tools
        Public Const Part_Tools_BeginName As String = "Begin"
        ''' <summary>
        ''' Part has two constants named "Begin" with different Ids: this Tools one, and
        ''' Part_Environments_BeginId. Code choosing between them must go by the constant, not by
        ''' the name text.
        ''' </summary>
        Public Const Part_Tools_BeginId As String = "id_PanelP_ToolsEnvironments"
        Public Const Part_Tools_MeasureName As String = "Measure"
        Public Const Part_Tools_MeasureId As String = "id_PanelP_ToolsMeasure"
        Public Const Part_Tools_MaterialandAppearanceName As String = "Material and Appearance"
        ''' <summary>
        ''' Same value as the Assembly Tools Material and Appearance constant.
        ''' </summary>
        Public Const Part_Tools_MaterialandAppearanceId As String = "id_PanelP_ToolsMaterial"
        Public Const Part_Tools_OptionsName As String = "Options"
        Public Const Part_Tools_OptionsId As String = "id_PanelP_ToolsOptions"
        Public Const Part_Tools_ClipboardName As String = "Clipboard"
        ''' <summary>
        ''' The Clipboard Id is the same for the Part, Assembly, Drawing, Presentation and
        ''' UnknownDocument Tools groups. The ZeroDoc and iFeatures groups define no Clipboard
        ''' constant.
        ''' </summary>
        Public Const Part_Tools_ClipboardId As String = "id_PanelP_ToolsClipboard"
        Public Const Part_Tools_FindName As String = "Find"
        ''' <summary>
        ''' The Find Id is shared by the Part, Assembly and iFeatures Tools groups, and those are
        ''' the only groups with a Find constant.
        ''' </summary>
        Public Const Part_Tools_FindId As String = "id_PanelP_ToolsFind"
        'Tab: Manage
        Public Const Part_Manage_UpdateName As String = "Update"
        ''' <summary>
        ''' Part and Drawing Manage share this Update value, while Assembly Manage has its own.
        ''' </summary>
        Public Const Part_Manage_UpdateId As String = "id_PanelP_ToolsUpdate"
        Public Const Part_Manage_ParametersName As String = "Parameters"
        Public Const Part_Manage_ParametersId As String = "id_PanelP_ToolsParameters"
        Public Const Part_Manage_StylesandStandardsName As String = "Styles and Standards"
        ''' <summary>
        ''' The Styles and Standards Id is distinct for Part, Assembly, Drawing and Presentation.
        ''' None of these four constants can replace another.
        ''' </summary>
        Public Const Part_Manage_StylesandStandardsId As String = "id_PanelP_ToolsStylesAndStandards"
        Public Const Part_Manage_InsertName As String = "Insert"
        Public Const Part_Manage_InsertId As String = "id_PanelP_ToolsInsert"
        Public Const Part_Manage_PointCloudName As String = "Point Cloud"
        ''' <summary>
        ''' Part and Assembly Manage both use this Point Cloud value.
        ''' </summary>
        Public Const Part_Manage_PointCloudId As String = "id_PanelP_ToolsPointCloud"
        Public Const Part_Manage_LayoutName As String = "Layout"
        ''' <summary>
        ''' Part has two Layout constants: this Manage one, and the Sketch one, which has a
        ''' different Id.
        ''' </summary>
        Public Const Part_Manage_LayoutId As String = "id_PanelP_ToolsLayout"
        Public Const Part_Manage_AuthorName As String = "Author"
        Public Const Part_Manage_AuthorId As String = "id_PanelP_ToolsAuthor"
        Public Const Part_Manage_iLogicName As String = "iLogic"
        Public Const Part_Manage_iLogicId As String = "iLogic.RibbonPanel"
        Public Const Part_Manage_ContentCenterName As String = "Content Center"
        ''' <summary>
        ''' This is Part's own Content Center value. It is not the ZeroDoc value.
        ''' </summary>
        Public Const Part_Manage_ContentCenterId As String = "id_PanelP_ToolsContentCenter"
        'Tab: View
        Public Const Part_View_VisibilityName As String = "Visibility"
        ''' <summary>
        ''' Part and Assembly Visibility Ids differ. The Cable and Harness group has a third
        ''' Visibility value.
        ''' </summary>
        Public Const Part_View_VisibilityId As String = "id_PanelP_ViewVisibility"
        Public Const Part_View_AppearanceName As String = "Appearance"
        ''' <summary>
        ''' Part, Assembly and Presentation share this Appearance Id. iFeatures, UnknownDocument and
        ''' the Custom View group each have their own.
        ''' </summary>
        Public Const Part_View_AppearanceId As String = "id_PanelA_ViewAppearance"
        Public Const Part_View_WindowsName As String = "Windows"
        Public Const Part_View_WindowsId As String = "id_PanelP_ViewWindow"
        Public Const Part_View_NavigateName As String = "Navigate"
        ''' <summary>
        ''' This Navigate value is shared by the Part, Assembly, Presentation, iFeatures and
        ''' UnknownDocument View groups. Drawing View, Drawing Review and Custom View each have
        ''' their own Navigate Id.
        ''' </summary>
        Public Const Part_View_NavigateId As String = "id_PanelC_ViewNavigate"
        'Tab: Environments
        Public Const Part_Environments_BeginName As String = "Begin"
        ''' <summary>
        ''' Every Environments Begin constant, for Part, Assembly, Drawing, Presentation and
        ''' iFeatures, has this value.
        ''' </summary>
        Public Const Part_Environments_BeginId As String = "id_Panel_EnvironmentsBegin"
        Public Const Part_Environments_ConvertName As String = "Convert"
        Public Const Part_Environments_ConvertId As String = "id_PanelP_ConvertSheetMetal"
        Public Const Part_Environments_3DPrintName As String = "3D Print"
        Public Const Part_Environments_3DPrintId As String = "id_PanelP_3DPrint"
        Public Const Part_Environments_ManageName As String = "Manage"
        ''' <summary>
        ''' Part and Assembly each have their own Environments Manage value. Drawing, Presentation
        ''' and iFeatures all share a single value among the three of them.
        ''' </summary>
        Public Const Part_Environments_ManageId As String = "id_PanelP_EnvironmentsAddIns"
        'Tab: Get Started
        Public Const Part_GetStarted_LaunchName As String = "Launch"
        ''' <summary>
        ''' The Get Started Ids match the ZeroDoc group. Unlike ZeroDoc, Part lists no Windows panel
        ''' under Get Started.
        ''' </summary>
        Public Const Part_GetStarted_LaunchId As String = "id_Panel_Launch"
        Public Const Part_GetStarted_MyHomeName As String = "My Home"
        Public Const Part_GetStarted_MyHomeId As String = "id_Panel_MyHome"
        Public Const Part_GetStarted_NewFeaturesName As String = "New Features"
        Public Const Part_GetStarted_NewFeaturesId As String = "id_Panel_GetStartedWhatsNew"
        Public Const Part_GetStarted_VideosandTutorialsName As String = "Videos and Tutorials"
        Public Const Part_GetStarted_VideosandTutorialsId As String = "id_Panel_Tutorial"
        'Tab: Collaborate
        Public Const Part_Collaborate_ShareName As String = "Share"
        Public Const Part_Collaborate_ShareId As String = "id_Panel_OnlineDocument"
        Public Const Part_Collaborate_WebName As String = "Web"
        ''' <summary>
        ''' Same Web value as ZeroDoc Tools, although the constant sits under Collaborate here.
        ''' </summary>
        Public Const Part_Collaborate_WebId As String = "id_PanelP_ToolsWebTools"

        'Document type: Part
        'Environment: Sketch - Exit Panel
        Public Const Part_Exit2DSketch_ExitName As String = "Exit"
        ''' <summary>
        ''' Each Exit constant in the class has the name "Exit", so only the Id separates one
        ''' environment's exit panel from another's.
        ''' </summary>
        Public Const Part_Exit2DSketch_ExitId As String = "id_PanelP_2DSketchExit"

        'Document type: Part
        'Environment: 3DSketch
        Public Const Part_3DSketch_DrawName As String = "Draw"
        ''' <summary>
        ''' In the 3DSketch group, only Work Features and Parameters reuse Ids from other groups.
        ''' The other six panels have Ids containing "3DSketch".
        ''' </summary>
        Public Const Part_3DSketch_DrawId As String = "id_PanelP_3DSketchDraw"
        Public Const Part_3DSketch_ConstrainName As String = "Constrain"
        Public Const Part_3DSketch_ConstrainId As String = "id_PanelP_3DSketchConstrain"
        Public Const Part_3DSketch_PatternName As String = "Pattern"
        Public Const Part_3DSketch_PatternId As String = "id_PanelP_3DSketchPattern"
        Public Const Part_3DSketch_ModifyName As String = "Modify"
        Public Const Part_3DSketch_ModifyId As String = "id_PanelP_3DSketchModify"
        Public Const Part_3DSketch_InsertName As String = "Insert"
        Public Const Part_3DSketch_InsertId As String = "id_PanelP_3DSketchInsert"
        Public Const Part_3DSketch_FormatName As String = "Format"
        Public Const Part_3DSketch_FormatId As String = "id_PanelP_3DSketchFormat"
        Public Const Part_3DSketch_WorkFeaturesName As String = "Work Features"
        Public Const Part_3DSketch_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"
        Public Const Part_3DSketch_ParametersName As String = "Parameters"
        Public Const Part_3DSketch_ParametersId As String = "id_PanelP_ToolsParameters"
        'Environment: 3DSketch - Exit Panel
        Public Const Part_Exit3DSketch_ExitName As String = "Exit"
        ''' <summary>
        ''' The Id of the 3D sketch Exit panel. It is not the same value as the 2D sketch Exit Id.
        ''' </summary>
        Public Const Part_Exit3DSketch_ExitId As String = "id_PanelP_3DSketchExit"


        'Document type: Part
        'Environment: Construction
        'Tab: Home
        Public Const Part_Construction_ManageName As String = "Manage"
        ''' <summary>
        ''' The Construction group has two panel pairs plus its Exit pair. Their Ids contain
        ''' "Construction" and are not shared with other groups.
        ''' </summary>
        Public Const Part_Construction_ManageId As String = "id_PanelP_ConstructionManage"
        Public Const Part_Construction_SurfaceName As String = "Surface"
        Public Const Part_Construction_SurfaceId As String = "id_PanelP_ConstructionSurface"
        'Environment: Construction - Exit Panel
        Public Const Part_ExitConstruction_ExitName As String = "Exit"
        Public Const Part_ExitConstruction_ExitId As String = "id_PanelP_ConstructionExit"

        'Document type: Part
        'Environment: Edit Base Solid
        'Tab: Home
        Public Const Part_EditBaseSolid_ModifyName As String = "Modify"
        ''' <summary>
        ''' Modify and Manage get Ids containing "Explicit", and the Exit pair below follows the
        ''' same pattern. Work Features uses the shared Work Features value.
        ''' </summary>
        Public Const Part_EditBaseSolid_ModifyId As String = "id_PanelP_ExplicitModify"
        Public Const Part_EditBaseSolid_WorkFeaturesName As String = "Work Features"
        Public Const Part_EditBaseSolid_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"
        Public Const Part_EditBaseSolid_ManageName As String = "Manage"
        Public Const Part_EditBaseSolid_ManageId As String = "id_PanelP_ExplicitManage"
        'Environment: Edit Base Solid - Exit Panel
        Public Const Part_ExitBaseSolid_ExitName As String = "Exit"
        Public Const Part_ExitBaseSolid_ExitId As String = "id_PanelP_ExplicitExit"

        'Document type: Part
        'Environment: Repair Bodies
        'Tab: Repair Bodies
        Public Const Part_Repair_RepairName As String = "Repair"
        ''' <summary>
        ''' The Exit pair for this environment follows in the same block, named with an ExitRepair
        ''' segment rather than Repair.
        ''' </summary>
        Public Const Part_Repair_RepairId As String = "id_PanelP_SurfaceRepairRepair"
        Public Const Part_Repair_ModifyName As String = "Modify"
        Public Const Part_Repair_ModifyId As String = "id_PanelP_SurfaceRepairModify"
        Public Const Part_ExitRepair_ExitName As String = "Exit"
        Public Const Part_ExitRepair_ExitId As String = "id_PanelP_SurfaceRepairExit"

        'Document type: Part
        'Environment: Direct Edit - TSpline
        Public Const Part_Exit_ExitName As String = "Exit"
        ''' <summary>
        ''' The segment here is plain "Exit", with no environment word, but the Id belongs to the
        ''' TSpline environment named in the heading.
        ''' </summary>
        Public Const Part_Exit_ExitId As String = "id_PanelP_TSplineExit"

        'Document type: Part
        'Environment: Route
        'Tab: Home
        Public Const Part_Route_CreateName As String = "Create"
        ''' <summary>
        ''' Route's Create, Constrain and Manage Ids contain "Route". Parameters uses the shared
        ''' Part Parameters value.
        ''' </summary>
        Public Const Part_Route_CreateId As String = "id_PanelP_RouteCreate"
        Public Const Part_Route_ConstrainName As String = "Constrain"
        Public Const Part_Route_ConstrainId As String = "id_PanelP_RouteConstrain"
        Public Const Part_Route_ManageName As String = "Manage"
        Public Const Part_Route_ManageId As String = "id_PanelP_RouteManage"
        Public Const Part_Route_ParametersName As String = "Parameters"
        Public Const Part_Route_ParametersId As String = "id_PanelP_ToolsParameters"
        'Environment: Route - Exit Panel
        Public Const Part_ExitRoute_ExitName As String = "Exit"
        Public Const Part_ExitRoute_ExitId As String = "id_PanelP_RouteExit"

        'Document type: Part
        'Environment: Editing Studio Settings
        'Tab: Studio
        Public Const Part_Render_RenderName As String = "Render"
        ''' <summary>
        ''' The Part Studio Ids mirror the Assembly Studio ones. Render, Scene, Animate and Manage
        ''' differ only in the letter after "Panel".
        ''' </summary>
        Public Const Part_Render_RenderId As String = "id_PanelP_StudioRender"
        Public Const Part_Render_SceneName As String = "Scene"
        Public Const Part_Render_SceneId As String = "id_PanelP_StudioScene"
        Public Const Part_Render_AnimateName As String = "Animate"
        Public Const Part_Render_AnimateId As String = "id_PanelP_StudioAnimate"
        Public Const Part_Render_ManageName As String = "Manage"
        Public Const Part_Render_ManageId As String = "id_PanelP_StudioManage"
        'Environment: Studio - Exit Panel
        Public Const Part_ExitStudio_ExitName As String = "Exit"
        ''' <summary>
        ''' This Id cannot be obtained from the Assembly Studio Exit Id by swapping the letter after
        ''' "Panel", since the rest of the string differs too. It must be used exactly as written.
        ''' </summary>
        Public Const Part_ExitStudio_ExitId As String = "id_PanelP_StuidoExit"

        'Document type: Part
        'Environment: Stress Analysis
        Public Const Part_ExitStressAnalysis_ExitName As String = "Exit"
        ''' <summary>
        ''' Part has two Exit constants tied to stress analysis: this one, and
        ''' Part_ExitStressAnalysisFEA_ExitId further down, with a different value.
        ''' </summary>
        Public Const Part_ExitStressAnalysis_ExitId As String = "id_PanelP_StressAnalysisExit"

        'Document type: Part
        'Environment: Stress Analysis 
        'Tab: Analysis
        Public Const Part_Analysis_ManageName As String = "Manage"
        ''' <summary>
        ''' Each Part Analysis Id, from Manage through Settings, is identical to the Assembly
        ''' Analysis constant with the same panel name. Only the Exit Ids of the two document types
        ''' differ.
        ''' </summary>
        Public Const Part_Analysis_ManageId As String = "id_PanelA_AFEAManage"
        Public Const Part_Analysis_MaterialName As String = "Material"
        Public Const Part_Analysis_MaterialId As String = "id_PanelA_AFEAMaterial"
        Public Const Part_Analysis_PrepareName As String = "Prepare"
        Public Const Part_Analysis_PrepareId As String = "id_PanelA_AFEAPrepare"
        Public Const Part_Analysis_ConstraintsName As String = "Constraints"
        Public Const Part_Analysis_ConstraintsId As String = "id_PanelA_AFEAConstraints"
        Public Const Part_Analysis_LoadsName As String = "Loads"
        Public Const Part_Analysis_LoadsId As String = "id_PanelA_AFEALoads"
        Public Const Part_Analysis_GoalsandCriteriaName As String = "Goals and Criteria"
        Public Const Part_Analysis_GoalsandCriteriaId As String = "id_PanelA_AFEAGoalsCriteria"
        Public Const Part_Analysis_ContactsName As String = "Contacts"
        Public Const Part_Analysis_ContactsId As String = "id_PanelA_AFEAContacts"
        Public Const Part_Analysis_MeshName As String = "Mesh"
        Public Const Part_Analysis_MeshId As String = "id_PanelA_AFEAMesh"
        Public Const Part_Analysis_RunName As String = "Run"
        Public Const Part_Analysis_RunId As String = "id_PanelA_AFEARun"
        Public Const Part_Analysis_SolveName As String = "Solve"
        Public Const Part_Analysis_SolveId As String = "id_PanelA_AFEASolve"
        Public Const Part_Analysis_ResultName As String = "Result"
        Public Const Part_Analysis_ResultId As String = "id_PanelA_AFEAResult"
        Public Const Part_Analysis_DisplayName As String = "Display"
        ''' <summary>
        ''' The name "Display" goes with an Id ending in ResultDisplay, which is next to the Result
        ''' panel's Id.
        ''' </summary>
        Public Const Part_Analysis_DisplayId As String = "id_PanelA_AFEAResultDisplay"
        Public Const Part_Analysis_ExportName As String = "Export"
        Public Const Part_Analysis_ExportId As String = "id_PanelA_AFEAExport"
        Public Const Part_Analysis_ReportName As String = "Report"
        Public Const Part_Analysis_ReportId As String = "id_PanelA_AFEAReport"
        Public Const Part_Analysis_GuideName As String = "Guide"
        Public Const Part_Analysis_GuideId As String = "id_PanelA_AFEAGuide"
        Public Const Part_Analysis_SettingsName As String = "Settings"
        Public Const Part_Analysis_SettingsId As String = "id_PanelA_AFEASettings"

        'Document type: Part
        'Environment: Easy Stress Analysis - Exit Panel
        Public Const Part_ExitStressAnalysisFEA_ExitName As String = "Exit"
        ''' <summary>
        ''' The Part analysis Exit value differs from Assembly_ExitStressAnalysis_ExitId in the
        ''' letter after "Panel". The Analysis panel Ids themselves are shared between the two.
        ''' </summary>
        Public Const Part_ExitStressAnalysisFEA_ExitId As String = "id_PanelP_AFEAExit"

        'Document type: Part
        'Tab: Return
        Public Const Part_Return_ReturnName As String = "Return"
        ''' <summary>
        ''' Part, Assembly, Drawing and Presentation each have their own Return Id, and none of
        ''' these values repeats.
        ''' </summary>
        Public Const Part_Return_ReturnId As String = "id_PanelP_PartReturn"

        'Document type: Part
        'Environment: 3D Print
        Public Const Part_3DPrint_LocateName As String = "Locate"
        ''' <summary>
        ''' Locate, Modify and Print share the ending "_3DPrintPosition" and differ only in the
        ''' letter after "Panel". That letter is part of the value and tells these three Ids apart.
        ''' </summary>
        Public Const Part_3DPrint_LocateId As String = "id_PanelA_3DPrintPosition"
        Public Const Part_3DPrint_ModifyName As String = "Modify"
        Public Const Part_3DPrint_ModifyId As String = "id_PanelB_3DPrintPosition"
        Public Const Part_3DPrint_WorkFeaturesName As String = "Work Features"
        Public Const Part_3DPrint_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"
        Public Const Part_3DPrint_PrintName As String = "Print"
        Public Const Part_3DPrint_PrintId As String = "id_PanelC_3DPrintPosition"

        'Document type: Part
        'Tab: 3D Print - Freeform
        Public Const Part_Freeform_CreateFreeformName As String = "Create Freeform"
        ''' <summary>
        ''' The Freeform Create Id matches Part_3DModel_CreateFreeformId. Edit, Modify, Symmetry,
        ''' Check and Tools have Ids containing "Freeform" that appear only here.
        ''' </summary>
        Public Const Part_Freeform_CreateFreeformId As String = "id_PanelP_FreeformCreate"
        Public Const Part_Freeform_EditName As String = "Edit"
        Public Const Part_Freeform_EditId As String = "id_PanelP_FreeformEdit"
        Public Const Part_Freeform_ModifyName As String = "Modify"
        Public Const Part_Freeform_ModifyId As String = "id_PanelP_FreeformModify"
        Public Const Part_Freeform_SymmetryName As String = "Symmetry"
        Public Const Part_Freeform_SymmetryId As String = "id_PanelP_FreeformSymmetry"
        Public Const Part_Freeform_CheckName As String = "Check"
        Public Const Part_Freeform_CheckId As String = "id_PanelP_FreeformCheck"
        Public Const Part_Freeform_ToolsName As String = "Tools"
        Public Const Part_Freeform_ToolsId As String = "id_PanelP_FreeformTools"
        Public Const Part_Freeform_WorkFeaturesName As String = "Work Features"
        Public Const Part_Freeform_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"

        'Document type: Part
        'Environment: 3D Print - Exit Panel
        Public Const Part_Exit3DPrint_ExitName As String = "Exit"
        ''' <summary>
        ''' The Exit Id for the 3D Print environment, separate from the Part 3D Print panel Id used
        ''' in the 3D Model and Environments groups.
        ''' </summary>
        Public Const Part_Exit3DPrint_ExitId As String = "id_PanelP_3DPrintExit"

        'Document type: Part
        'Tab: Annotation
        Public Const Part_3DAnnotation_DimensionName As String = "Dimension"
        ''' <summary>
        ''' The only Annotation constant for Part. Its Id does not follow the pattern of the Drawing
        ''' Annotate Dimension Id.
        ''' </summary>
        Public Const Part_3DAnnotation_DimensionId As String = "id_PanelP_3DADIM"

        'Document type: Assembly
        'Tab: Assemble
        Public Const Assembly_Assemble_ComponentName As String = "Component"
        ''' <summary>
        ''' The Assemble tab's Ids mostly contain "Assemble". Work Features and Measure use shared
        ''' values, and Simplification uses a prefix found nowhere else in the class.
        ''' </summary>
        Public Const Assembly_Assemble_ComponentId As String = "id_PanelA_AssembleComponent"
        Public Const Assembly_Assemble_PositionName As String = "Position"
        Public Const Assembly_Assemble_PositionId As String = "id_PanelA_AssemblePosition"
        Public Const Assembly_Assemble_RelationshipsName As String = "Relationships"
        Public Const Assembly_Assemble_RelationshipsId As String = "id_PanelA_AssembleRelationships"
        Public Const Assembly_Assemble_PatternName As String = "Pattern"
        Public Const Assembly_Assemble_PatternId As String = "id_PanelA_AssemblePattern"
        Public Const Assembly_Assemble_ManageName As String = "Manage"
        ''' <summary>
        ''' Same value as Assembly_Manage_ManageId, so the Assemble and Manage tab constants give
        ''' the same string.
        ''' </summary>
        Public Const Assembly_Assemble_ManageId As String = "id_PanelA_AssembleManage"
        Public Const Assembly_Assemble_iPartiAssemblyName As String = "iPart/iAssembly"
        Public Const Assembly_Assemble_iPartiAssemblyId As String = "id_PanelA_AssembleIPartIAssembly"
        Public Const Assembly_Assemble_ProductivityName As String = "Productivity"
        ''' <summary>
        ''' The name "Productivity" is paired with an Id ending in AssemblyTools.
        ''' </summary>
        Public Const Assembly_Assemble_ProductivityId As String = "id_PanelA_AssembleAssemblyTools"
        Public Const Assembly_Assemble_WorkFeaturesName As String = "Work Features"
        Public Const Assembly_Assemble_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"
        Public Const Assembly_Assemble_SimplificationName As String = "Simplification"
        Public Const Assembly_Assemble_SimplificationId As String = "id_PanelAssm_Simplification"
        Public Const Assembly_Assemble_MeasureName As String = "Measure"
        ''' <summary>
        ''' Every Assembly Measure constant has this value except the Inspect one: Assemble, Design,
        ''' 3DModel, Sketch, Weld and Tools all share it.
        ''' </summary>
        Public Const Assembly_Assemble_MeasureId As String = "id_PanelA_ToolsMeasure"
        'Environment: Design
        'Tab: Design
        Public Const Assembly_Design_FastenName As String = "Fasten"
        ''' <summary>
        ''' The Design tab's Fasten, Frame, Power Transmission and Spring Ids contain "Design". Only
        ''' Measure reuses a shared value.
        ''' </summary>
        Public Const Assembly_Design_FastenId As String = "id_PanelA_DesignFasten"
        Public Const Assembly_Design_FrameName As String = "Frame"
        Public Const Assembly_Design_FrameId As String = "id_PanelA_DesignFrame"
        Public Const Assembly_Design_PowerTransmissionName As String = "Power Transmission"
        Public Const Assembly_Design_PowerTransmissionId As String = "id_PanelA_DesignPowerTransmission"
        Public Const Assembly_Design_SpringName As String = "Spring"
        Public Const Assembly_Design_SpringId As String = "id_PanelA_DesignSpring"
        Public Const Assembly_Design_MeasureName As String = "Measure"
        Public Const Assembly_Design_MeasureId As String = "id_PanelA_ToolsMeasure"

        ''' <summary>
        ''' This group is identified only by the 3DModel segment in its member names. Its Sketch Id
        ''' matches Assembly_Sketch_SketchId.
        ''' </summary>
        Public Const Assembly_3DModel_SketchName As String = "Sketch"
        Public Const Assembly_3DModel_SketchId As String = "id_PanelA_ModelSketch"
        Public Const Assembly_3DModel_ModifyAssemblyName As String = "Modify Assembly"
        Public Const Assembly_3DModel_ModifyAssemblyId As String = "id_PanelA_ModelModify"
        Public Const Assembly_3DModel_WorkFeaturesName As String = "Work Features"
        Public Const Assembly_3DModel_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"
        Public Const Assembly_3DModel_PatternName As String = "Pattern"
        Public Const Assembly_3DModel_PatternId As String = "id_PanelA_ModelPattern"
        Public Const Assembly_3DModel_ParametersName As String = "Parameters"
        ''' <summary>
        ''' Named Parameters, but its value ends in ModelManage. It is not the Part Parameters
        ''' value.
        ''' </summary>
        Public Const Assembly_3DModel_ParametersId As String = "id_PanelA_ModelManage"
        Public Const Assembly_3DModel_MeasureName As String = "Measure"
        Public Const Assembly_3DModel_MeasureId As String = "id_PanelA_ToolsMeasure"

        Public Const Assembly_Sketch_SketchName As String = "Sketch"
        Public Const Assembly_Sketch_SketchId As String = "id_PanelA_ModelSketch"
        Public Const Assembly_Sketch_CreateName As String = "Create"
        ''' <summary>
        ''' The Create, Modify, Pattern, Constrain and Format Ids here are the Assembly forms of the
        ''' Part sketch Ids. Insert is shared with Part and Drawing.
        ''' </summary>
        Public Const Assembly_Sketch_CreateId As String = "id_PanelA_2DSketchDraw"
        Public Const Assembly_Sketch_ModifyName As String = "Modify"
        Public Const Assembly_Sketch_ModifyId As String = "id_PanelA_2DSketchModify"
        Public Const Assembly_Sketch_PatternName As String = "Pattern"
        Public Const Assembly_Sketch_PatternId As String = "id_PanelA_2DSketchPattern"
        Public Const Assembly_Sketch_ConstrainName As String = "Constrain"
        Public Const Assembly_Sketch_ConstrainId As String = "id_PanelA_2DSketchConstrain"
        Public Const Assembly_Sketch_InsertName As String = "Insert"
        Public Const Assembly_Sketch_InsertId As String = "id_PanelA_2DSketchInsert"
        Public Const Assembly_Sketch_FormatName As String = "Format"
        Public Const Assembly_Sketch_FormatId As String = "id_PanelA_2DSketchFormat"
        Public Const Assembly_Sketch_MeasureName As String = "Measure"
        Public Const Assembly_Sketch_MeasureId As String = "id_PanelA_ToolsMeasure"

        Public Const Assembly_Weld_ProcessName As String = "Process"
        ''' <summary>
        ''' The Weld group's Ids mostly contain "Weld". Work Features and Measure are shared values.
        ''' </summary>
        Public Const Assembly_Weld_ProcessId As String = "id_PanelA_WeldProcess"
        Public Const Assembly_Weld_WeldName As String = "Weld"
        Public Const Assembly_Weld_WeldId As String = "id_PanelA_WeldWeld"
        Public Const Assembly_Weld_SketchName As String = "Sketch"
        Public Const Assembly_Weld_SketchId As String = "id_PanelA_WeldSketch"
        Public Const Assembly_Weld_PreparationandMachiningName As String = "Preparation and Machining"
        ''' <summary>
        ''' The name "Preparation and Machining" goes with an Id ending in WeldModify.
        ''' </summary>
        Public Const Assembly_Weld_PreparationandMachiningId As String = "id_PanelA_WeldModify"
        Public Const Assembly_Weld_WorkFeaturesName As String = "Work Features"
        Public Const Assembly_Weld_WorkFeaturesId As String = "id_PanelA_ModelWorkFeatures"
        Public Const Assembly_Weld_PatternName As String = "Pattern"
        Public Const Assembly_Weld_PatternId As String = "id_PanelA_WeldPattern"
        Public Const Assembly_Weld_ParametersName As String = "Parameters"
        ''' <summary>
        ''' Parameters in the Weld group uses a WeldManage Id. It differs from both the Part
        ''' Parameters value and the Assembly 3DModel one.
        ''' </summary>
        Public Const Assembly_Weld_ParametersId As String = "id_PanelA_WeldManage"
        Public Const Assembly_Weld_MeasureName As String = "Measure"
        Public Const Assembly_Weld_MeasureId As String = "id_PanelA_ToolsMeasure"

        'Document type: Assembly
        'Environment: Weld - Exit Panel
        Public Const Assembly_WeldReturntoParent_ReturnName As String = "Return"
        ''' <summary>
        ''' The way out of the Weld environment is a Return pair, not an Exit pair. Its Id is
        ''' separate from Assembly_Return_ReturnId.
        ''' </summary>
        Public Const Assembly_WeldReturntoParent_ReturnId As String = "id_PanelA_WeldReturnToParent"

        'Document type: Assembly
        'Tab: Inspect
        Public Const Assembly_Inspect_InterferenceName As String = "Interference"
        ''' <summary>
        ''' The name "Interference" is paired with an Id built from ToolsAnalysis.
        ''' </summary>
        Public Const Assembly_Inspect_InterferenceId As String = "id_PanelA_ToolsAnalysis"
        Public Const Assembly_Inspect_MeasureName As String = "Measure"
        ''' <summary>
        ''' The Assembly Inspect Measure value differs from the Measure value used by the other
        ''' Assembly groups.
        ''' </summary>
        Public Const Assembly_Inspect_MeasureId As String = "id_PanelA_AnalysisMeasure"
        Public Const Assembly_Inspect_AutoLimitsName As String = "AutoLimits"
        Public Const Assembly_Inspect_AutoLimitsId As String = "id_PanelA_ToolsAutoLimits"

        'Document type: Assembly
        'Tab: Tools
        Public Const Assembly_Tools_MeasureName As String = "Measure"
        Public Const Assembly_Tools_MeasureId As String = "id_PanelA_ToolsMeasure"
        Public Const Assembly_Tools_MaterialandAppearanceName As String = "Material and Appearance"
        ''' <summary>
        ''' The Material and Appearance, Options, Clipboard and Find Ids of Assembly Tools are the
        ''' same values as Part's.
        ''' </summary>
        Public Const Assembly_Tools_MaterialandAppearanceId As String = "id_PanelP_ToolsMaterial"
        Public Const Assembly_Tools_OptionsName As String = "Options"
        Public Const Assembly_Tools_OptionsId As String = "id_PanelP_ToolsOptions"
        Public Const Assembly_Tools_ClipboardName As String = "Clipboard"
        Public Const Assembly_Tools_ClipboardId As String = "id_PanelP_ToolsClipboard"
        Public Const Assembly_Tools_FindName As String = "Find"
        Public Const Assembly_Tools_FindId As String = "id_PanelP_ToolsFind"

        'Document type: Assembly
        'Tab: Manage
        Public Const Assembly_Manage_UpdateName As String = "Update"
        ''' <summary>
        ''' The Assembly Update value differs from the one shared by Part and Drawing.
        ''' </summary>
        Public Const Assembly_Manage_UpdateId As String = "id_PanelA_ToolsUpdate"
        Public Const Assembly_Manage_ManageName As String = "Manage"
        Public Const Assembly_Manage_ManageId As String = "id_PanelA_AssembleManage"
        Public Const Assembly_Manage_StylesandStandardsName As String = "Styles and Standards"
        ''' <summary>
        ''' One of four distinct Styles and Standards values, one for each document type that has
        ''' the panel.
        ''' </summary>
        Public Const Assembly_Manage_StylesandStandardsId As String = "id_PanelA_ToolsStylesAndStandards"
        Public Const Assembly_Manage_InsertName As String = "Insert"
        Public Const Assembly_Manage_InsertId As String = "id_PanelA_ToolsInsert"
        Public Const Assembly_Manage_PointCloudName As String = "Point Cloud"
        Public Const Assembly_Manage_PointCloudId As String = "id_PanelP_ToolsPointCloud"
        Public Const Assembly_Manage_AuthorName As String = "Author"
        Public Const Assembly_Manage_AuthorId As String = "id_PanelA_ToolsAuthor"
        Public Const Assembly_Manage_iLogicName As String = "iLogic"
        Public Const Assembly_Manage_iLogicId As String = "iLogic.RibbonPanel"
        Public Const Assembly_Manage_ContentCenterName As String = "Content Center"
        ''' <summary>
        ''' Assembly's own Content Center value. The Tube and Pipe Content panel uses yet another
        ''' Id.
        ''' </summary>
        Public Const Assembly_Manage_ContentCenterId As String = "id_PanelA_ToolsContentCenter"


        'Document type: Assembly
        'Tab: View
        Public Const Assembly_View_VisibilityName As String = "Visibility"
        ''' <summary>
        ''' Assembly Visibility has its own value. Appearance, Windows and Navigate below reuse
        ''' values shared with Part.
        ''' </summary>
        Public Const Assembly_View_VisibilityId As String = "id_PanelA_ViewVisibility"
        Public Const Assembly_View_AppearanceName As String = "Appearance"
        Public Const Assembly_View_AppearanceId As String = "id_PanelA_ViewAppearance"
        Public Const Assembly_View_WindowsName As String = "Windows"
        Public Const Assembly_View_WindowsId As String = "id_PanelP_ViewWindow"
        Public Const Assembly_View_NavigateName As String = "Navigate"
        Public Const Assembly_View_NavigateId As String = "id_PanelC_ViewNavigate"

        'Document type: Assembly
        'Tab: Environments
        Public Const Assembly_Environments_BeginName As String = "Begin"
        Public Const Assembly_Environments_BeginId As String = "id_Panel_EnvironmentsBegin"
        Public Const Assembly_Environments_ConvertName As String = "Convert"
        ''' <summary>
        ''' Assembly Convert uses an Id built from ConvertWeld, not the Part sheet-metal Convert
        ''' value.
        ''' </summary>
        Public Const Assembly_Environments_ConvertId As String = "id_PanelA_ConvertWeld"
        Public Const Assembly_Environments_3DPrintName As String = "3D Print"
        ''' <summary>
        ''' The Assembly 3D Print value carries a "_Legacy" ending, so it never equals the Part 3D
        ''' Print Id.
        ''' </summary>
        Public Const Assembly_Environments_3DPrintId As String = "id_PanelP_3DPrint_Legacy"
        Public Const Assembly_Environments_ManageName As String = "Manage"
        Public Const Assembly_Environments_ManageId As String = "id_PanelA_EnvironmentsAddIns"
        'Tab: Get Started
        Public Const Assembly_GetStarted_LaunchName As String = "Launch"
        ''' <summary>
        ''' The values match every other Get Started group.
        ''' </summary>
        Public Const Assembly_GetStarted_LaunchId As String = "id_Panel_Launch"
        Public Const Assembly_GetStarted_MyHomeName As String = "My Home"
        Public Const Assembly_GetStarted_MyHomeId As String = "id_Panel_MyHome"
        Public Const Assembly_GetStarted_NewFeaturesName As String = "New Features"
        Public Const Assembly_GetStarted_NewFeaturesId As String = "id_Panel_GetStartedWhatsNew"
        Public Const Assembly_GetStarted_VideosandTutorialsName As String = "Videos and Tutorials"
        Public Const Assembly_GetStarted_VideosandTutorialsId As String = "id_Panel_Tutorial"
        'Tab: Collaborate
        Public Const Assembly_Collaborate_ShareName As String = "Share"
        Public Const Assembly_Collaborate_ShareId As String = "id_Panel_OnlineDocument"
        Public Const Assembly_Collaborate_WebName As String = "Web"
        Public Const Assembly_Collaborate_WebId As String = "id_PanelP_ToolsWebTools"

        'Document type: Assembly > Edit 2D Sketch
        'Panel: Exit 
        Public Const Assembly_Exit2DSketch_ExitName As String = "Exit"
        ''' <summary>
        ''' Assembly's 2D sketch Exit differs from the Part and Drawing sketch Exit values in the
        ''' letter after "Panel".
        ''' </summary>
        Public Const Assembly_Exit2DSketch_ExitId As String = "id_PanelA_2DSketchExit"

        'Document type: Assembly
        'Panel: Mode 
        Public Const Assembly_Mode_ExpressName As String = "Express"
        ''' <summary>
        ''' Express is the only Mode constant in the class.
        ''' </summary>
        Public Const Assembly_Mode_ExpressId As String = "id_PanelA_AssembleExpress"

        ' Document Type: Assembly
        ' Tab:Tube and Pipe Assembly
        Public Const Assembly_TubeandPipe_RunName As String = "Run"
        ''' <summary>
        ''' The name "Run" is paired with an Id ending in TubePipeRoute. Meanwhile the Pipe Run
        ''' group's "Route" panel has an Id ending in TubePipeRunCreate, so names and Ids cross over
        ''' between the two groups.
        ''' </summary>
        Public Const Assembly_TubeandPipe_RunId As String = "id_PanelA_TubePipeRoute"
        Public Const Assembly_TubeandPipe_ContentName As String = "Content"
        Public Const Assembly_TubeandPipe_ContentId As String = "id_PanelA_TubePipeContentCenter"
        Public Const Assembly_TubeandPipe_ComponentName As String = "Component"
        Public Const Assembly_TubeandPipe_ComponentId As String = "id_PanelA_TubePipeComponent"
        Public Const Assembly_TubeandPipe_PositionName As String = "Position"
        Public Const Assembly_TubeandPipe_PositionId As String = "id_PanelA_TubePipePosition"
        Public Const Assembly_TubeandPipe_RelationshipsName As String = "Relationships"
        Public Const Assembly_TubeandPipe_RelationshipsId As String = "id_PanelA_TubePipeRelationships"
        Public Const Assembly_TubeandPipe_ManageName As String = "Manage"
        Public Const Assembly_TubeandPipe_ManageId As String = "id_PanelA_TubePipeManage"
        Public Const Assembly_TubeandPipe_ParametersName As String = "Parameters"
        ''' <summary>
        ''' Tube and Pipe Parameters reuses the Part Parameters value, not an Assembly one.
        ''' </summary>
        Public Const Assembly_TubeandPipe_ParametersId As String = "id_PanelP_ToolsParameters"
        Public Const Assembly_TubeandPipe_iPartiAssemblyName As String = "iPart/iAssembly"
        ''' <summary>
        ''' This iPart/iAssembly Id is specific to Tube and Pipe. It is not the value shared by Part
        ''' 3D Model and Assembly Assemble.
        ''' </summary>
        Public Const Assembly_TubeandPipe_iPartiAssemblyId As String = "id_PanelA_TubePipeIPartIAssembly"

        ' Document type: Assembly
        ' Panel: Exit 
        Public Const Assembly_ExitTubeandPipe_ExitName As String = "Exit"
        ''' <summary>
        ''' The Tube and Pipe Exit and the Pipe Run Exit have different Ids.
        ''' </summary>
        Public Const Assembly_ExitTubeandPipe_ExitId As String = "id_PanelA_TubePipeExit"

        ' Document Type: Assembly
        ' Panel: Pipe Run
        Public Const Assembly_PipeRun_RouteName As String = "Route"
        ''' <summary>
        ''' The Pipe Run Content Id differs from the Tube and Pipe Content Id, which in turn differs
        ''' from Assembly's Content Center Id.
        ''' </summary>
        Public Const Assembly_PipeRun_RouteId As String = "id_PanelA_TubePipeRunCreate"
        Public Const Assembly_PipeRun_ContentName As String = "Content"
        Public Const Assembly_PipeRun_ContentId As String = "id_PanelA_TubePipeRunContentCenter"
        Public Const Assembly_PipeRun_ManageName As String = "Manage"
        Public Const Assembly_PipeRun_ManageId As String = "id_PanelA_TubePipeRunManage"
        Public Const Assembly_PipeRun_ParametersName As String = "Parameters"
        Public Const Assembly_PipeRun_ParametersId As String = "id_PanelP_ToolsParameters"

        ' Document type: Assembly
        ' Panel: Exit Pipe Run
        Public Const Assembly_ExitTubeandPipeRun_ExitName As String = "Exit"
        ''' <summary>
        ''' Exit Id for the pipe run environment.
        ''' </summary>
        Public Const Assembly_ExitTubeandPipeRun_ExitId As String = "id_PanelA_TubePipeRunExit"
        ' Document Type: Assembly
        ' Tab:Cable and Harness Assembly
        Public Const Assembly_CableandHarness_CreateName As String = "Create"
        ''' <summary>
        ''' The Cable and Harness panel Ids, including the Exit below, contain "CableHarness" and
        ''' are not shared with any other group.
        ''' </summary>
        Public Const Assembly_CableandHarness_CreateId As String = "id_PanelA_CableHarnessCreate"
        Public Const Assembly_CableandHarness_RouteName As String = "Route"
        Public Const Assembly_CableandHarness_RouteId As String = "id_PanelA_CableHarnessRoute"
        Public Const Assembly_CableandHarness_ManageName As String = "Manage"
        Public Const Assembly_CableandHarness_ManageId As String = "id_PanelA_CableHarnessManage"
        Public Const Assembly_CableandHarness_VisibilityName As String = "Visibility"
        Public Const Assembly_CableandHarness_VisibilityId As String = "id_PanelA_CableHarnessVisibility"

        ' Document type: Assembly
        ' Panel: Exit 
        Public Const Assembly_ExitCableandHarness_ExitName As String = "Exit"
        Public Const Assembly_ExitCableandHarness_ExitId As String = "id_PanelA_CableHarnessExit"

        'Document type: Assembly
        'Environment: Studio Settings
        'Tab: Studio
        Public Const Assembly_Render_RenderName As String = "Render"
        ''' <summary>
        ''' Assembly Studio Ids differ from the Part Studio ones only in the letter after "Panel",
        ''' except for the Exit value.
        ''' </summary>
        Public Const Assembly_Render_RenderId As String = "id_PanelA_StudioRender"
        Public Const Assembly_Render_SceneName As String = "Scene"
        Public Const Assembly_Render_SceneId As String = "id_PanelA_StudioScene"
        Public Const Assembly_Render_AnimateName As String = "Animate"
        Public Const Assembly_Render_AnimateId As String = "id_PanelA_StudioAnimate"
        Public Const Assembly_Render_ManageName As String = "Manage"
        Public Const Assembly_Render_ManageId As String = "id_PanelA_StudioManage"
        'Environment: Studio - Exit Panel
        Public Const Assembly_ExitStudio_ExitName As String = "Exit"
        Public Const Assembly_ExitStudio_ExitId As String = "id_PanelA_StudioExit"

        'Document type: Assembly
        'Environment: Dynamic Simulation
        Public Const Assembly_DynamicSimulation_JointName As String = "Joint"
        ''' <summary>
        ''' The Dynamic Simulation Ids contain "Simulation", but not every one follows the panel's
        ''' name.
        ''' </summary>
        Public Const Assembly_DynamicSimulation_JointId As String = "id_PanelA_SimulationJoint"
        Public Const Assembly_DynamicSimulation_LoadName As String = "Load"
        Public Const Assembly_DynamicSimulation_LoadId As String = "id_PanelA_SimulationLoad"
        Public Const Assembly_DynamicSimulation_ResultsName As String = "Results"
        Public Const Assembly_DynamicSimulation_ResultsId As String = "id_PanelA_SimulationResults"
        Public Const Assembly_DynamicSimulation_AnimateName As String = "Animate"
        Public Const Assembly_DynamicSimulation_AnimateId As String = "id_PanelA_SimulationAnimate"
        Public Const Assembly_DynamicSimulation_ManageName As String = "Manage"
        ''' <summary>
        ''' "Manage" maps to an Id ending in SimulationMaterial, and "Stress Analysis" on the next
        ''' pair maps to one ending in SimulationExport.
        ''' </summary>
        Public Const Assembly_DynamicSimulation_ManageId As String = "id_PanelA_SimulationMaterial"
        Public Const Assembly_DynamicSimulation_StressAnalysisName As String = "Stress Analysis"
        Public Const Assembly_DynamicSimulation_StressAnalysisId As String = "id_PanelA_SimulationExport"
        'Environment: Dynamic Simulation - Exit Panel
        Public Const Assembly_ExitDynamicSimulation_ExitName As String = "Exit"
        ''' <summary>
        ''' The Exit Id for Dynamic Simulation. It differs from the stress analysis and frame
        ''' analysis Exit Ids.
        ''' </summary>
        Public Const Assembly_ExitDynamicSimulation_ExitId As String = "id_PanelA_SimulationExit"


        'Document type: Assembly
        'Tab: Return
        Public Const Assembly_Return_ReturnName As String = "Return"
        ''' <summary>
        ''' Assembly's Return Id, distinct from the Part, Drawing and Presentation Return values.
        ''' </summary>
        Public Const Assembly_Return_ReturnId As String = "id_PanelA_AssmReturn"

        'Document type: Assembly
        'Environment: Stress Analysis
        'Tab: Analysis
        Public Const Assembly_Analysis_ManageName As String = "Manage"
        ''' <summary>
        ''' Each Analysis value from here through Settings equals the Part Analysis constant with
        ''' the same panel name. Only the Exit pair differs between Part and Assembly.
        ''' </summary>
        Public Const Assembly_Analysis_ManageId As String = "id_PanelA_AFEAManage"
        Public Const Assembly_Analysis_MaterialName As String = "Material"
        Public Const Assembly_Analysis_MaterialId As String = "id_PanelA_AFEAMaterial"
        Public Const Assembly_Analysis_PrepareName As String = "Prepare"
        Public Const Assembly_Analysis_PrepareId As String = "id_PanelA_AFEAPrepare"
        Public Const Assembly_Analysis_ConstraintsName As String = "Constraints"
        Public Const Assembly_Analysis_ConstraintsId As String = "id_PanelA_AFEAConstraints"
        Public Const Assembly_Analysis_LoadsName As String = "Loads"
        Public Const Assembly_Analysis_LoadsId As String = "id_PanelA_AFEALoads"
        Public Const Assembly_Analysis_GoalsandCriteriaName As String = "Goals and Criteria"
        Public Const Assembly_Analysis_GoalsandCriteriaId As String = "id_PanelA_AFEAGoalsCriteria"
        Public Const Assembly_Analysis_ContactsName As String = "Contacts"
        Public Const Assembly_Analysis_ContactsId As String = "id_PanelA_AFEAContacts"
        Public Const Assembly_Analysis_MeshName As String = "Mesh"
        Public Const Assembly_Analysis_MeshId As String = "id_PanelA_AFEAMesh"
        Public Const Assembly_Analysis_RunName As String = "Run"
        Public Const Assembly_Analysis_RunId As String = "id_PanelA_AFEARun"
        Public Const Assembly_Analysis_SolveName As String = "Solve"
        Public Const Assembly_Analysis_SolveId As String = "id_PanelA_AFEASolve"
        Public Const Assembly_Analysis_ResultName As String = "Result"
        Public Const Assembly_Analysis_ResultId As String = "id_PanelA_AFEAResult"
        Public Const Assembly_Analysis_DisplayName As String = "Display"
        Public Const Assembly_Analysis_DisplayId As String = "id_PanelA_AFEAResultDisplay"
        Public Const Assembly_Analysis_ExportName As String = "Export"
        Public Const Assembly_Analysis_ExportId As String = "id_PanelA_AFEAExport"
        Public Const Assembly_Analysis_ReportName As String = "Report"
        Public Const Assembly_Analysis_ReportId As String = "id_PanelA_AFEAReport"
        Public Const Assembly_Analysis_GuideName As String = "Guide"
        Public Const Assembly_Analysis_GuideId As String = "id_PanelA_AFEAGuide"
        Public Const Assembly_Analysis_SettingsName As String = "Settings"
        Public Const Assembly_Analysis_SettingsId As String = "id_PanelA_AFEASettings"
        'Environment: Stress Analysis - Exit Panel
        Public Const Assembly_ExitStressAnalysis_ExitName As String = "Exit"
        ''' <summary>
        ''' Assembly's stress analysis Exit. It differs from the Part FEA Exit only in the letter
        ''' after "Panel".
        ''' </summary>
        Public Const Assembly_ExitStressAnalysis_ExitId As String = "id_PanelA_AFEAExit"


        'Document type: Assembly
        'Environment: Frame Analysis
        'Tab: Analysis
        Public Const Assembly_FrameAnalysis_ManageName As String = "Manage"
        ''' <summary>
        ''' Some Frame Analysis Ids have an underscore after "IFA" and some do not, so no one rule
        ''' builds them. "Beams" is paired with an Id ending in IFAProperties.
        ''' </summary>
        Public Const Assembly_FrameAnalysis_ManageId As String = "id_PanelA_IFAManage"
        Public Const Assembly_FrameAnalysis_BeamsName As String = "Beams"
        Public Const Assembly_FrameAnalysis_BeamsId As String = "id_PanelA_IFAProperties"
        Public Const Assembly_FrameAnalysis_ConstraintsName As String = "Constraints"
        Public Const Assembly_FrameAnalysis_ConstraintsId As String = "id_PanelA_IFAConstraints"
        Public Const Assembly_FrameAnalysis_LoadsName As String = "Loads"
        Public Const Assembly_FrameAnalysis_LoadsId As String = "id_PanelA_IFA_Loads"
        Public Const Assembly_FrameAnalysis_ConnectionsName As String = "Connections"
        Public Const Assembly_FrameAnalysis_ConnectionsId As String = "id_PanelA_IFA_Connections"
        Public Const Assembly_FrameAnalysis_SolveName As String = "Solve"
        Public Const Assembly_FrameAnalysis_SolveId As String = "id_PanelA_IFA_Solve"
        Public Const Assembly_FrameAnalysis_ResultName As String = "Result"
        Public Const Assembly_FrameAnalysis_ResultId As String = "id_PanelA_IFA_Result"
        Public Const Assembly_FrameAnalysis_DisplayName As String = "Display"
        Public Const Assembly_FrameAnalysis_DisplayId As String = "id_PanelA_IFA_Display"
        Public Const Assembly_FrameAnalysis_PublishName As String = "Publish"
        Public Const Assembly_FrameAnalysis_PublishId As String = "id_PanelA_IFA_Publish"
        Public Const Assembly_FrameAnalysis_SettingsName As String = "Settings"
        Public Const Assembly_FrameAnalysis_SettingsId As String = "id_PanelA_IFA_Settings"
        'Environment: Frame Analysis - Exit Panel
        Public Const Assembly_ExitFrameAnalysis_ExitName As String = "Exit"
        ''' <summary>
        ''' The Frame Analysis Exit Id follows the form without the underscore.
        ''' </summary>
        Public Const Assembly_ExitFrameAnalysis_ExitId As String = "id_PanelA_IFAExit"

        'Document Type: Drawing 
        'Tab: Place Views
        Public Const Drawing_PlaceViews_CreateName As String = "Create"
        ''' <summary>
        ''' The Place Views Ids mostly contain "PlaceViews". Sketch reuses the Drawing annotate
        ''' sketch value.
        ''' </summary>
        Public Const Drawing_PlaceViews_CreateId As String = "id_PanelD_PlaceViewsCreate"
        Public Const Drawing_PlaceViews_ModifyName As String = "Modify"
        Public Const Drawing_PlaceViews_ModifyId As String = "id_PanelD_PlaceViewsModify"
        Public Const Drawing_PlaceViews_SketchName As String = "Sketch"
        ''' <summary>
        ''' The Drawing Place Views, Annotate and Sketch groups all give their Sketch panel this
        ''' same Id.
        ''' </summary>
        Public Const Drawing_PlaceViews_SketchId As String = "id_PanelD_Annotate2DSketchCreate"
        Public Const Drawing_PlaceViews_SheetsName As String = "Sheets"
        ''' <summary>
        ''' The Drawing Review Sheets constant reuses this value.
        ''' </summary>
        Public Const Drawing_PlaceViews_SheetsId As String = "id_PanelD_PlaceViewsSheets"

        'Document Type: Drawing 
        'Tab: Annotate 
        Public Const Drawing_Annotate_DimensionName As String = "Dimension"
        ''' <summary>
        ''' The Drawing Annotate Ids contain "Annotate". The ESKD group below has its own parallel
        ''' set with ESKD in each Id.
        ''' </summary>
        Public Const Drawing_Annotate_DimensionId As String = "id_PanelD_AnnotateDimension"
        Public Const Drawing_Annotate_FeatureNotesName As String = "Feature Notes"
        Public Const Drawing_Annotate_FeatureNotesId As String = "id_PanelD_AnnotateFeatureNotes"
        Public Const Drawing_Annotate_TextName As String = "Text"
        Public Const Drawing_Annotate_TextId As String = "id_PanelD_AnnotateText"
        Public Const Drawing_Annotate_SymbolsName As String = "Symbols"
        Public Const Drawing_Annotate_SymbolsId As String = "id_PanelD_AnnotateSymbols"
        Public Const Drawing_Annotate_RetrieveName As String = "Retrieve"
        Public Const Drawing_Annotate_RetrieveId As String = "id_PanelD_AnnotateRetrieve"
        Public Const Drawing_Annotate_SketchName As String = "Sketch"
        Public Const Drawing_Annotate_SketchId As String = "id_PanelD_Annotate2DSketchCreate"
        Public Const Drawing_Annotate_TableName As String = "Table"
        Public Const Drawing_Annotate_TableId As String = "id_PanelD_AnnotateTable"
        Public Const Drawing_Annotate_FormatName As String = "Format"
        Public Const Drawing_Annotate_FormatId As String = "id_PanelD_AnnotateFormat"
        'Environment: Annotate ESKD
        'Tab: Annotate
        Public Const Drawing_AnnotateESKD_DrawingSheetsName As String = "Drawing Sheets"
        ''' <summary>
        ''' Every ESKD Id is distinct from its plain Annotate counterpart. Drawing Sheets exists
        ''' only in the ESKD group. The Symbols Id must be kept exactly as written, since it is
        ''' unlike the other Symbols Id.
        ''' </summary>
        Public Const Drawing_AnnotateESKD_DrawingSheetsId As String = "id_PanelD_ESKDDrawingSheets"
        Public Const Drawing_AnnotateESKD_DimensionName As String = "Dimension"
        Public Const Drawing_AnnotateESKD_DimensionId As String = "id_PanelD_ESKDAnnotateDimension"
        Public Const Drawing_AnnotateESKD_FeatureNotesName As String = "Feature Notes"
        Public Const Drawing_AnnotateESKD_FeatureNotesId As String = "id_PanelD_ESKDAnnotateFeatureNotes"
        Public Const Drawing_AnnotateESKD_TextName As String = "Text"
        Public Const Drawing_AnnotateESKD_TextId As String = "id_PanelD_ESKDAnnotateText"
        Public Const Drawing_AnnotateESKD_SymbolsName As String = "Symbols"
        Public Const Drawing_AnnotateESKD_SymbolsId As String = "id_PanelD_ESKDAnnotateSymobols"
        Public Const Drawing_AnnotateESKD_RetrieveName As String = "Retrieve"
        Public Const Drawing_AnnotateESKD_RetrieveId As String = "id_PanelD_ESKDAnnotateRetrieve"
        Public Const Drawing_AnnotateESKD_SketchName As String = "Sketch"
        Public Const Drawing_AnnotateESKD_SketchId As String = "id_PanelD_ESKD2DSketchCreate"
        Public Const Drawing_AnnotateESKD_TableName As String = "Table"
        Public Const Drawing_AnnotateESKD_TableId As String = "id_PanelD_ESKDAnnotateTable"
        Public Const Drawing_AnnotateESKD_FormatName As String = "Format"
        Public Const Drawing_AnnotateESKD_FormatId As String = "id_PanelD_ESKDAnnotateFormat"

        'Document Type: Drawing 
        'Environment: Sketch
        'Tab: Sketch
        Public Const Drawing_Sketch_SketchName As String = "Sketch"
        ''' <summary>
        ''' The Sketch Id here is the same value used by Place Views and Annotate. Create through
        ''' Format use Drawing forms of the sketch Ids.
        ''' </summary>
        Public Const Drawing_Sketch_SketchId As String = "id_PanelD_Annotate2DSketchCreate"
        Public Const Drawing_Sketch_CreateName As String = "Create"
        Public Const Drawing_Sketch_CreateId As String = "id_PanelD_2DSketchDraw"
        Public Const Drawing_Sketch_ModifyName As String = "Modify"
        Public Const Drawing_Sketch_ModifyId As String = "id_PanelD_2DSketchModify"
        Public Const Drawing_Sketch_PatternName As String = "Pattern"
        Public Const Drawing_Sketch_PatternId As String = "id_PanelD_2DSketchPattern"
        Public Const Drawing_Sketch_ConstrainName As String = "Constrain"
        Public Const Drawing_Sketch_ConstrainId As String = "id_PanelD_2DSketchConstrain"
        Public Const Drawing_Sketch_InsertName As String = "Insert"
        ''' <summary>
        ''' Drawing's Insert panel in the sketch environment shares its Id with the Part and
        ''' Assembly sketch Insert constants.
        ''' </summary>
        Public Const Drawing_Sketch_InsertId As String = "id_PanelA_2DSketchInsert"
        Public Const Drawing_Sketch_FormatName As String = "Format"
        Public Const Drawing_Sketch_FormatId As String = "id_PanelD_2DSketchFormat"
        Public Const Drawing_Sketch_MeasureName As String = "Measure"
        ''' <summary>
        ''' Same value as Drawing_Tools_MeasureId, and different from both Part and Assembly Measure
        ''' values.
        ''' </summary>
        Public Const Drawing_Sketch_MeasureId As String = "id_PanelD_ToolsMeasure"

        'Document Type: Drawing 
        'Tab: Tools
        Public Const Drawing_Tools_MeasureName As String = "Measure"
        Public Const Drawing_Tools_MeasureId As String = "id_PanelD_ToolsMeasure"
        Public Const Drawing_Tools_OptionsName As String = "Options"
        ''' <summary>
        ''' Options and Clipboard are the values shared across document types.
        ''' </summary>
        Public Const Drawing_Tools_OptionsId As String = "id_PanelP_ToolsOptions"
        Public Const Drawing_Tools_ClipboardName As String = "Clipboard"
        Public Const Drawing_Tools_ClipboardId As String = "id_PanelP_ToolsClipboard"

        'Document Type: Drawing 
        'Tab: Manage
        Public Const Drawing_Manage_UpdateName As String = "Update"
        ''' <summary>
        ''' Drawing Update shares the Part value.
        ''' </summary>
        Public Const Drawing_Manage_UpdateId As String = "id_PanelP_ToolsUpdate"
        Public Const Drawing_Manage_ParametersName As String = "Parameters"
        Public Const Drawing_Manage_ParametersId As String = "id_PanelP_ToolsParameters"
        Public Const Drawing_Manage_StylesandStandardsName As String = "Styles and Standards"
        Public Const Drawing_Manage_StylesandStandardsId As String = "id_PanelD_ToolsStylesAndStandards"
        Public Const Drawing_Manage_InsertName As String = "Insert"
        ''' <summary>
        ''' Drawing Manage Insert shares the Assembly Manage Insert value, not the Part one.
        ''' </summary>
        Public Const Drawing_Manage_InsertId As String = "id_PanelA_ToolsInsert"
        Public Const Drawing_Manage_ModifyName As String = "Modify"
        ''' <summary>
        ''' This Id has no letter after "Panel". Modify in Drawing Manage is the only constant with
        ''' this value.
        ''' </summary>
        Public Const Drawing_Manage_ModifyId As String = "id_Panel_ToolsModify"
        Public Const Drawing_Manage_DefineName As String = "Define"
        Public Const Drawing_Manage_DefineId As String = "id_PanelD_ToolsDefine"
        Public Const Drawing_Manage_iLogicName As String = "iLogic"
        ''' <summary>
        ''' Same "iLogic.RibbonPanel" value as the other iLogic constants.
        ''' </summary>
        Public Const Drawing_Manage_iLogicId As String = "iLogic.RibbonPanel"
        Public Const Drawing_Manage_ContentCenterName As String = "Content Center"
        Public Const Drawing_Manage_ContentCenterId As String = "id_PanelD_ToolsContentCenter"
        Public Const Drawing_Manage_WebName As String = "Web"
        ''' <summary>
        ''' Drawing files the shared Web Id under its Manage tab.
        ''' </summary>
        Public Const Drawing_Manage_WebId As String = "id_PanelP_ToolsWebTools"

        'Document Type: Drawing 
        'Tab: View
        Public Const Drawing_View_WindowsName As String = "Windows"
        Public Const Drawing_View_WindowsId As String = "id_PanelP_ViewWindow"
        Public Const Drawing_View_NavigateName As String = "Navigate"
        ''' <summary>
        ''' Drawing's Navigate value differs from the shared View Navigate value of the other
        ''' document types.
        ''' </summary>
        Public Const Drawing_View_NavigateId As String = "id_PanelD_ViewNavigate"

        'Document Type: Drawing 
        'Tab: Environments
        Public Const Drawing_Environments_BeginName As String = "Begin"
        Public Const Drawing_Environments_BeginId As String = "id_Panel_EnvironmentsBegin"
        Public Const Drawing_Environments_ManageName As String = "Manage"
        ''' <summary>
        ''' This Environments Manage value is reused by the Presentation and iFeatures groups.
        ''' </summary>
        Public Const Drawing_Environments_ManageId As String = "id_PanelD_EnvironmentsAddIns"

        'Document Type: Drawing 
        'Tab: Nailboard
        Public Const Drawing_Nailboard_CreateName As String = "Create"
        ''' <summary>
        ''' The Nailboard Create, Edit, Dimension and Manage Ids contain "Nailboard" and appear only
        ''' in this group.
        ''' </summary>
        Public Const Drawing_Nailboard_CreateId As String = "id_PanelD_NailboardCreate"
        Public Const Drawing_Nailboard_EditName As String = "Edit"
        Public Const Drawing_Nailboard_EditId As String = "id_PanelD_NailboardEdit"
        Public Const Drawing_Nailboard_DimensionName As String = "Dimension"
        Public Const Drawing_Nailboard_DimensionId As String = "id_PanelD_NailboardDimension"
        Public Const Drawing_Nailboard_ManageName As String = "Manage"
        Public Const Drawing_Nailboard_ManageId As String = "id_PanelD_NailboardManage"

        'Document Type: Drawing 
        'Tab: Get Started
        Public Const Drawing_GetStarted_LaunchName As String = "Launch"
        Public Const Drawing_GetStarted_LaunchId As String = "id_Panel_Launch"
        Public Const Drawing_GetStarted_MyHomeName As String = "My Home"
        Public Const Drawing_GetStarted_MyHomeId As String = "id_Panel_MyHome"
        Public Const Drawing_GetStarted_NewFeaturesName As String = "New Features"
        Public Const Drawing_GetStarted_NewFeaturesId As String = "id_Panel_GetStartedWhatsNew"
        Public Const Drawing_GetStarted_VideosandTutorialsName As String = "Videos and Tutorials"
        Public Const Drawing_GetStarted_VideosandTutorialsId As String = "id_Panel_Tutorial"

        'Document Type: Drawing 
        'Tab: Collaborate
        Public Const Drawing_Collaborate_ShareName As String = "Share"
        Public Const Drawing_Collaborate_ShareId As String = "id_Panel_OnlineDocument"

        'Document type: Drawing 
        'Environment: Edit 2D Sketch
        'Panel: Exit
        Public Const Drawing_Exit2DSketch_ExitName As String = "Exit"
        ''' <summary>
        ''' Drawing's 2D sketch Exit, distinct from the Part and Assembly sketch Exits.
        ''' </summary>
        Public Const Drawing_Exit2DSketch_ExitId As String = "id_PanelD_2DSketchExit"

        'Document type: Drawing
        'Environment: Nailboard Sketch
        'Panel: Exit 
        Public Const Drawing_ExitNailboardSketch_ExitName As String = "Exit"
        ''' <summary>
        ''' Separate from the Drawing 2D sketch Exit even though both carry the name "Exit".
        ''' </summary>
        Public Const Drawing_ExitNailboardSketch_ExitId As String = "id_PanelD_NailboardExit"

        'Document Type: Drawing 
        'Environment: Review 
        'Tab: Review
        Public Const Drawing_Review_NavigateName As String = "Navigate"
        ''' <summary>
        ''' Review uses its own Navigate, Create, Measure and Print Ids, and reuses the Place Views
        ''' Sheets Id for its Sheets panel.
        ''' </summary>
        Public Const Drawing_Review_NavigateId As String = "id_PanelD_ReviewNavigate"
        Public Const Drawing_Review_CreateName As String = "Create"
        Public Const Drawing_Review_CreateId As String = "id_PanelD_ReviewCreate"
        Public Const Drawing_Review_MeasureName As String = "Measure"
        Public Const Drawing_Review_MeasureId As String = "id_PanelD_ReviewMeasure"
        Public Const Drawing_Review_PrintName As String = "Print"
        Public Const Drawing_Review_PrintId As String = "id_PanelD_ReviewPrint"
        Public Const Drawing_Review_SheetsName As String = "Sheets"
        Public Const Drawing_Review_SheetsId As String = "id_PanelD_PlaceViewsSheets"
        'Environment: Review - Exit Panel
        Public Const Drawing_ExitReview_ExitName As String = "Exit"
        ''' <summary>
        ''' Exit Id for the Review environment.
        ''' </summary>
        Public Const Drawing_ExitReview_ExitId As String = "id_PanelD_ReviewExit"

        'Document Type: Drawing 
        'Tab: Return
        Public Const Drawing_Return_ReturnName As String = "Return"
        ''' <summary>
        ''' Drawing's Return value, not shared with the other Return constants.
        ''' </summary>
        Public Const Drawing_Return_ReturnId As String = "id_PanelD_DrawingReturn"

        'Document Type: Presentation 
        'Tab: Tools
        Public Const Presentation_Tools_OptionsName As String = "Options"
        ''' <summary>
        ''' Options and Clipboard reuse the shared values. Styles and Standards, Insert and Content
        ''' Center use Presentation-specific Ids, and Web reuses the shared value.
        ''' </summary>
        Public Const Presentation_Tools_OptionsId As String = "id_PanelP_ToolsOptions"
        Public Const Presentation_Tools_ClipboardName As String = "Clipboard"
        Public Const Presentation_Tools_ClipboardId As String = "id_PanelP_ToolsClipboard"
        Public Const Presentation_Tools_StylesandStandardsName As String = "Styles and Standards"
        Public Const Presentation_Tools_StylesandStandardsId As String = "id_PanelPn_ToolsStylesAndStandards"
        Public Const Presentation_Tools_InsertName As String = "Insert"
        ''' <summary>
        ''' The name "Insert" is paired with an Id ending in ToolsManage.
        ''' </summary>
        Public Const Presentation_Tools_InsertId As String = "id_PanelPn_ToolsManage"
        Public Const Presentation_Tools_ContentCenterName As String = "Content Center"
        Public Const Presentation_Tools_ContentCenterId As String = "id_PanelPn_ToolsContentCenter"
        Public Const Presentation_Tools_WebName As String = "Web"
        Public Const Presentation_Tools_WebId As String = "id_PanelP_ToolsWebTools"

        'Document Type: Presentation 
        'Tab: View Tab
        Public Const Presentation_View_AppearanceName As String = "Appearance"
        ''' <summary>
        ''' Presentation's Appearance is the same value Part and Assembly use. Windows and Navigate
        ''' are the shared View values.
        ''' </summary>
        Public Const Presentation_View_AppearanceId As String = "id_PanelA_ViewAppearance"
        Public Const Presentation_View_WindowsName As String = "Windows"
        Public Const Presentation_View_WindowsId As String = "id_PanelP_ViewWindow"
        Public Const Presentation_View_NavigateName As String = "Navigate"
        Public Const Presentation_View_NavigateId As String = "id_PanelC_ViewNavigate"

        'Document Type: Presentation 
        'Tab: Get Started Tab
        Public Const Presentation_Environments_BeginName As String = "Begin"
        ''' <summary>
        ''' The first two pairs under this heading carry the Environments segment in their names and
        ''' the last four carry GetStarted. Manage uses the value shared with Drawing and iFeatures.
        ''' </summary>
        Public Const Presentation_Environments_BeginId As String = "id_Panel_EnvironmentsBegin"
        Public Const Presentation_Environments_ManageName As String = "Manage"
        Public Const Presentation_Environments_ManageId As String = "id_PanelD_EnvironmentsAddIns"
        Public Const Presentation_GetStarted_LaunchName As String = "Launch"
        Public Const Presentation_GetStarted_LaunchId As String = "id_Panel_Launch"
        Public Const Presentation_GetStarted_MyHomeName As String = "My Home"
        Public Const Presentation_GetStarted_MyHomeId As String = "id_Panel_MyHome"
        Public Const Presentation_GetStarted_NewFeaturesName As String = "New Features"
        Public Const Presentation_GetStarted_NewFeaturesId As String = "id_Panel_GetStartedWhatsNew"
        Public Const Presentation_GetStarted_VideosandTutorialsName As String = "Videos and Tutorials"
        Public Const Presentation_GetStarted_VideosandTutorialsId As String = "id_Panel_Tutorial"

        'Document Type: Presentation
        'Tab: Return
        Public Const Presentation_Return_ReturnName As String = "Return"
        ''' <summary>
        ''' Presentation's Return Id, unique among the four Return values.
        ''' </summary>
        Public Const Presentation_Return_ReturnId As String = "id_PanelPn_PnReturnPanel"

        'Document Type: Presentation
        'Tab: Collaborate
        Public Const Presentation_Collaborate_ShareName As String = "Share"
        ''' <summary>
        ''' Presentation's Share Id, the value used by every Collaborate Share constant.
        ''' </summary>
        Public Const Presentation_Collaborate_ShareId As String = "id_Panel_OnlineDocument"

        'Document Type: iFeatures
        'Tab: iFeature
        Public Const iFeatures_iFeature_iFeatureName As String = "iFeature"
        ''' <summary>
        ''' The only constant pair in the iFeature tab group. No other constant uses this Id.
        ''' </summary>
        Public Const iFeatures_iFeature_iFeatureId As String = "id_PaneliF_iFeaturesIFeature"

        'Document Type: iFeatures
        'Tab: Tools
        Public Const iFeatures_Tools_OptionsName As String = "Options"
        Public Const iFeatures_Tools_OptionsId As String = "id_PanelP_ToolsOptions"
        Public Const iFeatures_Tools_FindName As String = "Find"
        Public Const iFeatures_Tools_FindId As String = "id_PanelP_ToolsFind"
        Public Const iFeatures_Tools_InsertName As String = "Insert"
        ''' <summary>
        ''' No other constant in the class uses this Insert value.
        ''' </summary>
        Public Const iFeatures_Tools_InsertId As String = "id_PanelPn_ToolsInsert"
        Public Const iFeatures_Tools_ContentCenterName As String = "Content Center"
        ''' <summary>
        ''' iFeatures has its own Content Center value. Options, Find and Web above and below reuse
        ''' shared values.
        ''' </summary>
        Public Const iFeatures_Tools_ContentCenterId As String = "id_PaneliF_ToolsContentCenter"
        Public Const iFeatures_Tools_WebName As String = "Web"
        Public Const iFeatures_Tools_WebId As String = "id_PanelP_ToolsWebTools"

        'Document Type: iFeatures
        'Tab: View
        Public Const iFeatures_View_AppearanceName As String = "Appearance"
        ''' <summary>
        ''' iFeatures has its own Appearance value. Windows and Navigate are the shared View values.
        ''' </summary>
        Public Const iFeatures_View_AppearanceId As String = "id_PaneliF_ViewAppearance"
        Public Const iFeatures_View_WindowsName As String = "Windows"
        Public Const iFeatures_View_WindowsId As String = "id_PanelP_ViewWindow"
        Public Const iFeatures_View_NavigateName As String = "Navigate"
        Public Const iFeatures_View_NavigateId As String = "id_PanelC_ViewNavigate"

        'Document Type: iFeatures
        'Tab: Get Started
        Public Const iFeatures_Environments_BeginName As String = "Begin"
        ''' <summary>
        ''' As in the Presentation block, the first two pairs here are named Environments and the
        ''' rest GetStarted. The Manage value is the one shared with Drawing.
        ''' </summary>
        Public Const iFeatures_Environments_BeginId As String = "id_Panel_EnvironmentsBegin"
        Public Const iFeatures_Environments_ManageName As String = "Manage"
        Public Const iFeatures_Environments_ManageId As String = "id_PanelD_EnvironmentsAddIns"
        Public Const iFeatures_GetStarted_LaunchName As String = "Launch"
        Public Const iFeatures_GetStarted_LaunchId As String = "id_Panel_Launch"
        Public Const iFeatures_GetStarted_MyHomeName As String = "My Home"
        Public Const iFeatures_GetStarted_MyHomeId As String = "id_Panel_MyHome"
        Public Const iFeatures_GetStarted_NewFeaturesName As String = "New Features"
        Public Const iFeatures_GetStarted_NewFeaturesId As String = "id_Panel_GetStartedWhatsNew"
        Public Const iFeatures_GetStarted_VideosandTutorialsName As String = "Videos and Tutorials"
        Public Const iFeatures_GetStarted_VideosandTutorialsId As String = "id_Panel_Tutorial"

        'Document Type: iFeatures
        'Tab: Collaborate
        Public Const iFeatures_Collaborate_ShareName As String = "Share"
        ''' <summary>
        ''' The shared Share value again.
        ''' </summary>
        Public Const iFeatures_Collaborate_ShareId As String = "id_Panel_OnlineDocument"

        'Document Type: Unknown
        'Environment: Custom View
        'Tab: Navigate
        Public Const UnknownDocument_CustomView_NavigateName As String = "Navigate"
        ''' <summary>
        ''' The Custom View Navigate and Appearance Ids are specific to this group. They are not the
        ''' shared View values of the other document types.
        ''' </summary>
        Public Const UnknownDocument_CustomView_NavigateId As String = "id_PanelU_CustomViewNavigate"
        Public Const UnknownDocument_CustomView_AppearanceName As String = "Appearance"
        Public Const UnknownDocument_CustomView_AppearanceId As String = "id_PanelU_CustomViewAppearance"

        'Document Type: Unknown
        'Environment: Custom View
        'Tab: Exit
        Public Const UnknownDocument_CustomView_ExitName As String = "Exit"
        ''' <summary>
        ''' Exit Id for the Custom View environment.
        ''' </summary>
        Public Const UnknownDocument_CustomView_ExitId As String = "id_PanelU_CustomViewExit"

        'Document Type: Unknown
        'Environment: Engineers Notebook
        'Tab: Home
        Public Const UnknownDocument_EngineersNotebook_NotesName As String = "Notes"
        ''' <summary>
        ''' The Notes, Format and Insert Ids here all contain "EngineersNotebook".
        ''' </summary>
        Public Const UnknownDocument_EngineersNotebook_NotesId As String = "id_PanelU_EngineersNotebookNotes"
        Public Const UnknownDocument_EngineersNotebook_FormatName As String = "Format"
        Public Const UnknownDocument_EngineersNotebook_FormatId As String = "id_PanelU_EngineersNotebookFormat"
        Public Const UnknownDocument_EngineersNotebook_InsertName As String = "Insert"
        Public Const UnknownDocument_EngineersNotebook_InsertId As String = "id_PanelU_EngineersNotebookInsert"

        'Document Type: Unknown
        'Environment: Engineers Notebook
        'Tab: Exit
        Public Const UnknownDocument_EngineersNotebook_ExitName As String = "Exit"
        ''' <summary>
        ''' The Notebook Exit Id contains "NotebookExit" without the "Engineers" word that the
        ''' group's other Ids carry, so it cannot be built from their pattern.
        ''' </summary>
        Public Const UnknownDocument_EngineersNotebook_ExitId As String = "id_PanelU_NotebookExit"

        'Document Type: Unknown
        'Environment: <None Active> (Empty Document)
        'Tab: Tools
        Public Const UnknownDocument_Tools_OptionsName As String = "Options"
        ''' <summary>
        ''' Options, Clipboard and Web reuse the shared values. Content Center has a value specific
        ''' to UnknownDocument.
        ''' </summary>
        Public Const UnknownDocument_Tools_OptionsId As String = "id_PanelP_ToolsOptions"
        Public Const UnknownDocument_Tools_ClipboardName As String = "Clipboard"
        Public Const UnknownDocument_Tools_ClipboardId As String = "id_PanelP_ToolsClipboard"
        Public Const UnknownDocument_Tools_ContentCenterName As String = "Content Center"
        Public Const UnknownDocument_Tools_ContentCenterId As String = "id_PanelU_ToolsContentCenter"
        Public Const UnknownDocument_Tools_WebName As String = "Web"
        Public Const UnknownDocument_Tools_WebId As String = "id_PanelP_ToolsWebTools"

        'Document Type: Unknown
        'Environment: <None Active> (Empty Document)
        'Tab: View
        Public Const UnknownDocument_View_AppearanceName As String = "Appearance"
        ''' <summary>
        ''' UnknownDocument has its own Appearance value. Windows and Navigate reuse the shared View
        ''' values.
        ''' </summary>
        Public Const UnknownDocument_View_AppearanceId As String = "id_PanelU_ViewAppearance"
        Public Const UnknownDocument_View_WindowsName As String = "Windows"
        Public Const UnknownDocument_View_WindowsId As String = "id_PanelP_ViewWindow"
        Public Const UnknownDocument_View_NavigateName As String = "Navigate"
        Public Const UnknownDocument_View_NavigateId As String = "id_PanelC_ViewNavigate"

        'Document Type: Unknown
        'Environment: <None Active> (Empty Document)
        'Tab: Get Started
        Public Const UnknownDocument_GetStarted_LaunchName As String = "Launch"
        ''' <summary>
        ''' The same Get Started values as every other document type's group.
        ''' </summary>
        Public Const UnknownDocument_GetStarted_LaunchId As String = "id_Panel_Launch"
        Public Const UnknownDocument_GetStarted_MyHomeName As String = "My Home"
        Public Const UnknownDocument_GetStarted_MyHomeId As String = "id_Panel_MyHome"
        Public Const UnknownDocument_GetStarted_NewFeaturesName As String = "New Features"
        Public Const UnknownDocument_GetStarted_NewFeaturesId As String = "id_Panel_GetStartedWhatsNew"
        Public Const UnknownDocument_GetStarted_VideosandTutorialsName As String = "Videos and Tutorials"
        Public Const UnknownDocument_GetStarted_VideosandTutorialsId As String = "id_Panel_Tutorial"

        'Document Type: Unknown
        'Environment: <None Active> (Empty Document)
        'Tab: Collaborate
        Public Const UnknownDocument_Collaborate_ShareName As String = "Share"
        ''' <summary>
        ''' The last pair in the class, with the shared Share value.
        ''' </summary>
        Public Const UnknownDocument_Collaborate_ShareId As String = "id_Panel_OnlineDocument"

    End Class


End Namespace
