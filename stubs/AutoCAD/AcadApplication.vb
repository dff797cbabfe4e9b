' Stand-in for AutoCAD's COM interop: the application object and its open documents.
Imports System.Runtime.InteropServices

Namespace Autodesk.AutoCAD.Interop

	''' <summary>
	''' The running AutoCAD. There is no COM here: Visual Basic's CreateObject("AutoCAD.Application") finds this class
	''' by its ProgId; GetObject finds no running instance.
	''' </summary>
	<ProgId("AutoCAD.Application")>
	Public Class AcadApplication

		Public Sub New()
			Documents = New AcadDocuments()
		End Sub

		Public Property Visible As Boolean
		Public Property WindowLeft As Integer
		Public Property WindowTop As Integer
		Public Property Width As Integer
		Public Property Height As Integer

		Public ReadOnly Property Documents As AcadDocuments

	End Class

	''' <summary>
	''' The open drawings. Enumerating gives a snapshot, so a drawing may close while the caller walks the list.
	''' </summary>
	Public Class AcadDocuments
		Implements IEnumerable(Of AcadDocument)

		Private ReadOnly _documents As New List(Of AcadDocument)

		Friend Sub New()
		End Sub

		''' <summary>
		''' Opens the drawing file; a missing file fails as it does in AutoCAD.
		''' </summary>
		Public Function Open(name As String) As AcadDocument
			If Not IO.File.Exists(name) Then Throw New IO.FileNotFoundException("Cannot open the drawing: file not found.", name)
			Dim document As New AcadDocument(Me, name)
			_documents.Add(document)
			Return document
		End Function

		Friend Sub Remove(document As AcadDocument)
			_documents.Remove(document)
		End Sub

		''' <summary>
		''' The open drawing of that file, if any.
		''' </summary>
		Friend Function Find(fullName As String) As AcadDocument
			Return _documents.FirstOrDefault(Function(d) String.Equals(d.FullName, fullName, StringComparison.OrdinalIgnoreCase))
		End Function

		Public Function GetEnumerator() As IEnumerator(Of AcadDocument) Implements IEnumerable(Of AcadDocument).GetEnumerator
			Return _documents.ToList().GetEnumerator()
		End Function

		Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function

	End Class

End Namespace
