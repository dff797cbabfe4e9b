' Configures the Inventor 3D dwg export: after the model base constructor, it turns on solid,
' surface and sketch export and sets DwgVersion.Acad2018 and a dwg attachment type. Unlike the
' adsk, ifc and rfa classes, it never sets UseInventor and has only a parameterless constructor.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportInventorDwg3d
    Inherits JobProcessorExportInventorModelBase

#Region "Constructor"
    Public Sub New()
        MyBase.New("Inventor dwg3d", "Inventor.Create.dwg3d")
        ExportSolids = True
        ExportSurfaces = True
        ExportSketches = True
        ' The property has the same name as its enum type; VB resolves DwgVersion.Acad2018 to the
        ' enum member, and the assignment goes through the property setter.
        DwgVersion = DwgVersion.Acad2018
        AttachmentType = AttachmentType.dwg
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' The three export flags are independent, so turning all of them off is accepted without
    ''' complaint.
    ''' </summary>
    Private _ExportSolids As Boolean
    Public Property ExportSolids As Boolean
        Get
            Return _ExportSolids
        End Get
        Set(value As Boolean)
            If _ExportSolids = value Then Return
            _ExportSolids = value
            NotifyPropertyChanged(NameOf(ExportSolids))
        End Set
    End Property

    Private _ExportSurfaces As Boolean
    Public Property ExportSurfaces As Boolean
        Get
            Return _ExportSurfaces
        End Get
        Set(value As Boolean)
            If _ExportSurfaces = value Then Return
            _ExportSurfaces = value
            NotifyPropertyChanged(NameOf(ExportSurfaces))
        End Set
    End Property

    Private _ExportSketches As Boolean
    Public Property ExportSketches As Boolean
        Get
            Return _ExportSketches
        End Get
        Set(value As Boolean)
            If _ExportSketches = value Then Return
            _ExportSketches = value
            NotifyPropertyChanged(NameOf(ExportSketches))
        End Set
    End Property

    Private _DwgVersion As DwgVersion
    Public Property DwgVersion As DwgVersion
        Get
            Return _DwgVersion
        End Get
        Set(value As DwgVersion)
            ' The enum values are compared directly, so assigning the current version is ignored
            ' and raises no notification.
            If _DwgVersion = value Then Return
            _DwgVersion = value
            NotifyPropertyChanged(NameOf(DwgVersion))
        End Set
    End Property

#End Region

End Class
End Namespace
