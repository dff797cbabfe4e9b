' Configures the AutoCAD dwg export by passing its names to the dwg/dxf base and setting the dwg
' attachment type.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportAutocadDwg
    Inherits JobProcessorExportAutocadDwgDxfBase


    Public Sub New()
        MyBase.New("Autocad dwg", "Autocad.Create.dwg")
        AttachmentType = AttachmentType.dwg
    End Sub
End Class
End Namespace
