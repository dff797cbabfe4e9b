Imports System.Runtime.CompilerServices
Imports iTextSharp.text.pdf

Namespace Services
	''' <summary>
	''' Whole-document copying for PdfCopy.
	''' </summary>
	Public Module PdfCopyExtensions

		''' <summary>
		''' Appends every page of the reader's document, in order.
		''' </summary>
		<Extension()>
		Public Sub AddDocument(copy As PdfCopy, reader As PdfReader)
			For pageNumber = 1 To reader.NumberOfPages
				copy.AddPage(copy.GetImportedPage(reader, pageNumber))
			Next
		End Sub

	End Module
End Namespace
