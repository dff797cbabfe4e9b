Namespace Constants
''' <summary>
''' Each constant is named DisplayName_InternalNameId. The part after the underscore is the value
''' with punctuation and spaces removed. For example, "Archon:ToolbarMain" becomes
''' ArchonToolbarMainId. The values are the identifiers used to find bars and menus, so they must
''' stay exactly as written.
''' </summary>
Public Class CommandBarNames
    ''' <summary>
    ''' Entries run in order of their string values with letter case ignored. That is why this
    ''' lowercase value comes before the "AMx" group: compared letter by letter, "ad" precedes "am".
    ''' Placing a new constant by the same ordering keeps each prefix family together and makes a
    ''' duplicate value easy to spot. As with the shading-mode panel further down, the underscores
    ''' in this value carry straight into the constant name.
    ''' </summary>
    Public Const FrameAnalysisPanel_adsk_ifa_panel_mainId As String = "adsk_ifa_panel_main"
    ''' <summary>
    ''' Each member is a Const, so the compiler copies the string into every caller at build time.
    ''' After a value changes, any separately built project that uses it keeps the old text until it
    ''' is rebuilt.
    ''' </summary>
    Public Const AssemblyPanel_AMxAssemblyPanelCmdBarId As String = "AMxAssemblyPanelCmdBar"
    Public Const AssemblyReplace_AMxAssemblyReplaceCmdBarId As String = "AMxAssemblyReplaceCmdBar"
    ''' <summary>
    ''' Section_ is used twice, here and for "PMxPartSectionCmdBar" further down. The two strings
    ''' differ, so choose by the suffix or the value, never by the display name.
    ''' </summary>
    Public Const Section_AMxAssemblySectionCmdBarId As String = "AMxAssemblySectionCmdBar"
    Public Const AssemblySketch_AMxAssemblySketchCmdBarId As String = "AMxAssemblySketchCmdBar"
    Public Const AssemblyStandard_AMxAssemblyStandardCmdBarId As String = "AMxAssemblyStandardCmdBar"
    ''' <summary>
    ''' The display name CreateShrinkwrap does not occur in the value "AMxShrinkwrapCmdBar". The
    ''' part before the underscore is free text, while the suffix follows the string mechanically.
    ''' </summary>
    Public Const CreateShrinkwrap_AMxShrinkwrapCmdBarId As String = "AMxShrinkwrapCmdBar"
    Public Const WeldmentAssemblyPanel_AMxWeldmentCmdBarId As String = "AMxWeldmentCmdBar"
    Public Const WeldmentFeaturesPanel_AMxWeldmentFeatureCmdBarId As String = "AMxWeldmentFeatureCmdBar"
    ''' <summary>
    ''' Analysis_ also appears twice, here on the next line and for "FeaCommandBarInternalName".
    ''' This AnalysisVisibility value and "AnalysisMenu" share only their first word.
    ''' </summary>
    Public Const AnalysisVisibility_AnalysisCmdBarId As String = "AnalysisCmdBar"
    Public Const Analysis_AnalysisMenuId As String = "AnalysisMenu"
    ''' <summary>
    ''' Not every value ends in Bar or Menu. "AppEnvironmentCmd", "AppReturnCmd" and others end in
    ''' Cmd, and the suffix keeps whatever ending the string has, with "Id" added after it.
    ''' </summary>
    Public Const Sketch_AppEnvironmentCmdId As String = "AppEnvironmentCmd"
    Public Const File_AppFileMenuId As String = "AppFileMenu"
    Public Const NewDocument_AppFileNewDropDownCmdId As String = "AppFileNewDropDownCmd"
    ''' <summary>
    ''' Casing is copied from the value, never normalized. So "MRU" stays capitalized here, and
    ''' "CmdList" keeps its capital L.
    ''' </summary>
    Public Const RecentlyUsedFileList_AppFileOpenMRUCmdListId As String = "AppFileOpenMRUCmdList"
    Public Const AdditionalResources_AppHelpAdditionalResourcesMenuId As String = "AppHelpAdditionalResourcesMenu"
    Public Const LearningTools_AppHelpLearningToolsMenuId As String = "AppHelpLearningToolsMenu"
    Public Const Help_AppHelpMenuId As String = "AppHelpMenu"
    Public Const Support_AppHelpSupportMenuId As String = "AppHelpSupportMenu"
    Public Const InventorStandard_ApplicationStandardCmdBarId As String = "ApplicationStandardCmdBar"
    Public Const Macro_AppMacroMenuId As String = "AppMacroMenu"
    ''' <summary>
    ''' StandardMenu is the display name for "AppMenuBar". The display name need not resemble the
    ''' value it labels.
    ''' </summary>
    Public Const StandardMenu_AppMenuBarId As String = "AppMenuBar"
    Public Const OpenDocumentList_AppOpenWindowsCmdListId As String = "AppOpenWindowsCmdList"
    ''' <summary>
    ''' Several display names repeat, such as Select, File and Update, so only the suffix after the
    ''' underscore tells the constants apart.
    ''' </summary>
    Public Const Return_AppReturnCmdId As String = "AppReturnCmd"
    ''' <summary>
    ''' Five constants start with Select_: App, Assembly, Drawing, Part and Presentation. Each value
    ''' carries its environment prefix before "SelectCmd", so that prefix is what separates them.
    ''' </summary>
    Public Const Select_AppSelectCmdId As String = "AppSelectCmd"
    Public Const Toolbar_AppToolbarViewMenuId As String = "AppToolbarViewMenu"
    Public Const Tools_AppToolsMenuId As String = "AppToolsMenu"
    ''' <summary>
    ''' Update_ covers four values, App, Assembly, Drawing and Part, built on the same pattern as
    ''' the Select_ group.
    ''' </summary>
    Public Const Update_AppUpdateCmdId As String = "AppUpdateCmd"
    Public Const View_AppViewMenuId As String = "AppViewMenu"
    Public Const Web_AppWebMenuId As String = "AppWebMenu"
    ''' <summary>
    ''' Window_ occurs only twice, for "AppWindowMenu" and "NotebookWindowMenu".
    ''' </summary>
    Public Const Window_AppWindowMenuId As String = "AppWindowMenu"
    ''' <summary>
    ''' Colons in the value are dropped from the constant name, but they must stay in the string.
    ''' </summary>
    Public Const InventorStudio_ArchonToolbarMainId As String = "Archon:ToolbarMain"
    ''' <summary>
    ''' The Assembly, Part, Presentation and DrawingManger prefixes each have Edit, File, Format,
    ''' Insert, MenuBar, Tools and View values. When a constant is copied from one set to make
    ''' another, both the string and the suffix of the name must change together, or the name will
    ''' point at the wrong identifier.
    ''' </summary>
    Public Const Edit_AssemblyEditMenuId As String = "AssemblyEditMenu"
    Public Const File_AssemblyFileMenuId As String = "AssemblyFileMenu"
    Public Const Format_AssemblyFormatMenuId As String = "AssemblyFormatMenu"
    Public Const Insert_AssemblyInsertMenuId As String = "AssemblyInsertMenu"
    ''' <summary>
    ''' AssemblyMenu labels "AssemblyMenuBar". Part has two PartMenu_ constants, one for
    ''' "PartFeatureMenuBar" and one for "PartMenuBar".
    ''' </summary>
    Public Const AssemblyMenu_AssemblyMenuBarId As String = "AssemblyMenuBar"
    Public Const ObjectVisibility_AssemblyObjectVisibilityMenuId As String = "AssemblyObjectVisibilityMenu"
    Public Const Select_AssemblySelectCmdId As String = "AssemblySelectCmd"
    Public Const Sketch_AssemblySketchCmdId As String = "AssemblySketchCmd"
    Public Const Tools_AssemblyToolsMenuId As String = "AssemblyToolsMenu"
    Public Const Update_AssemblyUpdateCmdId As String = "AssemblyUpdateCmd"
    Public Const View_AssemblyViewMenuId As String = "AssemblyViewMenu"
    ''' <summary>
    ''' This value has two colon-separated levels, and all three parts must stay in the string.
    ''' </summary>
    Public Const AssemblyBonusTools_AutodeskAssemblyBonusToolsAssemblyBonusToolsToolbarId As String = "Autodesk:AssemblyBonusTools:AssemblyBonusToolsToolbar"
    ''' <summary>
    ''' Colons are removed from the suffix, but underscores inside the value are kept.
    ''' "CADC:Cable:Import_Export_MRU" becomes CADCCableImport_Export_MRUId. So an underscore after
    ''' the first one in a constant name can belong to the value.
    ''' </summary>
    Public Const ImportExportMRUbutton_CADCCableImport_Export_MRUId As String = "CADC:Cable:Import_Export_MRU"
    ''' <summary>
    ''' RoutePanel_ is shared with the spaced value below. Only the suffix tells these two apart.
    ''' </summary>
    Public Const RoutePanel_CADCParametricRouteConstraintBarCopyId As String = "CADC:ParametricRouteConstraintBarCopy"
    ''' <summary>
    ''' The spaces in this value are part of the identifier and must not be trimmed.
    ''' </summary>
    Public Const RoutePanel_CADCRoute3DSketchInternNameId As String = "CADC:Route 3D Sketch Intern Name"
    ''' <summary>
    ''' The trailing "Copy" here, and in several HSL:Piping values, is part of the identifier and
    ''' must be kept.
    ''' </summary>
    Public Const TubePipeRouteStandard_CADCSketch3DToolBarRouteCopyId As String = "CADC:Sketch3DToolBarRouteCopy"
    ''' <summary>
    ''' The dots in this value are removed from the constant name only.
    ''' </summary>
    Public Const FrameGenerator_comautodeskFGToolBarId As String = "com.autodesk.FG.ToolBar"
    Public Const Convert_ConvertSubtypeMenuId As String = "ConvertSubtypeMenu"
    ''' <summary>
    ''' The "DLx" values run from here through "DLxPointAttribsCmd". Their display names vary
    ''' freely, so search for them by string.
    ''' </summary>
    Public Const DrawingAnnotationPanel_DLxDrawingAnnotationPanelCmdBarId As String = "DLxDrawingAnnotationPanelCmdBar"
    Public Const DrawingBalloon_DLxDrawingBalloonCmdBarId As String = "DLxDrawingBalloonCmdBar"
    Public Const DrawingCenterMarks_DLxDrawingCenterMarksCmdBarId As String = "DLxDrawingCenterMarksCmdBar"
    Public Const DrawingCustomViewStandard_DLxDrawingCustomViewCmdBarId As String = "DLxDrawingCustomViewCmdBar"
    Public Const DrawingDatum_DLxDrawingDatumCmdBarId As String = "DLxDrawingDatumCmdBar"
    ''' <summary>
    ''' These three Dimension entries say Toolbar in the display name but CmdBar in the value. Only
    ''' the value matters for lookup.
    ''' </summary>
    Public Const DimensionBaselineToolbar_DLxDrawingDimBaselineCmdBarId As String = "DLxDrawingDimBaselineCmdBar"
    Public Const DimensionChainToolbar_DLxDrawingDimChainCmdBarId As String = "DLxDrawingDimChainCmdBar"
    Public Const DimensionOrdinateToolbar_DLxDrawingDimOrdinateCmdBarId As String = "DLxDrawingDimOrdinateCmdBar"
    Public Const DrawingHoleTable_DLxDrawingHoleTableCmdBarId As String = "DLxDrawingHoleTableCmdBar"
    ''' <summary>
    ''' This value spells "ToolBar" with a capital B, as do several others further on. Elsewhere
    ''' "Toolbar" is used, so copy the exact casing of each value.
    ''' </summary>
    Public Const DrawingReviewPanel_DLxDrawingReviewToolBarId As String = "DLxDrawingReviewToolBar"
    Public Const DrawingRevisionTable_DLxDrawingRevisionTableCmdBarId As String = "DLxDrawingRevisionTableCmdBar"
    Public Const SheetMetalNotes_DLxDrawingSheetMetalNoteCmdBarId As String = "DLxDrawingSheetMetalNoteCmdBar"
    Public Const DrawingSketchPanel_DLxDrawingSketchCmdBarId As String = "DLxDrawingSketchCmdBar"
    Public Const DrawingSketchStandard_DLxDrawingSketchStandardCmdBarId As String = "DLxDrawingSketchStandardCmdBar"
    Public Const DrawingStandard_DLxDrawingStandardCmdBarId As String = "DLxDrawingStandardCmdBar"
    Public Const DrawingViewsPanel_DLxDrawingViewsPanelCmdBarId As String = "DLxDrawingViewsPanelCmdBar"
    Public Const WeldAnnotations_DLxDrawingWeldAnnotationCmdBarId As String = "DLxDrawingWeldAnnotationCmdBar"
    ''' <summary>
    ''' The lowercase "for" in the display name is kept as written, since identifiers here are not
    ''' recased.
    ''' </summary>
    Public Const SketchPointAttributesforDrawings_DLxPointAttribsCmdId As String = "DLxPointAttribsCmd"
    ''' <summary>
    ''' "PopUp" has a capital U in this value, while the later popup values write "Popup". Each must
    ''' keep its own casing.
    ''' </summary>
    Public Const VaultServer_DMServerPopUpId As String = "DMServerPopUp"
    ''' <summary>
    ''' Drawing values come in two prefix families, DrawingCustom and DrawingManger. Each family has
    ''' its own File, View and MenuBar entry, so File_ and View_ each appear under both.
    ''' </summary>
    Public Const File_DrawingCustomFileMenuId As String = "DrawingCustomFileMenu"
    Public Const DrawingViewMenu_DrawingCustomMenuBarId As String = "DrawingCustomMenuBar"
    Public Const Rotate_DrawingCustomRotateMenuId As String = "DrawingCustomRotateMenu"
    Public Const Shaded_DrawingCustomShadedMenuId As String = "DrawingCustomShadedMenu"
    Public Const View_DrawingCustomViewMenuId As String = "DrawingCustomViewMenu"
    Public Const Zoom_DrawingCustomZoomMenuId As String = "DrawingCustomZoomMenu"
    ''' <summary>
    ''' "Manger" is spelled this way in the values, and the constant names follow that spelling;
    ''' keep both as they are.
    ''' </summary>
    Public Const AlignViews_DrawingMangerAlignViewsMenuId As String = "DrawingMangerAlignViewsMenu"
    Public Const Edit_DrawingMangerEditMenuId As String = "DrawingMangerEditMenu"
    Public Const File_DrawingMangerFileMenuId As String = "DrawingMangerFileMenu"
    Public Const Format_DrawingMangerFormatMenuId As String = "DrawingMangerFormatMenu"
    Public Const Insert_DrawingMangerInsertMenuId As String = "DrawingMangerInsertMenu"
    Public Const DrawingMenu_DrawingMangerMenuBarId As String = "DrawingMangerMenuBar"
    Public Const ModelViews_DrawingMangerModelViewsMenuId As String = "DrawingMangerModelViewsMenu"
    Public Const Tools_DrawingMangerToolsMenuId As String = "DrawingMangerToolsMenu"
    Public Const View_DrawingMangerViewMenuId As String = "DrawingMangerViewMenu"
    ''' <summary>
    ''' Select, Sketch and Update for drawings use the bare "Drawing" prefix, without Custom or
    ''' Manger.
    ''' </summary>
    Public Const Select_DrawingSelectCmdId As String = "DrawingSelectCmd"
    Public Const Sketch_DrawingSketchCmdId As String = "DrawingSketchCmd"
    Public Const Update_DrawingUpdateCmdId As String = "DrawingUpdateCmd"
    ''' <summary>
    ''' The "DXx" prefix here is distinct from the "DLx" drawing group above.
    ''' </summary>
    Public Const PresentationStandard_DXxPresentationStandardCmdBarId As String = "DXxPresentationStandardCmdBar"
    ''' <summary>
    ''' This value contains spaces and an apostrophe, and it must be kept verbatim.
    ''' </summary>
    Public Const DynamicSimulation_DynamicSimulationCommandBarsInternalNameId As String = "Dynamic Simulation CommandBar's Internal Name"
    ''' <summary>
    ''' Fifteen "FD" values follow, and fourteen of them share the display name DesignAccelerator.
    ''' That name alone identifies nothing, so always go by the suffix.
    ''' </summary>
    Public Const DesignAccelerator_FDBeamsBarId As String = "FDBeamsBar"
    Public Const DesignAccelerator_FDBearingsBarId As String = "FDBearingsBar"
    Public Const DesignAccelerator_FDBeltsBarId As String = "FDBeltsBar"
    Public Const DesignAccelerator_FDBrakesBarId As String = "FDBrakesBar"
    Public Const DesignAccelerator_FDDesignAcceleratorBarId As String = "FDDesignAcceleratorBar"
    Public Const DesignAccelerator_FDGearsBarId As String = "FDGearsBar"
    Public Const DesignAccelerator_FDHubsBarId As String = "FDHubsBar"
    Public Const DesignAccelerator_FDPanelBarId As String = "FDPanelBar"
    Public Const DesignAccelerator_FDPinsBarId As String = "FDPinsBar"
    ''' <summary>
    ''' "FDShaftBar" is singular while its neighbours are plural. Keep it as written.
    ''' </summary>
    Public Const DesignAccelerator_FDShaftBarId As String = "FDShaftBar"
    Public Const DesignAccelerator_FDSoldersBarId As String = "FDSoldersBar"
    ''' <summary>
    ''' This is the one FD entry labelled Solve_ instead of DesignAccelerator_.
    ''' </summary>
    Public Const Solve_FDSolverBarId As String = "FDSolverBar"
    Public Const DesignAccelerator_FDSpringsBarId As String = "FDSpringsBar"
    Public Const DesignAccelerator_FDTolerancesBarId As String = "FDTolerancesBar"
    Public Const DesignAccelerator_FDWeldsBarId As String = "FDWeldsBar"
    Public Const Analysis_FeaCommandBarInternalNameId As String = "FeaCommandBarInternalName"
    Public Const ShadingMode_FeaShadingSplitBarCmdId As String = "FeaShadingSplitBarCmd"
    ''' <summary>
    ''' Each colon-separated level is simply joined in the suffix. "HSL:Cable:DefaultToolbar"
    ''' becomes HSLCableDefaultToolbarId.
    ''' </summary>
    Public Const CableDefaultToolbar_HSLCableDefaultToolbarId As String = "HSL:Cable:DefaultToolbar"
    Public Const DisplaySettings_HSLCableDisplaySettingsPopupId As String = "HSL:Cable:DisplaySettingsPopup"
    Public Const Nailboard_HSLCableNailboardToolbarId As String = "HSL:Cable:NailboardToolbar"
    Public Const HarnessPartFeatures_HSLCablePartToolbarId As String = "HSL:Cable:PartToolbar"
    Public Const CableHarness_HSLCableToolbarId As String = "HSL:Cable:Toolbar"
    Public Const TubePipeRunsPanel_HSLPipingAssemblyPanelCopyId As String = "HSL:Piping:AssemblyPanelCopy"
    Public Const TubePipeHosePanel_HSLPipingAssemblyPanelHoseCopyId As String = "HSL:Piping:AssemblyPanelHoseCopy"
    ''' <summary>
    ''' "RunCopy" and "RunsCopy" on the next line are separate values. They differ only by the "s".
    ''' </summary>
    Public Const TubePipeRunStandard_HSLPipingAssemblyToolBarRunCopyId As String = "HSL:Piping:AssemblyToolBarRunCopy"
    Public Const TubePipeRunsStandard_HSLPipingAssemblyToolBarRunsCopyId As String = "HSL:Piping:AssemblyToolBarRunsCopy"
    ''' <summary>
    ''' TubePipe_ is a different display name from the TubePipeRuns, TubePipeRun and TubePipeHose
    ''' names above it.
    ''' </summary>
    Public Const TubePipe_HSLPipingPipingRunId As String = "HSL:Piping:PipingRun"
    ''' <summary>
    ''' This value keeps its own lowercase, underscore-separated form, so the constant suffix is
    ''' lowercase too.
    ''' </summary>
    Public Const FrameAnalysisShadingModePanel_ifa_panel_shading_modeId As String = "ifa_panel_shading_mode"
    ''' <summary>
    ''' SketchProperties labels "LinePropertiesCmdBar". Neither the display name nor the value
    ''' derives from the other.
    ''' </summary>
    Public Const SketchProperties_LinePropertiesCmdBarId As String = "LinePropertiesCmdBar"
    Public Const SheetMetalFeatures_MBxSheetMetalFeatureCmdBarId As String = "MBxSheetMetalFeatureCmdBar"
    Public Const CoreCavity_MoldCoreCavityToolBarId As String = "MoldCoreCavityToolBar"
    ''' <summary>
    ''' Seven values starting with "Mold" share the display name MoldDesign, and the doubled
    ''' "MoldMold" in this one is part of the string.
    ''' </summary>
    Public Const MoldDesign_MoldMoldBaseToolsId As String = "MoldMoldBaseTools"
    Public Const MoldDesign_MoldOrientationToolsId As String = "MoldOrientationTools"
    Public Const MoldDesign_MoldPartingAssistantToolsId As String = "MoldPartingAssistantTools"
    Public Const MoldDesign_MoldPlasticPartToolsId As String = "MoldPlasticPartTools"
    Public Const MoldDesign_MoldRunnerToolsId As String = "MoldRunnerTools"
    Public Const MoldDesign_MoldSketchToolsId As String = "MoldSketchTools"
    Public Const MoldDesign_MoldToolBarId As String = "MoldToolBar"
    ''' <summary>
    ''' The "NBx" values and the "Notebook" menu values that follow form separate families.
    ''' </summary>
    Public Const NotebookPanel_NBxNotebookPanelCmdBarId As String = "NBxNotebookPanelCmdBar"
    Public Const NotebookStandard_NBxNotebookStandardCmdBarId As String = "NBxNotebookStandardCmdBar"
    Public Const Edit_NotebookEditMenuId As String = "NotebookEditMenu"
    Public Const File_NotebookFileMenuId As String = "NotebookFileMenu"
    Public Const Insert_NotebookInsertMenuId As String = "NotebookInsertMenu"
    Public Const NotebookMenu_NotebookMenuBarId As String = "NotebookMenuBar"
    ''' <summary>
    ''' Notebook's menus include Window but no Format, so the notebook set does not line up
    ''' one-for-one with the assembly or part sets.
    ''' </summary>
    Public Const TextColor_NotebookTextColorCmdId As String = "NotebookTextColorCmd"
    Public Const Tools_NotebookToolsMenuId As String = "NotebookToolsMenu"
    Public Const View_NotebookViewMenuId As String = "NotebookViewMenu"
    Public Const Window_NotebookWindowMenuId As String = "NotebookWindowMenu"
    Public Const Applications_ParallelApplicationsMenuId As String = "ParallelApplicationsMenu"
    ''' <summary>
    ''' Part has two File_ values, "PartFeatureFileMenu" and "PartFileMenu", and two Tools_ values
    ''' along the same split.
    ''' </summary>
    Public Const Edit_PartEditMenuId As String = "PartEditMenu"
    Public Const File_PartFeatureFileMenuId As String = "PartFeatureFileMenu"
    Public Const PartMenu_PartFeatureMenuBarId As String = "PartFeatureMenuBar"
    Public Const Tools_PartFeatureToolsMenuId As String = "PartFeatureToolsMenu"
    Public Const File_PartFileMenuId As String = "PartFileMenu"
    Public Const Format_PartFormatMenuId As String = "PartFormatMenu"
    Public Const Insert_PartInsertMenuId As String = "PartInsertMenu"
    Public Const PartMenu_PartMenuBarId As String = "PartMenuBar"
    Public Const ObjectVisibility_PartObjectVisibilityMenuId As String = "PartObjectVisibilityMenu"
    Public Const Select_PartSelectCmdId As String = "PartSelectCmd"
    Public Const Sketch_PartSketchCmdId As String = "PartSketchCmd"
    Public Const Tools_PartToolsMenuId As String = "PartToolsMenu"
    Public Const Update_PartUpdateCmdId As String = "PartUpdateCmd"
    Public Const View_PartViewMenuId As String = "PartViewMenu"
    ''' <summary>
    ''' A leading underscore is added because a Visual Basic identifier cannot start with a digit.
    ''' The value itself has no underscore.
    ''' </summary>
    Public Const _3DAToolbar_PMx3DAToolBarId As String = "PMx3DAToolBar"
    ''' <summary>
    ''' A Visual Basic identifier may begin with a lowercase letter, so the lowercase "i" in
    ''' iFeature needs no leading underscore.
    ''' </summary>
    Public Const iFeaturePanel_PMxiFeatureCatalogCmdBarId As String = "PMxiFeatureCatalogCmdBar"
    Public Const iFeatureStandard_PMxiFeatureStandardCmdBarId As String = "PMxiFeatureStandardCmdBar"
    Public Const ConstructionPanel_PMxPartConstructionCmdBarId As String = "PMxPartConstructionCmdBar"
    Public Const PartFeatures_PMxPartFeatureCmdBarId As String = "PMxPartFeatureCmdBar"
    Public Const FlatPatternEditFeatures_PMxPartFlatPatternEditCmdBarId As String = "PMxPartFlatPatternEditCmdBar"
    Public Const Section_PMxPartSectionCmdBarId As String = "PMxPartSectionCmdBar"
    ''' <summary>
    ''' The same leading-underscore rule applies to the 2D and 3D sketch entries below.
    ''' </summary>
    Public Const _2DSketchPanel_PMxPartSketchCmdBarId As String = "PMxPartSketchCmdBar"
    Public Const ExplicitPanel_PMxPartSolidEditCmdBarId As String = "PMxPartSolidEditCmdBar"
    Public Const PartStandard_PMxPartStandardCmdBarId As String = "PMxPartStandardCmdBar"
    Public Const RepairPanel_PMxPartSurfaceRepairCmdBarId As String = "PMxPartSurfaceRepairCmdBar"
    ''' <summary>
    ''' FreeformPanel labels a value containing "TSpline". The display name does not echo the
    ''' string.
    ''' </summary>
    Public Const FreeformPanel_PMxPartTSplineCmdBarId As String = "PMxPartTSplineCmdBar"
    Public Const PlasticFeatures_PMxPlasticFeatureCmdBarId As String = "PMxPlasticFeatureCmdBar"
    ''' <summary>
    ''' The display name here begins with a product word the value lacks. The string alone is
    ''' "PreciseInputCmdBar".
    ''' </summary>
    Public Const InventorPreciseInput_PreciseInputCmdBarId As String = "PreciseInputCmdBar"
    Public Const Edit_PresentationEditMenuId As String = "PresentationEditMenu"
    Public Const File_PresentationFileMenuId As String = "PresentationFileMenu"
    Public Const Format_PresentationFormatMenuId As String = "PresentationFormatMenu"
    Public Const Insert_PresentationInsertMenuId As String = "PresentationInsertMenu"
    Public Const PresentationMenu_PresentationMenuBarId As String = "PresentationMenuBar"
    Public Const Select_PresentationSelectCmdId As String = "PresentationSelectCmd"
    Public Const Tools_PresentationToolsMenuId As String = "PresentationToolsMenu"
    Public Const View_PresentationViewMenuId As String = "PresentationViewMenu"
    ''' <summary>
    ''' 3D sketch values come from two prefixes, "S3x" and "SCxSketch3d". The leading "3D" in the
    ''' display name does not tell which prefix the value has.
    ''' </summary>
    Public Const _3DSketchArc_S3xSketchArcCmdBarId As String = "S3xSketchArcCmdBar"
    Public Const _3DSketchConstraints_S3xSketchConstraintCmdBarId As String = "S3xSketchConstraintCmdBar"
    Public Const _3DSketchLine_S3xSketchLineCmdBarId As String = "S3xSketchLineCmdBar"
    Public Const _3DSketch_SCxSketch3dCmdBarId As String = "SCxSketch3dCmdBar"
    Public Const _3DSketchStandard_SCxSketch3dStandardCmdBarId As String = "SCxSketch3dStandardCmdBar"
    ''' <summary>
    ''' Every _2DSketch constant from here down uses the "SCx" prefix. The one exception,
    ''' _2DSketchPanel above, points at a "PMx" value.
    ''' </summary>
    Public Const _2DSketchArc_SCxSketchArcCmdBarId As String = "SCxSketchArcCmdBar"
    Public Const _2DSketchCircle_SCxSketchCircleCmdBarId As String = "SCxSketchCircleCmdBar"
    Public Const _2DSketchConstraints_SCxSketchConstraintCmdBarId As String = "SCxSketchConstraintCmdBar"
    Public Const _2DSketchDerived_SCxSketchDerivedCmdBarId As String = "SCxSketchDerivedCmdBar"
    Public Const _2DSketchTreatments_SCxSketchFilletChamferCmdBarId As String = "SCxSketchFilletChamferCmdBar"
    Public Const _2DSketchLine_SCxSketchLineCmdBarId As String = "SCxSketchLineCmdBar"
    Public Const _2DSketchRectangle_SCxSketchRectangleCmdBarId As String = "SCxSketchRectangleCmdBar"
    Public Const _2DSketchSlot_SCxSketchSlotCmdBarId As String = "SCxSketchSlotCmdBar"
    Public Const _2DSketchStandard_SCxSketchStandardCmdBarId As String = "SCxSketchStandardCmdBar"
    Public Const _2DSketchText_SCxSketchTextCmdBarId As String = "SCxSketchTextCmdBar"
    ''' <summary>
    ''' The Run and Runs entries differ only by the final "s". Both are listed because they are
    ''' separate identifiers.
    ''' </summary>
    Public Const DisplayUpdateSettings_TPDeferUpdateButtonPopupRunId As String = "TP:DeferUpdate:ButtonPopup:Run"
    Public Const DisplayUpdateSettings_TPDeferUpdateButtonPopupRunsId As String = "TP:DeferUpdate:ButtonPopup:Runs"
    ''' <summary>
    ''' The "UCx" values cover configurations and work geometry, and their display names differ in
    ''' wording from the strings.
    ''' </summary>
    Public Const iPartiAssembly_UCxConfigsCmdBarId As String = "UCxConfigsCmdBar"
    Public Const EditScope_UCxConfigsEditScopeCmdBarId As String = "UCxConfigsEditScopeCmdBar"
    ''' <summary>
    ''' These Work entries say Toolbar in the display name but CmdBar in the value.
    ''' </summary>
    Public Const WorkAxisToolbar_UCxWorkAxisCmdBarId As String = "UCxWorkAxisCmdBar"
    Public Const WorkPlaneToolbar_UCxWorkPlaneCmdBarId As String = "UCxWorkPlaneCmdBar"
    Public Const WorkPointToolbar_UCxWorkPointCmdBarId As String = "UCxWorkPointCmdBar"
    ''' <summary>
    ''' "Unknown" is part of these values themselves, not a placeholder.
    ''' </summary>
    Public Const Camera_UnknownFWxCameraCmdId As String = "UnknownFWxCameraCmd"
    Public Const ComponentOpacity_UnknownFWxComponentOpacityCmdId As String = "UnknownFWxComponentOpacityCmd"
    Public Const GroundPlane_UnknownFWxGroundPlaneCmdId As String = "UnknownFWxGroundPlaneCmd"
    ''' <summary>
    ''' Orbit labels a value containing "Rotate". Someone searching by feature name must look at the
    ''' string.
    ''' </summary>
    Public Const Orbit_UnknownFWxRotateCmdId As String = "UnknownFWxRotateCmd"
    Public Const Shading_UnknownFWxShadingCmdId As String = "UnknownFWxShadingCmd"
    Public Const Shadow_UnknownFWxShadowCmdId As String = "UnknownFWxShadowCmd"
    ''' <summary>
    ''' Vault_ is used twice, for a command bar and a menu popup. The popup value writes "Popup"
    ''' with a lowercase u.
    ''' </summary>
    Public Const VaultBrowserCommands_VaultBrowserPopupId As String = "VaultBrowserPopup"
    Public Const Vault_VaultCmdBarId As String = "VaultCmdBar"
    Public Const Vault_VaultMenuPopupId As String = "VaultMenuPopup"
End Class
End Namespace
