' Holds one AutoCAD PDF export job configuration model for a configuration control, with change
' notification added by the PropertyChanged attribute.
Option Strict On

Imports PropertyChanged

Namespace ViewModels
    <AddINotifyPropertyChangedInterface>
    Public Class JobProcessorExportAutocadPdfConfigurationControlViewModel

        Public Property Configuration As Models.JobProcessorExportAutocadPdf

        ''' <summary>
        ''' Starts with a new default model, so Configuration is set from the start.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Configuration = New Models.JobProcessorExportAutocadPdf()
        End Sub

        ''' <summary>
        ''' Uses the given model as is and does not check it for Nothing.
        ''' </summary>
        Public Sub New(model As Models.JobProcessorExportAutocadPdf)
            Configuration = model
        End Sub

    End Class
End Namespace
