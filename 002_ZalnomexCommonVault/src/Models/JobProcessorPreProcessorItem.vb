Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Enums
Imports VDF = Autodesk.DataManagement.Client.Framework.Vault


Namespace Models
''' <summary>
''' Holds the settings for an item pre-processing step, built on the file-based pre-processor base
''' with a fixed pair of labels. Each instance starts with an empty observable job list and its own
''' synchronization configuration.
''' </summary>
Public Class JobProcessorPreProcessorItem
   Inherits JobProcessorPreProcessorItemFileBase
#Region "Properties"
   ''' <summary>
   ''' Each new instance gets its own collection, so jobs added to one item never show up in
   ''' another.
   ''' </summary>
   Public Property FileJobs As New ObservableCollection(Of JobBase)
   ''' <summary>
   ''' Created per instance like FileJobs; UpdateItem and SyncFileProperties below both default to
   ''' False.
   ''' </summary>
   Public Property ItemFileSyncronizationConfiguration As New ItemFileSyncronizationConfiguration
   Public Property UpdateItem As Boolean
   Public Property SyncFileProperties As Boolean
#End Region

#Region "Ctor"
   Public Sub New()
      ' Every instance passes the same two strings to the base.
      MyBase.New("PreProcessor - Item", "PreProcessItem")
   End Sub

#End Region
End Class
End Namespace
