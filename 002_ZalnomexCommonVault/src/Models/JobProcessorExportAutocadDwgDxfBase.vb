' Base for AutoCAD DWG/DXF export jobs. The integer literal 2000 is converted, so Version defaults
' to the text 2000.
Namespace Models
    Public MustInherit Class JobProcessorExportAutocadDwgDxfBase
        Inherits JobProcessorExportAutocadBase

        Public Sub New(ByVal configurationName As String,
                ByVal jobName As String)
            MyBase.New(configurationName, jobName)
        End Sub

        Public Property Version As String = 2000
    End Class
End Namespace
