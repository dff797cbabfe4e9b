' Configures image creation with a 200 by 200 default size, set after the export base defaults.
' Height and Width are plain integers with no range check, so zero or negative values are stored
' and notified like any other value.
Namespace Models
Public Class JobProcessorExportImage
    Inherits JobProcessorExportBase

#Region "Constructor"
    Public Sub New()
        MyBase.New("Image", "Image.Create")
        Height = 200
        Width = 200
    End Sub

#End Region
#Region "Properties"

    Private _Height As Integer
    Public Property Height As Integer
        Get
            Return _Height
        End Get
        Set(value As Integer)
            If _Height = value Then Return
            _Height = value
            NotifyPropertyChanged(NameOf(Height))
        End Set
    End Property

    Private _Width As Integer
    Public Property Width As Integer
        Get
            Return _Width
        End Get
        Set(value As Integer)
            If _Width = value Then Return
            _Width = value
            NotifyPropertyChanged(NameOf(Width))
        End Set
    End Property

#End Region
End Class
End Namespace
