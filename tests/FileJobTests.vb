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

	''' <summary>A new store whose vault enforces its working folder and Inventor project file, as every job needs.</summary>
	Private Shared Function NewStore() As Store
		Dim store As New Store()
		store.AddFile("$/Designs.ipj")
		Host.Program.UseProjectFile(store.WebServices, "$/Designs.ipj")
		Return store
	End Function

	<Fact>
	Public Sub AutocadPdfIsAddedAsDesignRepresentation()
		Dim store = NewStore()
		store.AddFile("$/Designs/Plan.dwg", Drawing)
		store.Configure(JobProcessorTests.Profile("Autocad pdf"))

		Dim failed = store.RunJob("Autocad.Create.pdf", "$/Designs/Plan.dwg")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim pdf = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Plan.dwg.pdf"}).Single()
		Assert.Equal(Autodesk.Connectivity.WebServices.FileClassification.DesignRepresentation, pdf.FileClass)
		Assert.StartsWith("%PDF", Text.Encoding.ASCII.GetString(store.Download(pdf)))
	End Sub

	<Theory>
	<InlineData("Autocad dwf", "Autocad.Create.dwf", "dwfx", "DWF")>
	<InlineData("Autocad dwg", "Autocad.Create.dwg", "dwg", "DWG")>
	<InlineData("Autocad dxf", "Autocad.Create.dxf", "dxf", "DXF")>
	Public Sub AutocadExportIsAddedAsDesignRepresentation(containerName As String, jobType As String, extension As String, format As String)
		Dim store = NewStore()
		store.AddFile("$/Designs/Plan.dwg", Drawing)
		store.Configure(JobProcessorTests.Profile(containerName))

		Dim failed = store.RunJob(jobType, "$/Designs/Plan.dwg")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim output = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Plan.dwg." & extension}).Single()
		Assert.Equal(Autodesk.Connectivity.WebServices.FileClassification.DesignRepresentation, output.FileClass)
		Assert.StartsWith(format, Text.Encoding.ASCII.GetString(store.Download(output)))
	End Sub

	<Fact>
	Public Sub AutocadElectricalProjectPdfHoldsAPageForEachDrawingOfTheProject()
		Dim store = NewStore()
		Dim drawings = {store.AddFile("$/Designs/Plant/E1.dwg", Drawing), store.AddFile("$/Designs/Plant/E2.dwg", Drawing)}
		Dim local = IO.Path.Combine(store.Folder, "upload", "Plant.wdp")
		IO.File.WriteAllText(local, "*[1]Plant" & vbCrLf & "Sheets\E1.dwg" & vbCrLf & "Sheets\E2.dwg" & vbCrLf)
		store.Connection.FileManager.AddFile(store.Connection.FolderManager.GetFoldersByIds({drawings(0).FolderId}).Values.Single(), "test",
											 drawings.Select(Function(x) New Autodesk.Connectivity.WebServices.FileAssocParam With {.CldFileId = x.Id, .Typ = Autodesk.Connectivity.WebServices.AssociationType.Dependency}).ToArray(),
											 Nothing, Autodesk.Connectivity.WebServices.FileClassification.None, False, New Autodesk.DataManagement.Client.Framework.Currency.FilePathAbsolute(local))
		store.Configure(JobProcessorTests.Profile("Autocad electrical project pdf"))

		Dim failed = store.RunJob("Autocad.Create.ElectricalProject.pdf", "$/Designs/Plant/Plant.wdp")

		Assert.True(failed Is Nothing, failed?.StatusMsg)
		Dim pdf = store.WebServices.DocumentService.FindLatestFilesByPaths({"$/Designs/Plant/Plant.wdp.pdf"}).Single()
		Assert.Equal(Autodesk.Connectivity.WebServices.FileClassification.DesignRepresentation, pdf.FileClass)
		Assert.Equal(2, New iTextSharp.text.pdf.PdfReader(store.Download(pdf)).NumberOfPages)
	End Sub

End Class
