' Prints the job's Inventor drawing through its DrawingPrintManager with settings from the job
' configuration, then queues follow-up jobs. The constructor casts the given document to a
' drawing, so PrintDrawing assumes a drawing was passed. Orientation and paper size come either
' from fixed settings or, with AutoRotate, from the shape of the first sheet.
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Inventor
Imports Zalnomex.Common
Imports Zalnomex.Common.Vault
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace Services

    Public Class JobProcessorInventorPrintService
        Inherits JobProcessorServiceBase

        Public ReadOnly Property JobConfiguration() As JobProcessorInventorPrint
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorInventorPrint)
            End Get
        End Property

        ''' <summary>
        ''' Set in the constructor; PrintDrawing reads its PrintManager and first sheet.
        ''' </summary>
        Public Property InventorDocument As Inventor.DrawingDocument

        Public Sub New(jobConfiguration As Object, jobData As JobData,
                inventorDocument As Inventor.Document)
            MyBase.New(jobConfiguration, jobData)
            ' CType fails here if the document is not a drawing, before any printing starts.
            Me.InventorDocument = CType(inventorDocument, Inventor.DrawingDocument)
        End Sub

        Public Sub PrintDrawing()
            Dim printManager As Inventor.DrawingPrintManager = CType(InventorDocument.PrintManager, Inventor.DrawingPrintManager)

            printManager.Printer = JobConfiguration.Printer
            printManager.AllColorsAsBlack = JobConfiguration.AllColorsAsBlack
            printManager.RemoveLineWeights = JobConfiguration.RemoveLineWeights
            printManager.Rotate90Degrees = JobConfiguration.Rotate90Degrees
            printManager.ColorMode = JobConfiguration.ColorMode
            ' Only sheet 1 decides for the whole print: a sheet 42 wide and 29.7 high is landscape
            ' and gets PaperSizeLandscape, while equal sides fall to portrait.
            If JobConfiguration.AutoRotate Then
                With InventorDocument
                    If .Sheets(1).Width > .Sheets(1).Height Then
                        'LANDSCAPE
                        printManager.Orientation = Inventor.PrintOrientationEnum.kLandscapeOrientation
                        printManager.PaperSize = JobConfiguration.PaperSizeLandscape
                    Else
                        'PORTRAIT
                        printManager.Orientation = Inventor.PrintOrientationEnum.kPortraitOrientation
                        printManager.PaperSize = JobConfiguration.PaperSizePortrait
                    End If
                End With

            Else
                printManager.Orientation = JobConfiguration.Orientation
                printManager.PaperSize = JobConfiguration.PaperSize
            End If

            ' Range, scale and source are applied the same way in both orientation branches.
            printManager.PrintRange = JobConfiguration.PrintRange

            printManager.ScaleMode = JobConfiguration.ScaleMode
            printManager.PaperSource = JobConfiguration.PaperSource

            printManager.SubmitPrint()

            ' Reached only after SubmitPrint returns, so an exception above queues no follow-up
            ' jobs.
            QueueJobsAfterJob(-1)

        End Sub

    End Class
End Namespace
