' Custom-object pre-processor settings with job name PreProcessCustomObject, adding one initially
' empty list, LinkedEntitiesJobs, beside the inherited Jobs collection.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorPreProcessorCustomObject
    Inherits JobProcessorPreProcessorBase
#Region "Properties"
    Public Property LinkedEntitiesJobs As New ObservableCollection(Of JobBase)
#End Region

#Region "Ctor"
   Public Sub New()
      MyBase.New("PreProcessor - Custom Object", "PreProcessCustomObject")
   End Sub
#End Region
End Class

End Namespace
