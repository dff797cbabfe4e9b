' Extends the attachment collector with PDF options: merging with sorters, an ascending default
' order, and a watermarker chosen from a list. The constructor fixes the name to
' AttachmentCollectorPdf.
Imports System.Collections.ObjectModel

Namespace Models
Public Class AttachmentCollectorPdf
    Inherits AttachmentCollectorBase

#Region "Properties"
    Public Property MergePdfs As Boolean

    Public Property MergePdfSorters As New ObservableCollection(Of MergePdfSorter)

    Public Property SortOrder As Enums.SortOrder = Enums.SortOrder.Ascending

    Public Property Watermarkers As New ObservableCollection(Of WatermarkerBase)

    Public Property Watermarker As WatermarkerBase
#End Region

#Region "Constructor"
    Public Sub New(displayName As String)
        MyBase.New("AttachmentCollectorPdf", displayName)
    End Sub
#End Region
End Class
End Namespace
