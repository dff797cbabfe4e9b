' Configures the Inventor rfa export with UseInventor on and an rfa attachment type, and the
' named-argument constructor repeats the same defaults. Because UseInventor is overridden with its
' own field, this class's storage is the one used even when the object is reached through a base
' type.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportInventorRfa
    Inherits JobProcessorExportInventorModelBase

#Region "Constructor"
    Public Sub New()
        MyBase.New("Inventor rfa", "Inventor.Create.rfa")
        UseInventor = True
        AttachmentType = AttachmentType.rfa
    End Sub

    Public Sub New(jobProcessorConfigurationName As String, jobName As String)
        MyBase.New(jobProcessorConfigurationName, jobName)
        UseInventor = True
        AttachmentType = AttachmentType.rfa
    End Sub

#End Region

#Region "Properties"

    Private _UseInventor As Boolean
    Public Overrides Property UseInventor As Boolean
        Get
            Return _UseInventor
        End Get
        Set(value As Boolean)
            If _UseInventor = value Then Return
            _UseInventor = value
            NotifyPropertyChanged(NameOf(UseInventor))
        End Set
    End Property

#End Region

End Class
End Namespace
