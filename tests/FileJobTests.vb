Imports System.IO
Imports System.IO.Compression
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports iTextSharp.text.pdf
Imports Xunit
Imports Zalnomex.Common.Vault.Models

''' <summary>
''' The job processor's jobs on AutoCAD drawings, Office documents and plain files, each queued for a
''' file of a new store and run through the loader's job handler as the host example does.
''' </summary>
Public Class FileJobTests

	''' <summary>A drawing kept as DXF text: a line in model space.</summary>
	Private Const Drawing As String = "0
SECTION
2
ENTITIES
0
LINE
8
0
10
0.0
20
0.0
30
0.0
11
400.0
21
200.0
31
0.0
0
ENDSEC
0
EOF
"

#Region "Input and results"

	''' <summary>A new store whose vault enforces its working folder and Inventor project file, as every job needs, and has the folder $/Designs.</summary>
	Private Shared Function NewStore() As Store
		Dim store As New Store()
		store.AddFile("$/Designs.ipj")
		Host.Program.UseProjectFile(store.WebServices, "$/Designs.ipj")
		store.WebServices.DocumentService.AddFolder("Designs", store.WebServices.DocumentService.GetFolderRoot().Id, False)
		Return store
	End Function

	''' <summary>Adds a file with the given content to $/Designs, with associations of the given type to the given files.</summary>
	Private Shared Function AddFile(store As Store, name As String, content As Byte(), Optional type As AssociationType = AssociationType.Dependency, Optional children As Autodesk.Connectivity.WebServices.File() = Nothing) As Autodesk.Connectivity.WebServices.File
		' The content is first written to the store's local upload folder, because the file
		' manager uploads from a local path given as FilePathAbsolute.
		Dim local = Path.Combine(store.Folder, "upload", name)
		IO.File.WriteAllBytes(local, content)
		' The file manager needs a framework folder object, so the web-service id of $/Designs is
		' looked up by path and turned into one; Single holds because exactly one id is asked for.
		Dim folder = store.Connection.FolderManager.GetFoldersByIds({store.WebServices.DocumentService.GetFolderByPath("$/Designs").Id}).Values.Single()
		' Without children the null-conditional yields Nothing, so the file is added without
		' associations; otherwise each child becomes one association of the single given type,
		' e.g. two attachments give two Attachment associations.
		Dim added = store.Connection.FileManager.AddFile(folder, "test", children?.Select(Function(x) New FileAssocParam With {.CldFileId = x.Id, .Typ = type}).ToArray(),
														 Nothing, FileClassification.None, False, New FilePathAbsolute(local))
		' The added entity's iteration id is the id of this version, so the web-service File
		' returned is the version just added.
		Return store.WebServices.DocumentService.GetFileById(added.EntityIterationId)
	End Function

	''' <summary>
	''' An Office Open XML package of XML parts given as name and content; the first is the main part, which the
	''' package's relationship points at.
	''' </summary>
	Private Shared Function Package(ParamArray parts As String()) As Byte()
		Using stream As New MemoryStream()
			' The archive leaves the memory stream open, so that once the archive is disposed and
			' has written its central directory the stream can still be read.
			Using archive As New ZipArchive(stream, ZipArchiveMode.Create, True)
				' Only the first part is named as the package's main document; any further parts
				' must be reached through relationships of their own, as the workbook's part list
				' does in the Excel test.
				Dim relationships = "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""" & parts(0) & """/></Relationships>"
				' Names and contents alternate, with the package relationship first and the given
				' parts after it, so the list must hold pairs; e.g. the Word test gives two
				' strings and the loop writes _rels/.rels and word/document.xml.
				Dim all = {"_rels/.rels", relationships}.Concat(parts).ToArray()
				For i = 0 To all.Length - 1 Step 2
					Using writer As New StreamWriter(archive.CreateEntry(all(i)).Open())
						writer.Write(all(i + 1))
					End Using
				Next
			End Using
			' Read only after the inner Using has closed the archive; a package read before that
			' would lack its central directory.
			Return stream.ToArray()
		End Using
	End Function

	''' <summary>The text a PDF draws on its pages.</summary>
	Private Shared Function PdfText(content As Byte()) As String
		Dim reader As New PdfReader(content)
		' The raw content stream of each page is decoded as ASCII rather than extracted as text,
		' so assertions look for what the drawing operators hold, such as a string literal in
		' parentheses.
		Return String.Concat(Enumerable.Range(1, reader.NumberOfPages).Select(Function(x) Text.Encoding.ASCII.GetString(reader.GetPageContent(x))))
	End Function

	''' <summary>Asserts that the job succeeded and gives the content of the design representation it added.</summary>
	Private Shared Function Output(store As Store, failed As Job, vaultPath As String) As Byte()
		' A successful job comes back as Nothing; on failure the assertion message is the job's
		' status message, so a failing test shows why the job failed.
		Assert.True(failed Is Nothing, failed?.StatusMsg)
		' Single requires exactly one latest file at the path; the class check then proves the
		' result was added as a design representation rather than as an ordinary file.
		Dim file = store.WebServices.DocumentService.FindLatestFilesByPaths({vaultPath}).Single()
		Assert.Equal(FileClassification.DesignRepresentation, file.FileClass)
		Return store.Download(file)
	End Function

#End Region

#Region "AutoCAD"

	<Fact>
	Public Sub AutocadPdfIsAddedAsDesignRepresentation()
		Dim store = NewStore()
		' A border block inserted mirrored (X scale -50) beside the line.
		store.AddFile("$/Designs/Plan.dwg", Drawing.Replace("ENTITIES", "ENTITIES" & vbLf & String.Join(vbLf, {"0", "INSERT", "2", "Border", "10", "0.0", "20", "0.0", "41", "-50.0"})))
		' The mapping's border name matches the block name in the drawing; the expected scale 1:50
		' is the block's X scale of -50 without its sign.
		store.Configure(JobProcessorTests.Profile("Autocad pdf", Sub(x) CType(x, JobProcessorExportAutocadPdfDwfBase).BorderToPaperMappings.Add(New BorderToPaperMapping With {.BorderName = "Border"})))

		Dim failed = store.RunJob("Autocad.Create.pdf", "$/Designs/Plan.dwg")

		Dim pdf = PdfText(Output(store, failed, "$/Designs/Plan.dwg.pdf"))
		Assert.Contains("layout Model", pdf)
		Assert.Contains("scale 1:50,", pdf)
	End Sub

	''' <summary>
	''' Each row gives the profile, the job type, the extension appended to the drawing's full name
	''' for the result, and the text the result must begin with; the dwf job's result carries the
	''' dwfx extension but is checked for DWF.
	''' </summary>
	<Theory>
	<InlineData("Autocad dwf", "Autocad.Create.dwf", "dwfx", "DWF")>
	<InlineData("Autocad dwg", "Autocad.Create.dwg", "dwg", "DWG")>
	<InlineData("Autocad dxf", "Autocad.Create.dxf", "dxf", "DXF")>
	Public Sub AutocadExportIsAddedAsDesignRepresentation(containerName As String, jobType As String, extension As String, format As String)
		Dim store = NewStore()
		store.AddFile("$/Designs/Plan.dwg", Drawing)
		store.Configure(JobProcessorTests.Profile(containerName))

		Dim failed = store.RunJob(jobType, "$/Designs/Plan.dwg")

		' The result is decoded as ASCII only so that its first characters can be compared.
		Assert.StartsWith(format, Text.Encoding.ASCII.GetString(Output(store, failed, "$/Designs/Plan.dwg." & extension)))
	End Sub

	<Fact>
	Public Sub AutocadElectricalProjectPdfHoldsAPageForEachDrawingOfTheProject()
		Dim store = NewStore()
		' The two drawings are added first so that the project file can reference them as
		' dependencies, the default association type of AddFile.
		Dim drawings = {store.AddFile("$/Designs/E1.dwg", Drawing), store.AddFile("$/Designs/E2.dwg", Drawing)}
		' The project file lists both sheets after its title line, each on its own CRLF line; the
		' test expects one PDF page per listed and associated drawing, two here.
		AddFile(store, "Plant.wdp", Text.Encoding.ASCII.GetBytes("*[1]Plant" & vbCrLf & "Sheets\E1.dwg" & vbCrLf & "Sheets\E2.dwg" & vbCrLf), children:=drawings)
		store.Configure(JobProcessorTests.Profile("Autocad electrical project pdf"))

		Dim failed = store.RunJob("Autocad.Create.ElectricalProject.pdf", "$/Designs/Plant.wdp")

		Assert.Equal(2, New PdfReader(Output(store, failed, "$/Designs/Plant.wdp.pdf")).NumberOfPages)
	End Sub

