' Configures the Excel pdf export and adds a choice of which sheets to export on top of the shared
' Word/Excel/Visio pdf base. The constructor runs the base first, then sets both sheet flags to
' False, which matches their field defaults and raises no notification, creates an empty sheet
' list and sets the pdf attachment type. The two flags and the list are stored independently, with
' nothing here linking them.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportExcelPdf
    Inherits JobProcessorExportWordExcelVisioPdfBase


#Region "Constructor"
    Public Sub New()
        MyBase.New("Excel pdf", "Excel.Create.pdf")

        ExportActiveSheet = False
        ExportSpecifiedSheets = False
        ExportSheets = new ObservableCollection(Of ExcelSheet)
        AttachmentType = AttachmentType.pdf


    End Sub
#End Region
#Region "Properties"

    Private _ExportActiveSheet As Boolean
    Public Property ExportActiveSheet As Boolean
        Get
            Return _ExportActiveSheet
        End Get
        Set(value As Boolean)
            If _ExportActiveSheet = value Then Return
            _ExportActiveSheet = value
            NotifyPropertyChanged(NameOf(ExportActiveSheet))
        End Set
    End Property

    Private _ExportSpecifiedSheets As Boolean
    Public Property ExportSpecifiedSheets As Boolean
        Get
            Return _ExportSpecifiedSheets
        End Get
        Set(value As Boolean)
            If _ExportSpecifiedSheets = value Then Return
            _ExportSpecifiedSheets = value
            NotifyPropertyChanged(NameOf(ExportSpecifiedSheets))
        End Set
    End Property

    Private _ExportSheets As ObservableCollection(Of ExcelSheet)
    Public Property ExportSheets As ObservableCollection(Of ExcelSheet)
        Get
            Return _ExportSheets
        End Get
        Set(value As ObservableCollection(Of ExcelSheet))
            ' Only assigning a different collection instance notifies; adding, removing or editing
            ' ExcelSheet entries does not.
            If Equals(ExportSheets, value) Then Return
            _ExportSheets = value
            NotifyPropertyChanged(NameOf(ExportSheets))
        End Set
    End Property

#End Region

End Class
End Namespace
