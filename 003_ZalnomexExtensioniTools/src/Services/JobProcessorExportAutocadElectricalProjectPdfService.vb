Imports System.IO
Imports System.Text
Imports Autodesk.AutoCAD.Interop
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Extension.iTools.Commands

Namespace Services
    ''' <summary>
    ''' Publishes the drawings of an electrical project to one PDF. The job's file is the project
    ''' file; each drawing it lists is opened in the AutoCAD of the job commands, published like a
    ''' single drawing, and the PDFs are joined in project order.
    ''' </summary>
    Public Class JobProcessorExportAutocadElectricalProjectPdfService
        Inherits JobProcessorExportAutocadPdfDwfServiceBase

        Public Overrides Property Type As Integer

        ''' <summary>
        ''' The job commands that own the AutoCAD application; set by SaveCopy(commands).
        ''' </summary>
        Private Property JobCommands As JobProcessorCommandsBase

        ''' <summary>
        ''' No drawing is open yet, so autocadDocument is usually Nothing: SaveCopy opens the
        ''' project's drawings one after another.
        ''' </summary>
        Public Sub New(jobConfiguration As Object, jobData As JobData, autocadDocument As AcadDocument)
            MyBase.New(jobConfiguration, jobData, autocadDocument)
            ' Written as Type= in the target section of each drawing's sheet list.
            Me.Type = 6
        End Sub

        ''' <summary>
        ''' Makes the project PDF through the given commands' AutoCAD, then uploads it as Translate
        ''' does for the other exports.
        ''' </summary>
        Public Overloads Sub SaveCopy(commands As JobProcessorCommandsBase)
            JobCommands = commands
            Translate()
        End Sub

        ''' <summary>
        ''' The project and the drawings it uses are downloaded once; each drawing is closed without
        ''' saving after it is published, since publishing changes its page setups.
        ''' </summary>
        Public Overloads Overrides Sub SaveCopy()
            JobData.DownloadEntity(JobConfiguration.VersionGatheringOption, True)
            Dim drawings = GetProjectDrawings(JobData.EntityWorkFolderFullName)
            If Not drawings.Any Then Throw New Exception($"No drawings of the electrical project were downloaded: {JobData.EntityWorkFolderFullName}")

            Dim projectPdfFullName = TargetFileFullName
            Dim drawingPdfFullNames As New List(Of String)
            For Each drawingFullName In drawings
                AutocadDocument = JobCommands.AutocadApplication(True, JobConfiguration.StartClassId).Documents.Open(drawingFullName)
                ' Gives AutoCAD time to finish loading the drawing, as OpenAutocadDocument does.
                ProcessService.ProcessEvents(6)
                TargetFileFullName = Path.Combine(FileService.CreateTempDir(False), Path.GetFileNameWithoutExtension(drawingFullName) & ".pdf")
                MyBase.SaveCopy()
                drawingPdfFullNames.Add(TargetFileFullName)
                AutocadDocument.Close(False)
            Next

            TargetFileFullName = projectPdfFullName
            PdfService.MergedPDFs(TargetFileFullName, drawingPdfFullNames)
        End Sub

        ''' <summary>
        ''' The downloaded drawings in the order the project file lists them. A line of the project
        ''' file that ends in ".dwg" names a drawing, by a full or relative path; it is matched to
        ''' a downloaded file by its file name. Listed drawings that were not downloaded are left
        ''' out.
        ''' </summary>
        Private Function GetProjectDrawings(projectFileFullName As String) As List(Of String)
            Dim downloadedFiles = JobData.DownloadedFiles.Select(Function(x) x.LocalPath.FullPath).ToList()
            Dim drawings As New List(Of String)
            For Each line In IO.File.ReadAllLines(projectFileFullName, Encoding.Default)
                Dim entry = line.Trim()
                If Not entry.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim drawingFullName = downloadedFiles.FirstOrDefault(Function(x) String.Equals(FileName(x), FileName(entry), StringComparison.OrdinalIgnoreCase))
                If drawingFullName IsNot Nothing AndAlso Not drawings.Contains(drawingFullName) Then drawings.Add(drawingFullName)
            Next
            Return drawings
        End Function

        ''' <summary>
        ''' The last part of a path written with back or forward slashes.
        ''' </summary>
        Private Shared Function FileName(fullName As String) As String
            Return fullName.Substring(fullName.LastIndexOfAny({"\"c, "/"c}) + 1)
        End Function

    End Class
End Namespace
