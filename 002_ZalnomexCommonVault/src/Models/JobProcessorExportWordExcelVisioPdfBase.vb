' Adds an optional page range to the PDF export settings that derived Word and Visio jobs share.
' Each setter raises change notification only when the new value differs from the stored one.
Imports System
Imports System.Xml.Serialization
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Zalnomex.Common.Vault.Enums

Namespace Models

	Public MustInherit Class JobProcessorExportWordExcelVisioPdfBase
		Inherits JobProcessorExportWordExcelVisioPowerpointPdfBase


#Region "Properties"

		''' <summary>
		''' This flag is kept separately from the page bounds, so the bounds keep their values while
		''' the flag is off.
		''' </summary>
		Public Property ExportSpecifiedPages As Boolean
			Set(ByVal value As Boolean)
				If _ExportSpecifiedPages = value Then Return
				_ExportSpecifiedPages = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _ExportSpecifiedPages
			End Get
		End Property
		Private _ExportSpecifiedPages As Boolean

		''' <summary>
		''' The start and end bounds are independent integers that both default to 0. The setters do
		''' not check their order or range.
		''' </summary>
		Public Property ExportFromPage As Integer
			Set(ByVal value As Integer)
				If _ExportFromPage = value Then Return
				_ExportFromPage = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _ExportFromPage
			End Get
		End Property
		Private _ExportFromPage As Integer = 0

		Public Property ExportToPage As Integer
			Set(ByVal value As Integer)
				If _ExportToPage = value Then Return
				_ExportToPage = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _ExportToPage
			End Get
		End Property
		Private _ExportToPage As Integer = 0
#End Region

		''' <summary>
		''' Initializes a new instance of the <see cref="JobProcessorExportWordExcelVisioPdfBase"/> class.
		''' </summary>
		Public Sub New(ByVal configurationName As String, ByVal jobName As String)
			MyBase.New(configurationName, jobName)
		End Sub

	End Class
End Namespace