#End Region

#Region "Office"

	<Fact>
	Public Sub WordPdfShowsTheFieldsUpdatedAndCheckedIn()
		Dim store = NewStore()
		' The FILENAME field still shows the stale result Old.docx, which only an update of the
		' fields can replace with the document's own name.
		AddFile(store, "Report.docx", Package("word/document.xml", "<w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body><w:p><w:fldSimple w:instr="" FILENAME ""><w:r><w:t>Old.docx</w:t></w:r></w:fldSimple></w:p></w:body></w:document>"))
		' With UpdateDocumentAttributes set, the test expects the updated field both in the PDF
		' and in the version checked back into the vault.
		store.Configure(JobProcessorTests.Profile("Word pdf", Sub(x) CType(x, JobProcessorExportWordPdf).UpdateDocumentAttributes = True))

		Dim failed = store.RunJob("Word.Create.pdf", "$/Designs/Report.docx")

		Assert.Contains("Field FILENAME: Report.docx", PdfText(Output(store, failed, "$/Designs/Report.docx.pdf")))
		Dim document = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Report.docx"}).Single()
		' The new version's check-in comment shows that the job itself checked the document in.
		Assert.Equal("Property fields updated", document.Comm)
		' The download is the latest version, so its document.xml must hold the updated field
		' result, Report.docx in place of Old.docx.
		Using archive As New ZipArchive(New MemoryStream(store.Download(document)))
			Assert.Contains("Report.docx", New StreamReader(archive.GetEntry("word/document.xml").Open()).ReadToEnd())
		End Using
	End Sub

	<Fact>
	Public Sub WordPdfOfADamagedDocumentFailsAndUndoesTheCheckOut()
		Dim store = NewStore()
		' The main part breaks off after its opening tag, so it is not well-formed XML.
		AddFile(store, "Report.docx", Package("word/document.xml", "<w:document"))
		store.Configure(JobProcessorTests.Profile("Word pdf", Sub(x) CType(x, JobProcessorExportWordPdf).UpdateDocumentAttributes = True))

		Dim failed = store.RunJob("Word.Create.pdf", "$/Designs/Report.docx")

		Assert.NotNull(failed)
		' Besides failing, the job must leave the document checked in, so a failure after the
		' check-out must undo it.
		Assert.False(store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Report.docx"}).Single().CheckedOut)
	End Sub

	<Fact>
	Public Sub ExcelPdfShowsTheSheets()
		Dim store = NewStore()
		' Three name and content pairs follow: the workbook as main part, its relationships
		' mapping rId1 to the worksheet, and the sheet with one inline string cell; the sheet name
		' Pumps is what the PDF must show.
		AddFile(store, "Prices.xlsx", Package(
			"xl/workbook.xml", "<workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""Pumps"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>",
			"xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>",
			"xl/worksheets/sheet1.xml", "<worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData><row r=""1""><c r=""A1"" t=""inlineStr""><is><t>P-100</t></is></c></row></sheetData></worksheet>"))
		store.Configure(JobProcessorTests.Profile("Excel pdf"))

		Dim failed = store.RunJob("Excel.Create.pdf", "$/Designs/Prices.xlsx")

		Dim pdf = PdfText(Output(store, failed, "$/Designs/Prices.xlsx.pdf"))
		Assert.Contains("Sheet Pumps", pdf)
		' No setting of the Excel pdf profile is changed, so this text comes from the profile as
		' JobProcessorTests.Profile gives it.
		Assert.Contains("document properties False, print areas", pdf)
	End Sub

	<Fact>
	Public Sub VisioPdfIsAddedAsDesignRepresentation()
		Dim store = NewStore()
		' This package and the presentation below hold only an empty main part; the test checks
		' just that a PDF naming the file is added.
		AddFile(store, "Flow.vsdx", Package("visio/document.xml", "<VisioDocument xmlns=""http://schemas.microsoft.com/office/visio/2012/main""/>"))
		store.Configure(JobProcessorTests.Profile("Visio pdf"))

		Dim failed = store.RunJob("Visio.Create.pdf", "$/Designs/Flow.vsdx")

		Assert.Contains("Flow.vsdx", PdfText(Output(store, failed, "$/Designs/Flow.vsdx.pdf")))
	End Sub

	<Fact>
	Public Sub PowerpointPdfIsAddedAsDesignRepresentation()
		Dim store = NewStore()
		AddFile(store, "Review.pptx", Package("ppt/presentation.xml", "<p:presentation xmlns:p=""http://schemas.openxmlformats.org/presentationml/2006/main""/>"))
		store.Configure(JobProcessorTests.Profile("Powerpoint pdf"))

		Dim failed = store.RunJob("Powerpoint.Create.pdf", "$/Designs/Review.pptx")

		Assert.Contains("Review.pptx", PdfText(Output(store, failed, "$/Designs/Review.pptx.pdf")))
	End Sub

#End Region

#Region "Files"

	<Fact>
	Public Sub ImageIsTheFilesThumbnailAtTheConfiguredSize()
		Dim store = NewStore()
		Dim part = store.AddFile("$/Designs/Bracket.ipt")
		' A 64 by 48 PNG is stored as the part's Thumbnail property, the image the job is expected
		' to export.
		Using thumbnail As New System.Drawing.Bitmap(64, 48), stream As New MemoryStream()
			thumbnail.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
			' The Thumbnail definition is found by its system name among the FILE properties;
			' Single fails unless exactly one matches.
			store.VaultService.SetPropertyValue(part, New Dictionary(Of PropDef, Object) From {{store.WebServices.PropertyService.GetPropertyDefinitionsByEntityClassId("FILE").Single(Function(x) x.SysName = "Thumbnail"), stream.ToArray()}})
		End Using
		' Only format and width are set; the expected size below is what the job must make of a
		' width of 120 for this thumbnail.
		store.Configure(JobProcessorTests.Profile("Image", Sub(x)
															   CType(x, JobProcessorExportImage).AttachmentType = Zalnomex.Common.Vault.Enums.AttachmentType.png
															   CType(x, JobProcessorExportImage).Width = 120
														   End Sub))

		Dim failed = store.RunJob("Image.Create", "$/Designs/Bracket.ipt")

		Using image = System.Drawing.Image.FromStream(New MemoryStream(Output(store, failed, "$/Designs/Bracket.ipt.png")))
			Assert.Equal(New System.Drawing.Size(120, 200), image.Size)
		End Using
	End Sub

	<Fact>
	Public Sub EntityToDiscCopiesTheFileToThePathAndNameOfTheSchemes()
		Dim store = NewStore()
		' The part's content is the text bracket, which the copy on disc must hold unchanged.
		Dim part = store.AddFile("$/Designs/Bracket.ipt", "bracket")
		' The State property's value becomes a folder level of the path scheme.
		Dim state = store.WebServices.PropertyService.GetPropertyDefinitionsByEntityClassId("FILE").Single(Function(x) x.SysName = "State")
		store.Configure(JobProcessorTests.Profile("Entity to disc - file", Sub(x)
																			   Dim configuration = CType(x, JobProcessorCopyFileToDisc)
																			   configuration.PathScheme = New PathSchemeBase("Released copies")
																			   ' The trailing slash separates the static folder
																			   ' from the state name that the next item appends.
																			   configuration.PathScheme.SchemeItems.Add(New PathSchemeItemStatic With {.StaticText = Path.Combine(store.Folder, "Copies") & "/"})
																			   configuration.PathScheme.SchemeItems.Add(New PathSchemeItemPropertyVault With {.PropertyDefinition = state})
																			   configuration.NamingScheme = New NamingSchemeBase("Copy name")
																			   ' The name is built from name, _copy and extension:
																			   ' Bracket.ipt gives Bracket_copy.ipt, so the
																			   ' attachment name item yields the name without its
																			   ' extension.
																			   configuration.NamingScheme.SchemeItems.Add(New NamingSchemeItemAttachmentName)
																			   configuration.NamingScheme.SchemeItems.Add(New NamingSchemeItemStatic With {.StaticText = "_copy"})
																			   configuration.NamingScheme.SchemeItems.Add(New NamingSchemeItemAttachmentExtension)
																		   End Sub))

		Dim failed = store.RunJob("EntityToDisc.File", "$/Designs/Bracket.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		' The expected path is Copies, then the part's lifecycle state name, then
		' Bracket_copy.ipt, all under the store's folder.
		Assert.Equal("bracket", IO.File.ReadAllText(Path.Combine(store.Folder, "Copies", part.FileLfCyc.LfCycStateName, "Bracket_copy.ipt")))
	End Sub

	<Fact>
	Public Sub WatermarkPdfStampsTheNameOfTheParentOnThePdfInTheVault()
		Dim store = NewStore()
		Dim drawing = store.AddFile("$/Designs/Bracket.idw")
		Using stream As New MemoryStream()
			' A one-page PDF with the text Bracket is written into the stream; the document is
			' closed before the stream is read, so that the PDF is complete.
			Dim document As New iTextSharp.text.Document()
			PdfWriter.GetInstance(document, stream)
			document.Open()
			document.Add(New iTextSharp.text.Paragraph("Bracket"))
			document.Close()
			' The PDF is added as a plain file with no association to the drawing, so its parent
			' is known only from the job parameter passed below.
			AddFile(store, "Bracket.idw.pdf", stream.ToArray())
		End Using
		store.Configure(JobProcessorTests.Profile("Watermark - pdf", Sub(x)
																		 Dim watermark As New WatermarkerBase("Review")
																		 watermark.NamingScheme = New NamingSchemeBase("Review")
																		 ' The parent's name plus the static text gives
																		 ' Bracket for review for the parent Bracket.idw.
																		 watermark.NamingScheme.SchemeItems.Add(New NamingSchemeItemParentName)
																		 watermark.NamingScheme.SchemeItems.Add(New NamingSchemeItemStatic With {.StaticText = " for review"})
																		 CType(x, JobProcessorWatermarkPdf).Watermark = watermark
																	 End Sub))

		' ParentFileId passes the drawing's file id as an extra job parameter.
		Dim failed = store.RunJob("Watermark.pdf", "$/Designs/Bracket.idw.pdf", "ParentFileId=" & drawing.Id)

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim pdf = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.idw.pdf"}).Single()
		Assert.False(pdf.CheckedOut)
		' PdfText yields raw content streams, in which the stamped text appears as a PDF string
		' literal in parentheses.
		Assert.Contains("(Bracket for review)", PdfText(store.Download(pdf)))
	End Sub

	<Fact>
	Public Sub WatermarkPdfWithoutParentFails()
		Dim store = NewStore()
		store.AddFile("$/Designs/Loose.pdf")
		' The profile is left as it is; the PDF has no parent association, and no ParentFileId is
		' passed.
		store.Configure(JobProcessorTests.Profile("Watermark - pdf"))

		Dim failed = store.RunJob("Watermark.pdf", "$/Designs/Loose.pdf")

		' The null-conditional makes a successful job compare Nothing with the message, so success
		' fails this test as well.
		Assert.Equal("Found no parent for Loose.pdf", failed?.StatusMsg)
	End Sub

	<Fact>
	Public Sub EntityDeleteAttachmentDeletesTheMatchingAttachmentsInTheVaultAndOnDisc()
		Dim store = NewStore()
		' Both attachments are added before the part so that AddFile can attach them through
		' Attachment associations; the part's own content is empty.
		Dim attachments = {store.AddFile("$/Designs/Bracket.ipt.pdf"), store.AddFile("$/Designs/Bracket.ipt.dxf")}
		AddFile(store, "Bracket.ipt", {}, AssociationType.Attachment, attachments)
		Dim published = Directory.CreateDirectory(Path.Combine(store.Folder, "Published")).FullName
		' Copies of both attachments in the published folder let the test see which one is deleted
		' on disc.
		IO.File.WriteAllText(Path.Combine(published, "Bracket.ipt.pdf"), "copy")
		IO.File.WriteAllText(Path.Combine(published, "Bracket.ipt.dxf"), "copy")
		Dim extension = store.WebServices.PropertyService.GetPropertyDefinitionsByEntityClassId("FILE").Single(Function(x) x.SysName = "Extension")
		store.Configure(JobProcessorTests.Profile("Entity delete - attachment", Sub(x)
																					Dim configuration = CType(x, JobProcessorDeleteAttachment)
																					configuration.DeleteInVault = True
																					configuration.DeleteOnDisc = True
																					configuration.TargetPath = published
																					' Deletion on disc is limited to the pdf extension,
																					' and the condition list selects attachments whose
																					' Extension property is pdf, so only Bracket.ipt.pdf
																					' qualifies, in the vault and on disc.
																					configuration.DeleteOnDiscFileExtensions.Add(New Zalnomex.Common.Models.FileExtension("pdf"))
																					configuration.AttachmentConditionLists.Add(New ConditionList("PDF") With {.Conditions = New ObjectModel.ObservableCollection(Of Condition) From {
																						New Condition With {.PropertyDefinition = extension, .ValidationCondition = Zalnomex.Common.Vault.Enums.Condition.Is, .Value = "pdf"}}})
																				End Sub))

		Dim failed = store.RunJob("EntityDelete.Attachment", "$/Designs/Bracket.ipt")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		' A path that is not in the vault comes back with MasterId -1, so the expected list says
		' the pdf is gone while the dxf keeps its master id.
		Assert.Equal({-1L, attachments(1).MasterId}, store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Bracket.ipt.pdf", "$/Designs/Bracket.ipt.dxf"}).Select(Function(x) x.MasterId))
		' Only the dxf copy may remain in the published folder.
		Assert.Equal({"Bracket.ipt.dxf"}, Directory.GetFiles(published).Select(Function(x) Path.GetFileName(x)))
	End Sub

#End Region

End Class
