' Abstract base for every job processor configuration: the display name goes to ConfigurationBase,
' while JobName is stored here with the job list, the condition lists and an optional job-key
' filter. Each collection is created when the object is built, so subclasses and bindings can add
' items without a null check.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Zalnomex.Common.Vault.Enums
Imports PropertyChanged
Imports Zalnomex.Extension

Namespace Models
<AddINotifyPropertyChangedInterface>
Public MustInherit Class JobProcessorBase
   Inherits ConfigurationBase
#Region "Fields"
#End Region

#Region "Properties"
   Public Property JobName As String

   Public Property Jobs As New ObservableCollection(Of JobBase)
   Public Property ConditionLists As New ObservableCollection(Of ConditionList)

   ''' <summary>
   ''' Running Job with a specific jobkey
   ''' </summary>
   Public Property RunOnlyOnJobKey As Boolean

   Public Property JobKey As String
#End Region

#Region "Ctor"
   Public Sub New(ByVal name As String, jobName As String)
      MyBase.New(name)
      Me.JobName = jobName
   End Sub
#End Region

#Region "Methods"

#End Region

#Region "Construct Job"

#End Region
End Class
End Namespace
