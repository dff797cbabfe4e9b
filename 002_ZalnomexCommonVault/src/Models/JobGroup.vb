' Groups jobs under a key. The parameterless constructor passes the fixed text JobGroup as both
' base constructor arguments.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models

    Public Class JobGroup
        Inherits ConfigurationBase

        Public Sub New()
            MyBase.New("JobGroup", "JobGroup")

        End Sub

        Public Property Key As String

        Public Property Jobs As New ObservableCollection(Of JobBase)

    End Class

End Namespace
