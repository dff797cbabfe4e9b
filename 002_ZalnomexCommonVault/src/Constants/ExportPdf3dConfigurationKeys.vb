' Holds key strings whose values mostly equal their identifiers; the StepFileOptions identifiers
' drop that prefix from the value, so StepFileOptionsAuthor is just "Author".
Namespace Constants
    Public Class ExportPdf3dConfigurationKeys
        Public Const ExportAllProperties As String = "ExportAllProperties"
        Public Const ExportProperties As String = "ExportProperties"
        Public Const ExportTemplate As String = "ExportTemplate"
        ''' <summary>
        ''' The value writes "DVRs" in capitals where the identifier writes Dvrs, so any text
        ''' comparison needs the value's casing.
        ''' </summary>
        Public Const LimitToEntitiesInDvrs As String = "LimitToEntitiesInDVRs"
        Public Const ViewPDFWhenFinished As String = "ViewPDFWhenFinished"
        Public Const GenerateAndAttachSTEPFile As String = "GenerateAndAttachSTEPFile"
        Public Const FileOutputLocation As String = "FileOutputLocation"
        ''' <summary>
        ''' This value equals ExportStpConfigurationKeys.ApplicationProtocolType, and
        ''' StepFileOptionsIncludeSketches equals the IncludeSketches keys of the Jt and Xt classes.
        ''' </summary>
        Public Const StepFileOptionsApplicationProtocolType = "ApplicationProtocolType"
        Public Const StepFileOptionsAuthor As String = "Author"
        Public Const StepFileOptionsAuthorization As String = "Authorization"
        Public Const StepFileOptionsDescription As String = "Description"
        Public Const StepFileOptionsOrganization As String = "Organization"
        Public Const StepFileOptionsExportFitTolerance As String = "ExportFitTolerance"
        Public Const StepFileOptionsIncludeSketches As String = "IncludeSketches"
        Public Const VisualizationQuality As String = "VisualizationQuality"
        Public Const ExportDesignViewRepresentations As String = "ExportDesignViewRepresentations"
    End Class
End Namespace
