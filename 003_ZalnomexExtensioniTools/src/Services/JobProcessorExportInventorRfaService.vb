' Retypes the job configuration for RFA export and otherwise relies entirely on
' JobProcessorExportInventorBimServiceBase. The cast in JobConfiguration throws
' InvalidCastException if the constructor received a different configuration type.
Imports Inventor
Imports Zalnomex.Common.Vault.Models

Namespace Services
    Public Class JobProcessorExportInventorRfaService
        Inherits JobProcessorExportInventorBimServiceBase

        Public Shadows ReadOnly Property JobConfiguration() As JobProcessorExportInventorRfa
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorRfa)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document, activeModelStateName As String)
            MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
        End Sub
    End Class
End Namespace
