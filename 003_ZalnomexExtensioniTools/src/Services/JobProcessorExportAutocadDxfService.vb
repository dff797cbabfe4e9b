Imports Autodesk.AutoCAD.Interop
Imports Zalnomex.Common.Vault.Models

Namespace Services
Public Class JobProcessorExportAutocadDxfService
    Inherits JobProcessorExportAutocadDwgDxfServiceBase

    Sub New(jobConfiguration As Object, jobData As JobData, autocadDocument As AcadDocument)
        MyBase.New(jobConfiguration, jobData, autocadDocument)
    End Sub

    Public Overrides Sub SaveCopy()
        SetVariablesAndAudit()
        '-- DXF has some extra parameters at the start of the options. This is expected by Autocad.
        AutocadDocument.SendCommand("(command ""_.saveas"" ""dxf"" ""version"" """ & JobConfiguration.Version & """ ""16"" """ & TargetFileFullName.Replace("\", "/") & """)" & vbCr)
        ' Runs after the save so the temp copy holds the exported DXF rather than an earlier file.
        RemoveLockOnFile()
    End Sub
End Class
End Namespace
