' Configures PDF export through the Inventor PDF translator add-in. It derives from the general
' base class rather than the model base, so no model state name is involved. The Options map is
' built once, on first read, and the base class's SaveCopy hands it to the translator.
Imports Inventor
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models

Namespace Services
    Public Class JobProcessorExportInventorPdfService
        Inherits JobProcessorExportInventorServiceBase

        Public Overrides ReadOnly Property TranslatorAddInId As String
            Get
                Return "{0AC6FD96-2F4D-42CE-8BE0-8AEA580399E4}"
            End Get
        End Property

        Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorPdf
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorPdf)
            End Get
        End Property

        Private Overloads Property _options As NameValueMap

        Public Overrides Property Options As NameValueMap
            Get
                If _options Is Nothing Then
                    _options = MyBase.Options
                    ' These two flags are passed as the integers 1 or 0 rather than as Boolean
                    ' values.
                    _options.Value("All_Color_AS_Black") = If(JobConfiguration.AllColorAsBlack, 1, 0)
                    _options.Value("Remove_Line_Weights") = If(JobConfiguration.RemoveLineWeights, 1, 0)
                    _options.Value("Vector_Resolution") = JobConfiguration.VectorResolution
                    ' The sheet range and the custom begin and end sheets are copied unchanged
                    ' from the configuration.
                    _options.Value("Sheet_Range") = JobConfiguration.SheetRange
                    _options.Value("Custom_Begin_Sheet") = JobConfiguration.CustomBeginSheet
                    _options.Value("Custom_End_Sheet") = JobConfiguration.CustomEndSheet
                End If

                Return _options
            End Get
            Set(value As NameValueMap)
                _options = value
            End Set
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document)
            MyBase.New(jobConfiguration, jobData, inventorDocument)


        End Sub
    End Class

End Namespace
