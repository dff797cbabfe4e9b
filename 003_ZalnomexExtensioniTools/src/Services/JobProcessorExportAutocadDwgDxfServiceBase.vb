' Shared base for the DWG and DXF exports, which drive an open AutoCAD document over COM. Each
' subclass's SaveCopy calls SetVariablesAndAudit before it sends its save command, and
' RemoveLockOnFile after it.
Imports System.IO
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Zalnomex.Common.Constants
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace Services
Public MustInherit Class JobProcessorExportAutocadDwgDxfServiceBase
    Inherits JobProcessorExportAutocadServiceBase


    Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportAutocadDwgDxfBase
        Get
            Return MyBase.JobConfiguration
        End Get
    End Property

    Sub New(jobConfiguration As Object, jobData As JobData, autocadDocument As AcadDocument)
        MyBase.New(jobConfiguration, jobData, autocadDocument)
    End Sub

    Public Sub SetVariablesAndAudit()
        ' With FILEDIA at 0, AutoCAD reads file names from the command line instead of a dialog,
        ' so the scripted saveas needs no user input.
        AutocadDocument.SetVariable("FILEDIA", 0)
        ProcessService.DoEvents(1)
        ' The audit is answered "y" so that errors it finds are fixed before the save.
        AutocadDocument.SendCommand("(command ""_audit"" ""y"")" & vbCr)
        ProcessService.DoEvents(1)
    End Sub

    Public Sub RemoveLockOnFile()
        ' The saved file is copied under the same name into a new temp folder, so File.Copy does
        ' not meet an existing file there. TargetFileFullName is then pointed at the copy, and
        ' later steps use that copy rather than the file AutoCAD wrote.
        Dim tempFile = Path.Combine(FileService.GetNewTempFolderFullName(), Path.GetFileName(TargetFileFullName))
        IO.File.Copy(TargetFileFullName, tempFile)
        TargetFileFullName = tempFile
    End Sub

End Class
End Namespace
