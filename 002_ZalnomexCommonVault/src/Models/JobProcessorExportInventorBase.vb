' Shared base for Inventor exports that adds two overridable flags, UseInventor and FastOpen, both
' False until set. The constructor only forwards its names. A derived class that overrides either
' property replaces this storage entirely, and each setter notifies only on a real change.
Namespace Models
Public MustInherit Class JobProcessorExportInventorBase
    Inherits JobProcessorExportFileBase


#Region "Constructor"
    Public Sub New(name As String, jobName As String)
        MyBase.New(name, jobName)


    End Sub
#End Region

#Region "Properties"

    Private _UseInventor As Boolean
    Public Overridable Property UseInventor As Boolean
        Get
            Return _UseInventor
        End Get
        Set(value As Boolean)
            If _UseInventor = value Then Return
            _UseInventor = value
            NotifyPropertyChanged(NameOf(UseInventor))
        End Set
    End Property

    Private _FastOpen As Boolean
    Public Overridable Property FastOpen As Boolean
        Get
            Return _FastOpen
        End Get
        Set(value As Boolean)
            If _FastOpen = value Then Return
            _FastOpen = value
            NotifyPropertyChanged(NameOf(FastOpen))
        End Set
    End Property

#End Region
End Class
End Namespace
