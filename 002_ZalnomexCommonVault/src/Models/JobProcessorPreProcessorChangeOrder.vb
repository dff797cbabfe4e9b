' Change-order pre-processor settings with job name PreProcessChangeOrder; FileJobs and ItemJobs
' are separate lists beside the inherited Jobs, so a job added to one does not appear in the
' others.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Enums
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports PropertyChanged
Imports Zalnomex.Extension

Namespace Models

Public Class JobProcessorPreProcessorChangeOrder
    Inherits JobProcessorPreProcessorBase
#Region "Properties"
    Public Property FileJobs As New ObservableCollection(Of JobBase)
   Public Property ItemJobs As New ObservableCollection(Of JobBase)
#End Region

#Region "Ctor"
   Public Sub New()
      MyBase.New("PreProcessor - Change Order", "PreProcessChangeOrder")
   End Sub
#End Region
End Class
End Namespace
