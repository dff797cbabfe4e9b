' Inventor STL export job. Both constructors set the attachment type to stl and centimeter units
' after the base constructor has run. The parameterless one supplies a fixed display name and job
' name.
Imports Zalnomex.Common.Vault.Enums
Namespace Models

    Public Class JobProcessorExportInventorStl
        Inherits JobProcessorExportInventorStlObjBase

        Public Sub New()
            MyBase.New("Inventor stl", "Inventor.Create.stl")
            AttachmentType = AttachmentType.stl
            ExportUnits = ExportUnits.Centimeter
        End Sub

        Public Sub New(ByVal jobProcessorConfigurationName As String, ByVal jobName As String)
            MyBase.New(jobProcessorConfigurationName, jobName)
            AttachmentType = AttachmentType.stl
            ExportUnits = ExportUnits.Centimeter
        End Sub

        ''' <summary>
        ''' Defaults: colour is exported, output is binary, and mesh nodes may not be moved.
        ''' </summary>
        Public Property ExportColor As Boolean = True

        Property OutputFileType As OutputFileType = OutputFileType.Binary

        Property AllowMoveMeshNode As Boolean = False
    End Class

End Namespace
