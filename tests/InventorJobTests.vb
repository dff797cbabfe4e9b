Imports System.IO
Imports Newtonsoft.Json
Imports Xunit
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports WS = Autodesk.Connectivity.WebServices

''' <summary>
''' The Inventor jobs of the job processor, each queued for a design of a new store and run through
''' the loader's job handler as the host example does.
''' </summary>
Public Class InventorJobTests

	''' <summary>
	''' A design in $/Designs of a vault whose working folder and Inventor project file are enforced.
	''' What the CAD program keeps inside the file (sheets, model states, rules …) is given as the
	''' document's side store beside its working copy.
	''' </summary>
	Private Shared Function Design(store As Store, name As String, Optional document As Object = Nothing) As WS.File
		' The design is added first; the project file is added and enforced on every call, and
		' each test here calls Design once per store.
		Dim file = store.AddFile("$/Designs/" & name)
		store.AddFile("$/Designs.ipj")
		Host.Program.UseProjectFile(store.WebServices, "$/Designs.ipj")
		If document IsNot Nothing Then
			' The side store lives under the working folder named by the PDM_WORKING_FOLDER
			' environment variable, at Designs\<name>.document.json, e.g.
			' Designs\Bracket.idw.document.json.
			Dim local = Path.Combine(Environment.GetEnvironmentVariable("PDM_WORKING_FOLDER"), "Designs", name)
			' The folder is created here, since it need not exist before the job runs.
			Directory.CreateDirectory(Path.GetDirectoryName(local))
			' The anonymous object is written as JSON, so its property names, such as Sheets,
			' ModelStates, PropertySets and Rules, become the keys of the side store.
			IO.File.WriteAllText(local & ".document.json", JsonConvert.SerializeObject(document))
		End If
		Return file
	End Function

	''' <summary>The latest version of a design representation in $/Designs, asserted to be one.</summary>
	Private Shared Function Output(store As Store, name As String) As WS.File
		Dim file = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/" & name}).Single()
		' A path that is not in the vault comes back as a file without a positive id; this
		' assertion names the absent output instead of failing later on the class check.
		Assert.True(file.Id > 0, $"{name} is not in the vault")
		Assert.Equal(WS.FileClassification.DesignRepresentation, file.FileClass)
		Return file
	End Function

	Private Shared Function Content(store As Store, file As WS.File) As String
		' Outputs are decoded as UTF-8 so the assertions can search for the text they begin with
		' or contain.
		Return System.Text.Encoding.UTF8.GetString(store.Download(file))
	End Function

	<Fact>
	Public Sub InventorPdfOfTheSheetRangeIsAddedAsDesignRepresentationInTheDrawingsState()
		Dim store As New Store()
		' Three sheets of 42 by 29.7 are listed, and the design is moved to Released before the
		' job runs, so the PDF can be checked for the same state.
		store.ChangeState(Design(store, "Bracket.idw", New With {.Sheets = {"Sheet:1", "Sheet:2", "Sheet:3"}.Select(Function(x) New With {.Name = x, .Width = 42.0, .Height = 29.7})}), "Released")
		store.Configure(JobProcessorTests.Profile("Inventor pdf", Sub(x)
																	  ' A custom range from sheet 2 to sheet 3 selects two
																	  ' of the three sheets, so the PDF must have 2 pages.
																	  x.SheetRange = Inventor.PrintRangeEnum.kPrintSheetRange
																	  x.CustomBeginSheet = 2
																	  x.CustomEndSheet = 3
																  End Sub))

		Dim failed = store.RunJob("Inventor.Create.pdf", "$/Designs/Bracket.idw")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim pdf = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.idw.pdf"}).Single()
		Assert.Equal(Autodesk.Connectivity.WebServices.FileClassification.DesignRepresentation, pdf.FileClass)
		' The design representation must take the drawing's lifecycle state, Released.
		Assert.Equal("Released", pdf.FileLfCyc.LfCycStateName)
		Assert.Equal(2, New iTextSharp.text.pdf.PdfReader(store.Download(pdf)).NumberOfPages)
	End Sub

	''' <summary>
	''' Each row gives the profile, job type, source design, the name of the result and the text it
	''' must begin with; all rows export the part except the dxf row, which exports the drawing.
	''' </summary>
	<Theory>
	<InlineData("Inventor pdf3d", "Inventor.Create.pdf3d", "Bracket.ipt", "Bracket.ipt.pdf", "%PDF")>
	<InlineData("Inventor dwf", "Inventor.Create.dwf", "Bracket.ipt", "Bracket.ipt.dwfx", "DWFx export")>
	<InlineData("Inventor stp", "Inventor.Create.stp", "Bracket.ipt", "Bracket.ipt.stp", "STEP export")>
	<InlineData("Inventor sat", "Inventor.Create.sat", "Bracket.ipt", "Bracket.ipt.sat", "SAT export")>
	<InlineData("Inventor igs", "Inventor.Create.igs", "Bracket.ipt", "Bracket.ipt.igs", "IGES export")>
	<InlineData("Inventor jt", "Inventor.Create.jt", "Bracket.ipt", "Bracket.ipt.jt", "JT export")>
	<InlineData("Inventor x_t", "Inventor.Create.x_t", "Bracket.ipt", "Bracket.ipt.x_t", "Parasolid Text export")>
	<InlineData("Inventor x_b", "Inventor.Create.x_b", "Bracket.ipt", "Bracket.ipt.x_b", "Parasolid Binary export")>
	<InlineData("Inventor dwg3d", "Inventor.Create.dwg3d", "Bracket.ipt", "Bracket.ipt.dwg", "DWG export")>
	<InlineData("Inventor dxf", "Inventor.Create.dxf", "Bracket.idw", "Bracket.idw.dxf", "999")>
	<InlineData("Inventor stl", "Inventor.Create.stl", "Bracket.ipt", "Bracket.ipt.stl", "STL export")>
	<InlineData("Inventor obj", "Inventor.Create.obj", "Bracket.ipt", "Bracket.ipt.obj", "OBJ export")>
	<InlineData("Inventor rfa", "Inventor.Create.rfa", "Bracket.ipt", "Bracket.ipt.rfa", "RFA building component")>
	<InlineData("Inventor ifc", "Inventor.Create.ifc", "Bracket.ipt", "Bracket.ipt.ifc", "IFC building component")>
	<InlineData("Inventor adsk", "Inventor.Create.adsk", "Bracket.ipt", "Bracket.ipt.adsk", "ADSK building component")>
	Public Sub ExportIsAddedAsDesignRepresentation(container As String, jobType As String, source As String, exported As String, beginning As String)
		Dim store As New Store()
		' No side store is written, so the job works on a design with no sheets, model states or
		' rules given.
		Design(store, source)
		store.Configure(JobProcessorTests.Profile(container))

		Dim failed = store.RunJob(jobType, "$/Designs/" & source)

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Assert.StartsWith(beginning, Content(store, Output(store, exported)))
	End Sub

	<Fact>
	Public Sub EveryModelStateGivesItsOwnExport()
		Dim store As New Store()
		Design(store, "Bracket.ipt", New With {.ModelStates = {New With {.Name = "[Primary]"}, New With {.Name = "Short"}}})
		' The scheme joins name, separator, model state and extension: for the state Short of
		' Bracket.ipt it gives Bracket - Short.stp, so the attachment name item drops the .ipt.
		Dim scheme As New NamingSchemeBase("Model state")
		scheme.SchemeItems.Add(New NamingSchemeItemAttachmentName())
		scheme.SchemeItems.Add(New NamingSchemeItemStatic() With {.StaticText = " - "})
		scheme.SchemeItems.Add(New NamingSchemeItemModelStateName())
		scheme.SchemeItems.Add(New NamingSchemeItemStatic() With {.StaticText = ".stp"})
		store.Configure(JobProcessorTests.Profile("Inventor stp", Sub(x)
																	   ' IncludeModelStates asks for one export per model
																	   ' state, named by the scheme set next to it.
																	   x.IncludeModelStates = True
																	   x.NamingScheme = scheme
																   End Sub))

		Dim failed = store.RunJob("Inventor.Create.stp", "$/Designs/Bracket.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Assert.Contains("Model state: [Primary]", Content(store, Output(store, "Bracket - [Primary].stp")))
		Assert.Contains("Model state: Short", Content(store, Output(store, "Bracket - Short.stp")))
	End Sub

	<Fact>
	Public Sub FollowUpJobsAreQueuedForTheExport()
		Dim store As New Store()
		Dim part = Design(store, "Bracket.ipt")
		store.Configure(JobProcessorTests.Profile("Inventor stp", Sub(x) x.Jobs.Add(New JobBase("Watermark.pdf"))))

		' The returned job is not checked here; Output below fails if the export was not added.
		store.RunJob("Inventor.Create.stp", "$/Designs/Bracket.ipt")

		Dim stp = Output(store, "Bracket.ipt.stp")
		' Integer.MaxValue and DateTime.MinValue ask for all queued jobs of any date; Single
		' requires exactly one Watermark.pdf job among them.
		Dim followUp = store.WebServices.JobService.GetJobsByDate(Integer.MaxValue, DateTime.MinValue).Single(Function(x) x.Typ = "Watermark.pdf")
		' The follow-up must name the export as its entity and the exported part as its parent,
		' through the same ParentFileId parameter the watermark job reads.
		Assert.Contains(followUp.ParamArray, Function(x) x.Name = "EntityId" AndAlso x.Val = stp.Id.ToString())
		Assert.Contains(followUp.ParamArray, Function(x) x.Name = "ParentFileId" AndAlso x.Val = part.Id.ToString())
	End Sub

	<Fact>
	Public Sub SheetMetalFlatPatternIsExportedAsDxf()
		Dim store As New Store()
		' The part's Document SubType in the Design Tracking Properties set is given through the
		' side store; the profile also allows unfolding, since the side store holds no flat
		' pattern.
		Design(store, "Plate.ipt", New With {.PropertySets = {New With {.Name = "Design Tracking Properties", .Properties = {New With {.Name = "Document SubType", .Value = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"}}}}})
		store.Configure(JobProcessorTests.Profile("Inventor sheet metal dxf", Sub(x) x.UnfoldIfFlatPatternIsMissing = True))

		Dim failed = store.RunJob("Inventor.Create.SheetMetal.dxf", "$/Designs/Plate.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim dxf = Content(store, Output(store, "Plate.ipt.dxf"))
		Assert.Contains("Data: FLAT PATTERN DXF", dxf)
		' No spline tolerance is set here, so 0.010 comes from the profile as
		' JobProcessorTests.Profile gives it.
		Assert.Contains("SplineTolerance=0.010", dxf)
	End Sub

	<Fact>
	Public Sub SheetMetalExportStringEndingWithTheSeparatorIsExported()
		Dim store As New Store()
		Design(store, "Plate.ipt", New With {.PropertySets = {New With {.Name = "Design Tracking Properties", .Properties = {New With {.Name = "Document SubType", .Value = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"}}}}})
		store.Configure(JobProcessorTests.Profile("Inventor sheet metal dxf", Sub(x)
																				  x.UnfoldIfFlatPatternIsMissing = True
																				  ' The export string ends in a semicolon, the
																				  ' separator of the layer list; the result must still
																				  ' carry the whole list, including that last
																				  ' semicolon.
																				  x.ExportString = "FLAT PATTERN DXF?AcadVersion=2000&InvisibleLayers=IV_TANGENT;IV_BEND;"
																			  End Sub))

		Dim failed = store.RunJob("Inventor.Create.SheetMetal.dxf", "$/Designs/Plate.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Assert.Contains("InvisibleLayers=IV_TANGENT;IV_BEND;", Content(store, Output(store, "Plate.ipt.dxf")))
	End Sub

	<Fact>
	Public Sub DrawingOfTwoSheetsGivesTwoDwgFiles()
		Dim store As New Store()
		' Two sheets must give two files numbered after the name, e.g. Bracket_1.idw.dwg for the
		' first sheet.
		Design(store, "Bracket.idw", New With {.Sheets = {New With {.Name = "Sheet:1", .Width = 42.0, .Height = 29.7}, New With {.Name = "Sheet:2", .Width = 42.0, .Height = 29.7}}})
		store.Configure(JobProcessorTests.Profile("Inventor dwg"))

		Dim failed = store.RunJob("Inventor.Create.dwg", "$/Designs/Bracket.idw")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Assert.StartsWith("DWG export", Content(store, Output(store, "Bracket_1.idw.dwg")))
		Assert.StartsWith("DWG export", Content(store, Output(store, "Bracket_2.idw.dwg")))
	End Sub

	<Fact>
	Public Sub ImageIsTheViewOfTheModelInTheConfiguredSize()
		Dim store As New Store()
		Design(store, "Bracket.ipt")
		store.Configure(JobProcessorTests.Profile("Inventor image", Sub(x)
																		x.AttachmentType = AttachmentType.png
																		x.Width = 320
																		x.Height = 240
																	End Sub))

		Dim failed = store.RunJob("Inventor.Create.image", "$/Designs/Bracket.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Using picture = Drawing.Image.FromStream(New MemoryStream(store.Download(Output(store, "Bracket.ipt.png"))))
			' Both width and height are set, so the picture must have exactly the configured size.
			Assert.Equal(New Drawing.Size(320, 240), picture.Size)
		End Using
	End Sub

	<Fact>
	Public Sub DrawingIsPrintedOnTheConfiguredPrinter()
		Dim store As New Store()
		Design(store, "Bracket.idw")
		' A fresh printer name per run gives each run its own output folder under the temp
		' folder's Printers directory, where the printed PDF is expected.
		Dim printer = "Plotter " & Guid.NewGuid().ToString("N")
		store.Configure(JobProcessorTests.Profile("Inventor print", Sub(x) x.Printer = printer))

		Dim failed = store.RunJob("Inventor.print", "$/Designs/Bracket.idw")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Assert.StartsWith("%PDF", IO.File.ReadAllText(Path.Combine(Path.GetTempPath(), "Printers", printer, "Bracket.idw.pdf")))
	End Sub

	<Fact>
	Public Sub iLogicRunsTheRulesAndChecksTheFileIn()
		Dim store As New Store()
		' The external rule and the add-in are put in the vault folders that the profile names
		' below.
		store.AddFile("$/iLogic/Rules/Stamp.iLogicVb", "rule")
		store.AddFile("$/iLogic/AddIns/Tools.dll", "add-in")
		Design(store, "Bracket.ipt", New With {.Rules = {New With {.Name = "Update"}}})
		store.Configure(JobProcessorTests.Profile("Inventor iLogic", Sub(x)
																		 ' CheckOutAndInFile has the part checked back in,
																		 ' which the check-in comment below shows.
																		 x.CheckOutAndInFile = True
																		 x.ExternalRuleDirectories.Add("$/iLogic/Rules")
																		 x.AddInsDirectory = "$/iLogic/AddIns"
																		 x.ExternalRules.Add("Stamp")
																		 ' All runs every rule of the document, here its one
																		 ' rule Update; the expected comment lists the
																		 ' external rule Stamp before it.
																		 x.InternalRuleOption = iLogicInternalRuleOption.All
																	 End Sub))

		Dim failed = store.RunJob("Inventor.iLogic", "$/Designs/Bracket.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim part = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.ipt"}).Single()
		Assert.Equal("Executing iLogic rules : Stamp;Update", part.Comm)
		' The side log lists one rule per line in run order, tab-separated, with the rule's
		' description in the second field.
		Dim rulesRun = IO.File.ReadAllLines(Path.Combine(Environment.GetEnvironmentVariable("PDM_WORKING_FOLDER"), "Designs", "Bracket.ipt.iLogic.log"))
		Assert.Equal({"External rule Stamp", "Rule Update"}, rulesRun.Select(Function(x) x.Split(ControlChars.Tab)(1)))
	End Sub

	<Fact>
	Public Sub iLogicWithNamedRulesOnADocumentWithoutRulesRunsTheExternalRules()
		Dim store As New Store()
		store.AddFile("$/iLogic/Rules/Stamp.iLogicVb", "rule")
		store.AddFile("$/iLogic/AddIns/Tools.dll", "add-in")
		Design(store, "Bracket.ipt")
		store.Configure(JobProcessorTests.Profile("Inventor iLogic", Sub(x)
																		 x.ExternalRuleDirectories.Add("$/iLogic/Rules")
																		 x.AddInsDirectory = "$/iLogic/AddIns"
																		 x.ExternalRules.Add("Stamp")
																		 ' Update is named as an internal rule, but this
																		 ' design has no side store and so no rules; only the
																		 ' external rule Stamp may run.
																		 x.InternalRules.Add("Update")
																		 x.InternalRuleOption = iLogicInternalRuleOption.Named
																	 End Sub))

		Dim failed = store.RunJob("Inventor.iLogic", "$/Designs/Bracket.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim rulesRun = IO.File.ReadAllLines(Path.Combine(Environment.GetEnvironmentVariable("PDM_WORKING_FOLDER"), "Designs", "Bracket.ipt.iLogic.log"))
		Assert.Equal({"External rule Stamp"}, rulesRun.Select(Function(x) x.Split(ControlChars.Tab)(1)))
	End Sub

	<Fact>
	Public Sub JobWithoutActiveConfigurationFails()
		Dim store As New Store()
		Design(store, "Bracket.ipt")
		' The profile exists but is switched off, so the job must fail with this message; a
		' successful job would leave failed as Nothing, and reading its status would fail the
		' test.
		store.Configure(JobProcessorTests.Profile("Inventor stp", Sub(x) x.IsActive = False))

		Dim failed = store.RunJob("Inventor.Create.stp", "$/Designs/Bracket.ipt")

		Assert.Equal("No active jobprocessor configuration is made for current job, please configure iTools and resubmit job", failed.StatusMsg)
	End Sub

End Class
