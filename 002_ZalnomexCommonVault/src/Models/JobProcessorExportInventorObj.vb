' Inventor OBJ export job. Both constructors set the attachment type to obj and keep the source
' units. The parameterless one supplies a fixed display name and job name.
Namespace Models
    Public Class JobProcessorExportInventorObj
        Inherits JobProcessorExportInventorStlObjBase

        Public Sub New()
            MyBase.New("Inventor obj", "Inventor.Create.obj")
            AttachmentType = Enums.AttachmentType.obj
            ExportUnits = Enums.ExportUnits.SourceUnit
        End Sub

        Public Sub New(ByVal jobProcessorConfigurationName As String, ByVal jobName As String)
            MyBase.New(jobProcessorConfigurationName, jobName)
            AttachmentType = Enums.AttachmentType.obj
            ExportUnits = Enums.ExportUnits.SourceUnit
        End Sub
    End Class
End Namespace
