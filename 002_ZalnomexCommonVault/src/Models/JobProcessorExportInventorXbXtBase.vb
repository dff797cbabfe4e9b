' Abstract Inventor export base that adds IncludeSketches, True by default, and a numeric Version
' defaulting to 10.5.
Imports Zalnomex.Common.Models
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public MustInherit Class JobProcessorExportInventorXbXtBase
   Inherits JobProcessorExportInventorModelBase

#Region "Properties"
   Public Property IncludeSketches As Boolean = True
   Public Property Version As Double = 10.5
#End Region

#Region "Ctor"
   Public Sub New(ByVal name As String, jobName As String)
      MyBase.New(name, jobName)
   End Sub
#End Region
End Class
End Namespace
