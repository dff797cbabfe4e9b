' Nested classes form an XML-serializable settings tree. Settings holds named lists, each of text
' items with two key lists, plus name and index auto-select entries and an admin flag.
' DeserializeFromXML reads such a tree from a file.
Imports System.IO
Imports System.Text
Imports System.Windows.Controls
Imports System.Xml.Serialization

Namespace Models
Public Class ListBingLegacy

	<Serializable>
	Public Class Settings

		''' <summary>
		''' Collections start empty, so a freshly built Settings never has Nothing lists.
		''' </summary>
		Public Property Lists As System.Collections.Generic.List(Of List) = New System.Collections.Generic.List(Of List)

		''' <summary>
		''' If the flag is absent from the XML, it stays True.
		''' </summary>
		Public Property AdminMode As Boolean = True

		Public Property AutoSelects As System.Collections.Generic.List(Of AutoSelect) = New System.Collections.Generic.List(Of AutoSelect)

		''' <summary>
		''' Instance method, so a Settings object is needed to call it. It uses no instance state.
		''' The file is read as UTF-8, and the Finally block closes the reader even when Deserialize
		''' throws, for example on a root element that does not match T.
		''' </summary>
		Public Function DeserializeFromXML(Of T)(ByRef strFileNameAndPath As String) As T
			Dim mySerializer As XmlSerializer = New XmlSerializer(GetType(T))
			Dim myStreamReader As New StreamReader(strFileNameAndPath, Encoding.UTF8)
			Dim myObject As T
			Try
				myObject = mySerializer.Deserialize(myStreamReader)
			Finally
				myStreamReader.Close()
				myStreamReader.Dispose()
			End Try
			Return myObject
		End Function

	End Class

	<Serializable()>
	Public Class AutoSelect

		Public Property Name As String = String.Empty

		Public Property Index As Integer = 0

	End Class

	<Serializable()>
	Public Class Key

		Public Property ID As String = String.Empty

	End Class

	<Serializable()>
	Public Class List

		Public Property Name As String
		Public Property Items As System.Collections.Generic.List(Of Item) = New System.Collections.Generic.List(Of Item)

		''' <summary>
		''' Returns Name so list controls show the list's name.
		''' </summary>
		Public Overloads Overrides Function ToString() As String
			Return Name
		End Function

	End Class

	<Serializable()>
	Public Class Item

		Public Property Text As String
		Public Property SKeys As System.Collections.Generic.List(Of Key) = New System.Collections.Generic.List(Of Key)
		Public Property TKeys As System.Collections.Generic.List(Of Key) = New System.Collections.Generic.List(Of Key)

		Public Overloads Overrides Function ToString() As String
			Return Text
		End Function

	End Class

End Class
End Namespace
