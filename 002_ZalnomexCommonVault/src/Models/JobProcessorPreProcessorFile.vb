' File pre-processor settings with job name PreProcessFile: a ParentFolderCondition created at
' construction, plus SyncProperties and UpdateRevisionTable flags that stay False until set.
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Enums
Imports VDF = Autodesk.DataManagement.Client.Framework.Vault

Namespace Models
Public Class JobProcessorPreProcessorFile
   Inherits JobProcessorPreProcessorItemFileBase

#Region "Properties"
   Public Property ParentFolderCondition As New ParentFolderCondition
   Public Property SyncProperties As Boolean
   Public Property UpdateRevisionTable As Boolean
#End Region

#Region "Ctor"
   Public Sub New()
      MyBase.New("PreProcessor - File", "PreProcessFile")
   End Sub
#End Region
End Class
End Namespace
