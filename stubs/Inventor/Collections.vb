' Stand-in for the CAD program's API: the collection shapes (1-based Item by index or by name, Count,
' For Each), the name/value option map and the plain object collection.

Namespace Inventor

	''' <summary>
	''' Base of the stand-in's collections. Item takes a 1-based index or a name; an unknown name or an
	''' index out of range throws, as the callers' Try blocks expect.
	''' </summary>
	Public MustInherit Class ItemCollection(Of T)
		Implements IEnumerable(Of T)

		Friend ReadOnly List As New List(Of T)

		Public ReadOnly Property Count As Integer
			Get
				Return List.Count
			End Get
		End Property

		Default Public ReadOnly Property Item(index As Object) As T
			Get
				If TypeOf index Is String Then
					For Each entry In List
						If Matches(entry, CStr(index)) Then Return entry
					Next
					Throw New ArgumentException($"No item named '{index}'.", NameOf(index))
				End If
				Dim position = CInt(index)
				If position < 1 OrElse position > List.Count Then Throw New ArgumentOutOfRangeException(NameOf(index), position, "Items are counted from 1.")
				Return List(position - 1)
			End Get
		End Property

		''' <summary>Whether the entry answers to the given name.</summary>
		Friend MustOverride Function Matches(entry As T, name As String) As Boolean

		Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
			Return List.ToList().GetEnumerator()
		End Function

		Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function

	End Class

	''' <summary>Ordered name/value options, as the export, open and rule calls take them.</summary>
	Public Class NameValueMap
		Implements IEnumerable

		Friend ReadOnly Entries As New List(Of KeyValuePair(Of String, Object))

		Friend Sub New()
		End Sub

		Public ReadOnly Property Count As Integer
			Get
				Return Entries.Count
			End Get
		End Property

		''' <summary>The value stored under a name; setting a new name adds it.</summary>
		Public Property Value(name As String) As Object
			Get
				Dim position = IndexOf(name)
				If position < 0 Then Throw New ArgumentException($"No value named '{name}'.", NameOf(name))
				Return Entries(position).Value
			End Get
			Set(value As Object)
				Dim position = IndexOf(name)
				If position < 0 Then
					Entries.Add(New KeyValuePair(Of String, Object)(name, value))
				Else
					Entries(position) = New KeyValuePair(Of String, Object)(name, value)
				End If
			End Set
		End Property

		''' <summary>The value by 1-based index or by name.</summary>
		Default Public ReadOnly Property Item(index As Object) As Object
			Get
				If TypeOf index Is String Then Return Value(CStr(index))
				Return Entries(CInt(index) - 1).Value
			End Get
		End Property

		Public Sub Add(name As String, value As Object)
			Me.Value(name) = value
		End Sub

		Friend Function Contains(name As String) As Boolean
			Return IndexOf(name) >= 0
		End Function

		Private Function IndexOf(name As String) As Integer
			Return Entries.FindIndex(Function(x) String.Equals(x.Key, name, StringComparison.OrdinalIgnoreCase))
		End Function

		''' <summary>"name=value" lines, arrays joined with ";", as the stand-in writes them into its outputs.</summary>
		Friend Function Describe() As IEnumerable(Of String)
			Return Entries.Select(Function(x) $"{x.Key}={Format(x.Value)}")
		End Function

		Friend Shared Function Format(value As Object) As String
			If value Is Nothing Then Return ""
			If TypeOf value Is String Then Return CStr(value)
			If TypeOf value Is IEnumerable Then Return String.Join(";", CType(value, IEnumerable).Cast(Of Object)().Select(Function(x) Format(x)))
			Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
		End Function

		Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			Return Entries.Select(Function(x) x.Value).ToList().GetEnumerator()
		End Function

	End Class

	''' <summary>A plain list of objects, as the quick-access popups take them.</summary>
	Public Class ObjectCollection
		Inherits ItemCollection(Of Object)

		Friend Sub New()
		End Sub

		Public Sub Add(entry As Object)
			List.Add(entry)
		End Sub

		Public Sub Remove(index As Integer)
			List.RemoveAt(index - 1)
		End Sub

		Public Sub RemoveByObject(entry As Object)
			List.Remove(entry)
		End Sub

		Friend Overrides Function Matches(entry As Object, name As String) As Boolean
			Return False
		End Function

	End Class

End Namespace
