' Saves the AutoCAD document as a DWG in the configured version at the target path. It audits
' first, then moves on to an unlocked copy.
Imports Autodesk.AutoCAD.Interop
Imports Zalnomex.Common.Vault.Models

Namespace Services
Public Class JobProcessorExportAutocadDwgService
    Inherits JobProcessorExportAutocadDwgDxfServiceBase

    Sub New(jobConfiguration As Object, jobData As JobData, autocadDocument As AcadDocument)
        MyBase.New(jobConfiguration, jobData, autocadDocument)
    End Sub

    Public Overrides Sub SaveCopy()
        SetVariablesAndAudit()
        ' Backslashes become forward slashes because a backslash inside an AutoLISP string starts
        ' an escape.
        AutocadDocument.SendCommand("(command ""_.saveas"" """ & JobConfiguration.Version & """ """ & TargetFileFullName.Replace("\", "/") & """)" & vbCr)
        RemoveLockOnFile()
    End Sub
End Class
End Namespace
