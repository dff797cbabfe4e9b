' Shared base for AutoCAD export jobs that adds one setting, the class identifier text used to
' start the application, defaulting to "autocad.application" once the base constructor has run.
Namespace Models
Public MustInherit Class JobProcessorExportAutocadBase
    Inherits JobProcessorExportFileBase

#Region "Constructor"
    Public Sub New(configurationName As String, jobName As String)
        MyBase.New(configurationName, jobName)

        ' Derived constructors run after this line, so they can replace this default; the setter
        ' ignores an ordinally equal value.
        StartClassId = "autocad.application"
    End Sub
#End Region

#Region "Properties"

    Private _StartClassId As String
    Public Property StartClassId As String
        Get
            Return _StartClassId
        End Get
        Set(value As String)
            If String.Equals(_StartClassId, value, StringComparison.Ordinal) Then Return
            _StartClassId = value
            NotifyPropertyChanged(NameOf(StartClassId))
        End Set
    End Property

#End Region


End Class
End Namespace
