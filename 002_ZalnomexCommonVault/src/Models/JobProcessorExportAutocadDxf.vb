' Configures the AutoCAD dxf export by passing its names to the dwg/dxf base and setting the dxf
' attachment type.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportAutocadDxf
    Inherits JobProcessorExportAutocadDwgDxfBase


    Public Sub New()
        MyBase.New("Autocad dxf", "Autocad.Create.dxf")
        AttachmentType = AttachmentType.dxf
    End Sub
End Class
End Namespace
