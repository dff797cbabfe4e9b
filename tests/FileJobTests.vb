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

End Class
