' Configures SAT export through the Inventor SAT translator add-in. It adds only the
' ExportBodyNames setting to the base options map and builds that map once, on first read.
' Translation, the output path and model state handling are left to
' JobProcessorExportInventorModelServiceBase and the base SaveCopy.
Imports Inventor
Imports Zalnomex.Common.Vault.Models

Namespace Services
    Public Class JobProcessorExportInventorSatService
        Inherits JobProcessorExportInventorModelServiceBase

        Public Overrides ReadOnly Property TranslatorAddInId As String
            Get
                Return "{89162634-02B6-11D5-8E80-0010B541CD80}"
            End Get
        End Property

        Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorSat
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorSat)
            End Get
        End Property

        Private Overloads Property _options As NameValueMap

        Public Overrides Property Options As NameValueMap
            Get
                If _options Is Nothing Then
                    _options = MyBase.Options
                    ' Written into the same map the base class created, so the base SaveCopy sees
                    ' it.
                    _options.Value("ExportBodyNames") = JobConfiguration.ExportBodyNames
                End If

                Return _options
            End Get
            Set(value As NameValueMap)
                _options = value
            End Set
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document, activeModelStateName As String)
            MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
        End Sub
    End Class
End Namespace
