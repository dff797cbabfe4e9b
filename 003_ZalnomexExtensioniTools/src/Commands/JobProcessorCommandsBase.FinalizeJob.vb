Namespace Commands
Partial Public Class JobProcessorCommandsBase

    ''' <summary>
    ''' Ends the current job: reports it to the job processor entry as done, or as failed with the
    ''' exception, then closes the documents left open in Inventor and AutoCAD and removes the job's
    ''' downloaded files.
    ''' </summary>
    Public Sub FinalizeJob(exception As Exception)
        JobProcessor.JobException = exception
        DisposeInventor()
        DisposeAutoCad()
        JobProcessor.JobData.Dispose()
    End Sub

End Class
End Namespace
