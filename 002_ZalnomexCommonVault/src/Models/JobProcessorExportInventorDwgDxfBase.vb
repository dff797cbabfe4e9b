' Base for Inventor DWG/DXF export jobs. It adds a Configuration string, which derived classes may
' override.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
    Public MustInherit Class JobProcessorExportInventorDwgDxfBase
        Inherits JobProcessorExportInventorBase

        Public Sub New(ByVal jobProcessorConfigurationName As String, jobName As String)
            MyBase.New(jobProcessorConfigurationName, jobName)
        End Sub

        Public Overridable Property Configuration As String
    End Class
End Namespace
