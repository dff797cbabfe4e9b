Namespace Constants
	''' <summary>
	''' Tab labels and ids, grouped by ribbon with the prefixes from RibbonNames. Name is the
	''' English label and Id identifies the tab. The same id appears in several ribbons, such as
	''' id_TabTools, so an id only picks one tab together with its ribbon.
	''' </summary>
	Public Class RibbonTabNames
		''' <summary>
		''' Tabs of the ZeroDoc ribbon, shown with no document open.
		''' </summary>
		Public Const ZeroDoc_GetStartedName As String = "Get Started"
		''' <summary>
		''' Get Started uses the same id, id_GetStarted, in all seven groups of this class, and that
		''' id has no "Tab" in it. So a tab id alone never tells which ribbon a constant came from.
		''' </summary>
		Public Const ZeroDoc_GetStartedId As String = "id_GetStarted"
		Public Const ZeroDoc_ToolsName As String = "Tools"
		''' <summary>
		''' Each group declares its own copy of id_TabTools. Six groups use this value, but
		''' UnknownDocument does not, so editing one copy leaves the others unchanged. These are
		''' Const values, so other assemblies that use them keep the old value until they are
		''' recompiled.
		''' </summary>
		Public Const ZeroDoc_ToolsId As String = "id_TabTools"
		Public Const ZeroDoc_AddInsName As String = "Add-Ins"
		''' <summary>
		''' Add-Ins puts "Tab" at the end of its id (id_AddInsTab), not after "id_". A test for the
		''' "id_Tab" prefix does not match it. Every group except UnknownDocument has this id.
		''' </summary>
		Public Const ZeroDoc_AddInsId As String = "id_AddInsTab"
		Public Const ZeroDoc_InventorDebugName As String = "Inventor Debug"
		''' <summary>
		''' Inventor Debug follows the same trailing-"Tab" pattern as Add-Ins, and it appears with
		''' this exact id in all seven groups.
		''' </summary>
		Public Const ZeroDoc_InventorDebugId As String = "id_InventorDebugTab"
		Public Const ZeroDoc_CollaborateName As String = "Collaborate"
		''' <summary>
		''' The Collaborate tab uses id_OnlineTab in every ribbon, not a name built from its label.
		''' </summary>
		Public Const ZeroDoc_CollaborateId As String = "id_OnlineTab"

		''' <summary>
		''' Tabs of the part ribbon.
		''' </summary>
		Public Const Part_SheetMetalName As String = "Sheet Metal"
		''' <summary>
		''' Sheet Metal and Flat Pattern appear only in the Part group. Each id is "id_Tab" plus the
		''' label with its space removed, e.g. "Flat Pattern" becomes id_TabFlatPattern.
		''' </summary>
		Public Const Part_SheetMetalId As String = "id_TabSheetMetal"
		Public Const Part_FlatPatternName As String = "Flat Pattern"
		Public Const Part_FlatPatternId As String = "id_TabFlatPattern"
		Public Const Part_3DModelName As String = "3D Model"
		''' <summary>
		''' The id drops the "3D" in the label, so "3D Model" is id_TabModel. Assembly_3DModelId has
		''' the same value.
		''' </summary>
		Public Const Part_3DModelId As String = "id_TabModel"
		Public Const Part_SketchName As String = "Sketch"
		''' <summary>
		''' Part, Assembly and Drawing all use id_TabSketch. The matching exit id,
		''' id_TabSketch_Exit, is likewise the same in all three groups.
		''' </summary>
		Public Const Part_SketchId As String = "id_TabSketch"
		Public Const Part_InspectName As String = "Inspect"
		''' <summary>
		''' Inspect is shared with the Assembly group under the same id. Drawing has no Inspect
		''' constant.
		''' </summary>
		Public Const Part_InspectId As String = "id_TabInspect"
		Public Const Part_ToolsName As String = "Tools"
		Public Const Part_ToolsId As String = "id_TabTools"
		Public Const Part_ManageName As String = "Manage"
		Public Const Part_ManageId As String = "id_TabManage"
		Public Const Part_ViewName As String = "View"
		''' <summary>
		''' id_TabView is used by Part, Assembly, Drawing, Presentation and iFeatures.
		''' UnknownDocument gives its View tab a different id.
		''' </summary>
		Public Const Part_ViewId As String = "id_TabView"
		Public Const Part_EnvironmentsName As String = "Environments"
		Public Const Part_EnvironmentsId As String = "id_TabEnvironments"
		Public Const Part_GetStartedName As String = "Get Started"
		Public Const Part_GetStartedId As String = "id_GetStarted"
		Public Const Part_AddInsName As String = "Add-Ins"
		Public Const Part_AddInsId As String = "id_AddInsTab"
		Public Const Part_CollaborateName As String = "Collaborate"
		Public Const Part_CollaborateId As String = "id_OnlineTab"
		''' <summary>
		''' Exit tabs usually add "_Exit" to the id of the tab they close. For example, id_TabSketch
		''' becomes id_TabSketch_Exit.
		''' </summary>
		Public Const Part_Exit2DSketchName As String = "Exit 2D Sketch"
		''' <summary>
		''' The label says "2D Sketch", but the id it closes is the plain Sketch tab, id_TabSketch.
		''' The "2D" lives only in the label.
		''' </summary>
		Public Const Part_Exit2DSketchId As String = "id_TabSketch_Exit"
		Public Const Part_3DSketchName As String = "3D Sketch"
		''' <summary>
		''' Unlike 3D Model, this id keeps the "3D": "3D Sketch" becomes id_Tab3DSketch.
		''' </summary>
		Public Const Part_3DSketchId As String = "id_Tab3DSketch"
		Public Const Part_Exit3DSketchName As String = "Exit 3D Sketch"
		''' <summary>
		''' This follows the exit rule directly: id_Tab3DSketch plus "_Exit" gives
		''' id_Tab3DSketch_Exit.
		''' </summary>
		Public Const Part_Exit3DSketchId As String = "id_Tab3DSketch_Exit"
		Public Const Part_ConstructionName As String = "Construction"
		Public Const Part_ConstructionId As String = "id_TabConstruction"
		Public Const Part_ExitConstructionName As String = "Exit Construction"
		Public Const Part_ExitConstructionId As String = "id_TabConstruction_Exit"
		Public Const Part_EditBaseSolidName As String = "Edit Base Solid"
		Public Const Part_EditBaseSolidId As String = "id_TabEditBaseSolid"
		Public Const Part_ExitBaseSolidName As String = "Exit Base Solid"
		''' <summary>
		''' The label drops the word "Edit", but the id keeps it. It is id_TabEditBaseSolid plus
		''' "_Exit", not a name built from "Exit Base Solid".
		''' </summary>
		Public Const Part_ExitBaseSolidId As String = "id_TabEditBaseSolid_Exit"
		Public Const Part_RepairName As String = "Repair"
		''' <summary>
		''' The id adds "Surface", which the label lacks: "Repair" becomes id_TabSurfaceRepair. Exit
		''' Repair just below adds "_Exit" to that id.
		''' </summary>
		Public Const Part_RepairId As String = "id_TabSurfaceRepair"
		Public Const Part_ExitRepairName As String = "Exit Repair"
		Public Const Part_ExitRepairId As String = "id_TabSurfaceRepair_Exit"
		''' <summary>
		''' This plain "Exit" tab closes Freeform, since its id is id_TabTSpline plus "_Exit".
		''' </summary>
		Public Const Part_ExitName As String = "Exit"
		''' <summary>
		''' Presentation_ExitName has this same label "Exit", but its id is id_TabEditView_Exit. The
		''' two "Exit" tabs differ only by id and ribbon.
		''' </summary>
		Public Const Part_ExitId As String = "id_TabTSpline_Exit"
		Public Const Part_RouteName As String = "Route"
		Public Const Part_RouteId As String = "id_TabRoute"
		Public Const Part_ExitRouteName As String = "Exit Route"
		Public Const Part_ExitRouteId As String = "id_TabRoute_Exit"
		Public Const Part_RenderName As String = "Render"
		''' <summary>
		''' Nothing in the "Exit Studio" label ties it to Render. Only its id does, because
		''' id_TabRender plus "_Exit" is id_TabRender_Exit. The Assembly group repeats this pair
		''' with the same values.
		''' </summary>
		Public Const Part_RenderId As String = "id_TabRender"
		Public Const Part_ExitStudioName As String = "Exit Studio"
		Public Const Part_ExitStudioId As String = "id_TabRender_Exit"
		''' <summary>
		''' Two tabs share the label "Exit Stress Analysis" but have different ids. Only the id
		''' tells them apart.
		''' </summary>
		Public Const Part_ExitStressAnalysisName As String = "Exit Stress Analysis"
		''' <summary>
		''' The base id_TabStressAnalysis is not the id of any tab in this class. The exit ids
		''' around it, by contrast, each pair with an open-tab id declared here.
		''' </summary>
		Public Const Part_ExitStressAnalysisId As String = "id_TabStressAnalysis_Exit"
		Public Const Part_AnalysisName As String = "Analysis"
		''' <summary>
		''' The id id_TabAFEA shares no word with the label "Analysis". Assembly_AnalysisId holds
		''' the same value.
		''' </summary>
		Public Const Part_AnalysisId As String = "id_TabAFEA"
		''' <summary>
		''' This one closes the Analysis tab (id_TabAFEA).
		''' </summary>
		Public Const Part_ExitStressAnalysisFeaName As String = "Exit Stress Analysis"
		Public Const Part_ExitStressAnalysisFeaId As String = "id_TabAFEA_Exit"
		Public Const Part_ReturnName As String = "Return"
		''' <summary>
		''' Part, Assembly, Drawing and Presentation declare id_TabReturn. ZeroDoc, iFeatures and
		''' UnknownDocument have no Return constant.
		''' </summary>
		Public Const Part_ReturnId As String = "id_TabReturn"
		Public Const Part_InventorDebugName As String = "Inventor Debug"
		Public Const Part_InventorDebugId As String = "id_InventorDebugTab"
		Public Const Part_3DPrintName As String = "3D Print"
		''' <summary>
		''' The id reverses the label's word order: "3D Print" becomes id_TabPrint3D. Its exit,
		''' Part_Exit3DPrintId, appends "_Exit" to that reversed form.
		''' </summary>
		Public Const Part_3DPrintId As String = "id_TabPrint3D"
		Public Const Part_FreeformName As String = "Freeform"
		''' <summary>
		''' The Freeform id is id_TabTSpline, which does not follow the label. Its exit tab is
		''' Part_ExitId, declared earlier as id_TabTSpline_Exit.
		''' </summary>
		Public Const Part_FreeformId As String = "id_TabTSpline"
		Public Const Part_Exit3DPrintName As String = "Exit 3D Print"
		Public Const Part_Exit3DPrintId As String = "id_TabPrint3D_Exit"
		Public Const Part_3DAnnotationName As String = "3D Annotation"
		''' <summary>
		''' The id shortens "3D Annotation" to id_Tab3DA. No exit tab for it is declared in this
		''' group.
		''' </summary>
		Public Const Part_3DAnnotationId As String = "id_Tab3DA"

		''' <summary>
		''' Tabs of the assembly ribbon.
		''' </summary>
		Public Const Assembly_AssembleName As String = "Assemble"
		''' <summary>
		''' Assemble and Design exist only in the Assembly group. Their ids are "id_Tab" plus the
		''' label.
		''' </summary>
		Public Const Assembly_AssembleId As String = "id_TabAssemble"
		Public Const Assembly_DesignName As String = "Design"
		Public Const Assembly_DesignId As String = "id_TabDesign"
		Public Const Assembly_3DModelName As String = "3D Model"
		''' <summary>
		''' This has the same value as Part_3DModelId, id_TabModel, so the two constants are
		''' interchangeable by value.
		''' </summary>
		Public Const Assembly_3DModelId As String = "id_TabModel"
		Public Const Assembly_SketchName As String = "Sketch"
		Public Const Assembly_SketchId As String = "id_TabSketch"
		Public Const Assembly_WeldName As String = "Weld"
		Public Const Assembly_WeldId As String = "id_TabWeld"
		''' <summary>
		''' The return tab of Weld ends in "_ReturnParent", not "_Exit".
		''' </summary>
		Public Const Assembly_WeldReturntoParentName As String = "Weld Return to Parent"
		Public Const Assembly_WeldReturntoParentId As String = "id_TabWeld_ReturnParent"
		Public Const Assembly_InspectName As String = "Inspect"
		Public Const Assembly_InspectId As String = "id_TabInspect"
		Public Const Assembly_ToolsName As String = "Tools"
		Public Const Assembly_ToolsId As String = "id_TabTools"
		Public Const Assembly_ManageName As String = "Manage"
		Public Const Assembly_ManageId As String = "id_TabManage"
		Public Const Assembly_ViewName As String = "View"
		Public Const Assembly_ViewId As String = "id_TabView"
		Public Const Assembly_EnvironmentsName As String = "Environments"
		Public Const Assembly_EnvironmentsId As String = "id_TabEnvironments"
		Public Const Assembly_GetStartedName As String = "Get Started"
		Public Const Assembly_GetStartedId As String = "id_GetStarted"
		Public Const Assembly_AddInsName As String = "Add-Ins"
		Public Const Assembly_AddInsId As String = "id_AddInsTab"
		Public Const Assembly_CollaborateName As String = "Collaborate"
		''' <summary>
		''' The Collaborate id is id_OnlineTab here too, with the trailing "Tab" form.
		''' </summary>
		Public Const Assembly_CollaborateId As String = "id_OnlineTab"
		Public Const Assembly_Exit2DSketchName As String = "Exit 2D Sketch"
		''' <summary>
		''' This equals Part_Exit2DSketchId and Drawing_Exit2DSketchId.
		''' </summary>
		Public Const Assembly_Exit2DSketchId As String = "id_TabSketch_Exit"
		''' <summary>
		''' The Mode tab's id is id_TabExpressMode, which differs from its label.
		''' </summary>
		Public Const Assembly_ModeName As String = "Mode"
		Public Const Assembly_ModeId As String = "id_TabExpressMode"
		Public Const Assembly_TubeandPipeName As String = "Tube and Pipe"
		''' <summary>
		''' The id replaces "and" and the spaces with one underscore: "Tube and Pipe" becomes
		''' id_TabTube_Pipe. Pipe Run and both exits extend that same stem. As a result, a check for
		''' the prefix "id_TabTube_Pipe" matches four ids: id_TabTube_Pipe, id_TabTube_Pipe_Exit,
		''' id_TabTube_Pipe_Run and id_TabTube_Pipe_Run_Exit.
		''' </summary>
		Public Const Assembly_TubeandPipeId As String = "id_TabTube_Pipe"
		Public Const Assembly_ExitTubeandPipeName As String = "Exit Tube and Pipe"
		Public Const Assembly_ExitTubeandPipeId As String = "id_TabTube_Pipe_Exit"
		Public Const Assembly_PipeRunName As String = "Pipe Run"
		Public Const Assembly_PipeRunId As String = "id_TabTube_Pipe_Run"
		Public Const Assembly_ExitTubeandPipeRunName As String = "Exit Tube and Pipe Run"
		Public Const Assembly_ExitTubeandPipeRunId As String = "id_TabTube_Pipe_Run_Exit"
		Public Const Assembly_CableandHarnessName As String = "Cable and Harness"
		''' <summary>
		''' This uses the same underscore rule as Tube and Pipe: "Cable and Harness" becomes
		''' id_TabCable_Harness, and its exit adds "_Exit".
		''' </summary>
		Public Const Assembly_CableandHarnessId As String = "id_TabCable_Harness"
		Public Const Assembly_ExitCableandHarnessName As String = "Exit Cable and Harness"
		Public Const Assembly_ExitCableandHarnessId As String = "id_TabCable_Harness_Exit"
		Public Const Assembly_RenderName As String = "Render"
		Public Const Assembly_RenderId As String = "id_TabRender"
		Public Const Assembly_ExitStudioName As String = "Exit Studio"
		Public Const Assembly_ExitStudioId As String = "id_TabRender_Exit"
		Public Const Assembly_DynamicSimulationName As String = "Dynamic Simulation"
		''' <summary>
		''' The id drops "Dynamic": "Dynamic Simulation" becomes id_TabSimulation, and its exit id
		''' is id_TabSimulation_Exit.
		''' </summary>
		Public Const Assembly_DynamicSimulationId As String = "id_TabSimulation"
		Public Const Assembly_ExitDynamicSimulationName As String = "Exit Dynamic Simulation"
		Public Const Assembly_ExitDynamicSimulationId As String = "id_TabSimulation_Exit"
		Public Const Assembly_ReturnName As String = "Return"
		Public Const Assembly_ReturnId As String = "id_TabReturn"
		Public Const Assembly_AnalysisName As String = "Analysis"
		Public Const Assembly_AnalysisId As String = "id_TabAFEA"
		Public Const Assembly_ExitStressAnalysisName As String = "Exit Stress Analysis"
		''' <summary>
		''' This constant has the same name as Part_ExitStressAnalysisId, but its value is
		''' id_TabAFEA_Exit. That value equals Part_ExitStressAnalysisFeaId instead. Matching member
		''' names across groups therefore do not promise matching values.
		''' </summary>
		Public Const Assembly_ExitStressAnalysisId As String = "id_TabAFEA_Exit"
		Public Const Assembly_FrameAnalysisName As String = "Frame Analysis"
		''' <summary>
		''' Frame Analysis uses id_TabIFA, and its exit adds "_Exit", giving id_TabIFA_Exit.
		''' </summary>
		Public Const Assembly_FrameAnalysisId As String = "id_TabIFA"
		Public Const Assembly_ExitFrameAnalysisName As String = "Exit Frame Analysis"
		Public Const Assembly_ExitFrameAnalysisId As String = "id_TabIFA_Exit"
		Public Const Assembly_InventorDebugName As String = "Inventor Debug"
		Public Const Assembly_InventorDebugId As String = "id_InventorDebugTab"

		''' <summary>
		''' Tabs of the drawing ribbon.
		''' </summary>
		Public Const Drawing_PlaceViewsName As String = "Place Views"
		''' <summary>
		''' Place Views appears only in the Drawing group, as id_TabPlaceViews.
		''' </summary>
		Public Const Drawing_PlaceViewsId As String = "id_TabPlaceViews"
		Public Const Drawing_AnnotateName As String = "Annotate"
		Public Const Drawing_AnnotateId As String = "id_TabAnnotate"
		Public Const Drawing_AnnotateESKDName As String = "Annotate (ESKD)"
		''' <summary>
		''' The id drops the parentheses and the space from the label: "Annotate (ESKD)" becomes
		''' id_TabAnnotateESKD.
		''' </summary>
		Public Const Drawing_AnnotateESKDId As String = "id_TabAnnotateESKD"
		Public Const Drawing_SketchName As String = "Sketch"
		Public Const Drawing_SketchId As String = "id_TabSketch"
		Public Const Drawing_ToolsName As String = "Tools"
		Public Const Drawing_ToolsId As String = "id_TabTools"
		Public Const Drawing_ManageName As String = "Manage"
		Public Const Drawing_ManageId As String = "id_TabManage"
		Public Const Drawing_ViewName As String = "View"
		Public Const Drawing_ViewId As String = "id_TabView"
		Public Const Drawing_EnvironmentsName As String = "Environments"
		Public Const Drawing_EnvironmentsId As String = "id_TabEnvironments"
		Public Const Drawing_NailboardName As String = "Nailboard"
		''' <summary>
		''' Nailboard's id is also the stem for two other Drawing ids: the Nailboard exit below and
		''' Drawing_ExitReviewId.
		''' </summary>
		Public Const Drawing_NailboardId As String = "id_TabNailboard"
		Public Const Drawing_GetStartedName As String = "Get Started"
		Public Const Drawing_GetStartedId As String = "id_GetStarted"
		Public Const Drawing_AddInsName As String = "Add-Ins"
		Public Const Drawing_AddInsId As String = "id_AddInsTab"
		Public Const Drawing_CollaborateName As String = "Collaborate"
		Public Const Drawing_CollaborateId As String = "id_OnlineTab"
		Public Const Drawing_Exit2DSketchName As String = "Exit 2D Sketch"
		Public Const Drawing_Exit2DSketchId As String = "id_TabSketch_Exit"
		Public Const Drawing_ExitNailboardSketchName As String = "Exit Nailboard Sketch"
		''' <summary>
		''' The label says "Nailboard Sketch", but the id has no "Sketch". It is id_TabNailboard
		''' plus "_Exit".
		''' </summary>
		Public Const Drawing_ExitNailboardSketchId As String = "id_TabNailboard_Exit"
		Public Const Drawing_ReviewName As String = "Review"
		Public Const Drawing_ReviewId As String = "id_TabReview"
		''' <summary>
		''' Exit Review does not follow the "_Exit" pattern. Its id is built on id_TabNailboard.
		''' </summary>
		Public Const Drawing_ExitReviewName As String = "Exit Review"
		Public Const Drawing_ExitReviewId As String = "id_TabNailboard_Review"
		Public Const Drawing_ReturnName As String = "Return"
		Public Const Drawing_ReturnId As String = "id_TabReturn"
		Public Const Drawing_InventorDebugName As String = "Inventor Debug"
		Public Const Drawing_InventorDebugId As String = "id_InventorDebugTab"

		''' <summary>
		''' Tabs of the presentation ribbon.
		''' </summary>
		Public Const Presentation_PresentationName As String = "Presentation"
		''' <summary>
		''' The Presentation tab has id_TabManage, the same id as the Manage tab in other ribbons.
		''' </summary>
		Public Const Presentation_PresentationId As String = "id_TabManage"
		''' <summary>
		''' The Presentation group declares no Manage tab. Within this group, id_TabManage therefore
		''' means only the Presentation tab.
		''' </summary>
		Public Const Presentation_EditViewName As String = "Edit View"
		Public Const Presentation_EditViewId As String = "id_TabEditView"
		Public Const Presentation_ExitName As String = "Exit"
		''' <summary>
		''' The bare label "Exit" closes Edit View, since id_TabEditView plus "_Exit" gives
		''' id_TabEditView_Exit.
		''' </summary>
		Public Const Presentation_ExitId As String = "id_TabEditView_Exit"
		Public Const Presentation_ToolsName As String = "Tools"
		Public Const Presentation_ToolsId As String = "id_TabTools"
		Public Const Presentation_ViewName As String = "View"
		Public Const Presentation_ViewId As String = "id_TabView"
		Public Const Presentation_EnvironmentsName As String = "Environments"
		Public Const Presentation_EnvironmentsId As String = "id_TabEnvironments"
		Public Const Presentation_GetStartedName As String = "Get Started"
		Public Const Presentation_GetStartedId As String = "id_GetStarted"
		Public Const Presentation_AddInsName As String = "Add-Ins"
		Public Const Presentation_AddInsId As String = "id_AddInsTab"
		Public Const Presentation_ReturnName As String = "Return"
		Public Const Presentation_ReturnId As String = "id_TabReturn"
		Public Const Presentation_InventorDebugName As String = "Inventor Debug"
		Public Const Presentation_InventorDebugId As String = "id_InventorDebugTab"
		Public Const Presentation_CollaborateName As String = "Collaborate"
		Public Const Presentation_CollaborateId As String = "id_OnlineTab"

		''' <summary>
		''' Tabs of the iFeatures ribbon.
		''' </summary>
		Public Const iFeatures_iFeatureName As String = "iFeature"
		''' <summary>
		''' The id keeps the lowercase "i" of the label: id_TabiFeature. The iFeatures group has no
		''' Manage, Return or exit tabs.
		''' </summary>
		Public Const iFeatures_iFeatureId As String = "id_TabiFeature"
		Public Const iFeatures_ToolsName As String = "Tools"
		Public Const iFeatures_ToolsId As String = "id_TabTools"
		Public Const iFeatures_ViewName As String = "View"
		Public Const iFeatures_ViewId As String = "id_TabView"
		Public Const iFeatures_EnvironmentsName As String = "Environments"
		Public Const iFeatures_EnvironmentsId As String = "id_TabEnvironments"
		Public Const iFeatures_GetStartedName As String = "Get Started"
		Public Const iFeatures_GetStartedId As String = "id_GetStarted"
		Public Const iFeatures_AddInsName As String = "Add-Ins"
		Public Const iFeatures_AddInsId As String = "id_AddInsTab"
		Public Const iFeatures_InventorDebugName As String = "Inventor Debug"
		Public Const iFeatures_InventorDebugId As String = "id_InventorDebugTab"
		Public Const iFeatures_CollaborateName As String = "Collaborate"
		Public Const iFeatures_CollaborateId As String = "id_OnlineTab"

		''' <summary>
		''' Tabs of the ribbon for any other document type.
		''' </summary>
		Public Const UnknownDocument_CustomViewName As String = "Custom View"
		''' <summary>
		''' Custom View is the only tab of this group whose id is built straight from its label.
		''' </summary>
		Public Const UnknownDocument_CustomViewId As String = "id_TabCustomView"
		Public Const UnknownDocument_EngineersNotebookName As String = "Engineer's Notebook"
		''' <summary>
		''' The apostrophe and the space are removed: "Engineer's Notebook" becomes
		''' id_TabEngineersNotebook. This id is also the stem that the group's Tools and View ids
		''' extend.
		''' </summary>
		Public Const UnknownDocument_EngineersNotebookId As String = "id_TabEngineersNotebook"
		Public Const UnknownDocument_ToolsName As String = "Tools"
		''' <summary>
		''' Tools and View here have their own ids. They do not share id_TabTools and id_TabView
		''' with the other ribbons.
		''' </summary>
		Public Const UnknownDocument_ToolsId As String = "id_TabEngineersNotebookTools"
		Public Const UnknownDocument_ViewName As String = "View"
		''' <summary>
		''' As with Tools, the id is id_TabEngineersNotebook plus the label, giving
		''' id_TabEngineersNotebookView instead of the id_TabView used elsewhere.
		''' </summary>
		Public Const UnknownDocument_ViewId As String = "id_TabEngineersNotebookView"
		Public Const UnknownDocument_GetStartedName As String = "Get Started"
		''' <summary>
		''' Get Started keeps the shared id_GetStarted even in this group, where Tools and View take
		''' their own ids.
		''' </summary>
		Public Const UnknownDocument_GetStartedId As String = "id_GetStarted"
		Public Const UnknownDocument_InventorDebugName As String = "Inventor Debug"
		Public Const UnknownDocument_InventorDebugId As String = "id_InventorDebugTab"
		Public Const UnknownDocument_CollaborateName As String = "Collaborate"
		''' <summary>
		''' Collaborate and Inventor Debug keep their shared ids here, so both appear with identical
		''' values in all seven groups.
		''' </summary>
		Public Const UnknownDocument_CollaborateId As String = "id_OnlineTab"
	End Class
End Namespace
