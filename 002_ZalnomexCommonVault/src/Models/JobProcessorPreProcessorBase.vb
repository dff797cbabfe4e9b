' Abstract base for pre-processor configurations: on top of the jobs, conditions and job-key
' filter from JobProcessorBase, it carries a collection of CopyProperty entries and a collection
' of SetProperty entries. Both start empty, and the constructor only forwards the names.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Zalnomex.Common.Vault.Enums
Imports PropertyChanged
Imports Zalnomex.Extension


Namespace Models
<AddINotifyPropertyChangedInterface>
Public MustInherit Class JobProcessorPreProcessorBase
   Inherits JobProcessorBase
#Region "Properties"
   Public Property CopyProperties As New ObservableCollection(Of CopyProperty)
   Public Property SetProperties As New ObservableCollection(Of SetProperty)
#End Region

#Region "Ctor"
   Public Sub New(ByVal name As String, jobName As String)
      MyBase.New(name, jobName)
   End Sub
#End Region

#Region "Methods"

#End Region

#Region "Construct Job"

#End Region
End Class
End Namespace
