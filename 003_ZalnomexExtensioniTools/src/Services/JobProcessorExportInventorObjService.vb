' Selects the Inventor OBJ translator add-in for export. Everything else, including the options
' and the output path, comes from JobProcessorExportInventorStlObjServiceBase and its base
' classes.
Imports Zalnomex.Common.Vault.Models

Namespace Services
    Public Class JobProcessorExportInventorObjService
        Inherits JobProcessorExportInventorStlObjServiceBase

        Public Overrides ReadOnly Property TranslatorAddInId As String
            Get
                Return "{F539FB09-FC01-4260-A429-1818B14D6BAC}"
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Inventor.Document, activeModelStateName As String)
            MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
        End Sub

    End Class
End Namespace
