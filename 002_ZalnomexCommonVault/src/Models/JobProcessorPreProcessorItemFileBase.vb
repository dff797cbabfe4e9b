' Abstract pre-processor base that adds PreviousStateConditionLists, an initially empty collection
' of ConditionList, to the copy and set property lists inherited from
' JobProcessorPreProcessorBase.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Enums
Imports PropertyChanged
Imports Zalnomex.Extension

Namespace Models
Public MustInherit Class JobProcessorPreProcessorItemFileBase
    Inherits JobProcessorPreProcessorBase
#Region "Properties"
    Public Property PreviousStateConditionLists As New ObservableCollection(Of ConditionList)
#End Region

#Region "Ctor"
    Public Sub New(ByVal name As String, jobName As String)
      MyBase.New(name, jobName)
    End Sub
#End Region
End Class
End Namespace
