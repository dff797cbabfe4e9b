Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits the PDF settings of an <see cref="AttachmentCollectorPdf"/>.
	''' </summary>
	Public Class AttachmentCollectorPdfConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As AttachmentCollectorPdf

		''' <summary>
		''' Every value of the SortOrder enum, read once when the view model is created, giving the
		''' choices that the collector's sort order can take.
		''' </summary>
		Public ReadOnly Property SortOrders As Array = [Enum].GetValues(GetType(SortOrder))

	End Class
End Namespace
