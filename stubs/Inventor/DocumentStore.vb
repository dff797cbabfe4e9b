' Stand-in for the CAD program's API: the side store of a document. What the program would keep
' inside its own file (properties, model states, design views, sheets, references, rules) is kept in
' a JSON file beside the document, "<file>.document.json", so a document opened again keeps it.

Imports System.IO
Imports System.Security.Cryptography
Imports Newtonsoft.Json

Namespace Inventor

	''' <summary>
	''' The stored state of one document. A side file written for other file contents (its hash
	''' differs) is not used, so a newer download of the same name starts from its defaults.
	''' </summary>
	Friend Class DocumentStore
		Public Property FileHash As String
		Public Property InternalName As String
		Public Property InventorDwg As Boolean
		Public Property SaveCounter As Integer
		''' <summary>Major version of the stand-in that saved the document last; 0 when it never did.</summary>
		Public Property SavedMajorVersion As Integer
		Public Property BomStructure As BOMStructureEnum = BOMStructureEnum.kNormalBOMStructure
		''' <summary>Sheet-metal thickness in centimetres.</summary>
		Public Property Thickness As Double = 0.1
		Public Property PropertySets As New List(Of StoredPropertySet)
		Public Property ModelStates As New List(Of StoredModelState)
		Public Property ActiveModelState As String
		Public Property DesignViews As New List(Of String)
		Public Property ActiveDesignView As String
		Public Property HasFlatPattern As Boolean
		Public Property Sheets As New List(Of StoredSheet)
		Public Property References As New List(Of String)
		Public Property OleReferences As New List(Of String)
		Public Property Rules As New List(Of StoredRule)
		Public Property Assets As New List(Of StoredAsset)
		Public Property Appearance As String

		Public Shared Function SideFileName(fullFileName As String) As String
			Return fullFileName & ".document.json"
		End Function

		''' <summary>The stored state of the file, or Nothing when there is none for these contents.</summary>
		Public Shared Function Load(fullFileName As String) As DocumentStore
			Dim sideFile = SideFileName(fullFileName)
			If Not System.IO.File.Exists(sideFile) Then Return Nothing
			Dim store = JsonConvert.DeserializeObject(Of DocumentStore)(System.IO.File.ReadAllText(sideFile))
			If store Is Nothing Then Return Nothing
			If Not String.IsNullOrEmpty(store.FileHash) AndAlso System.IO.File.Exists(fullFileName) AndAlso store.FileHash <> Hash(fullFileName) Then Return Nothing
			Return store
		End Function

		Public Sub Save(fullFileName As String)
			FileHash = If(System.IO.File.Exists(fullFileName), Hash(fullFileName), Nothing)
			System.IO.File.WriteAllText(SideFileName(fullFileName), JsonConvert.SerializeObject(Me, Formatting.Indented))
		End Sub

		Public Shared Function Hash(fullFileName As String) As String
			Using sha = SHA1.Create(), stream = System.IO.File.OpenRead(fullFileName)
				Return BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", "")
			End Using
		End Function
	End Class

	Friend Class StoredPropertySet
		Public Property Name As String
		Public Property DisplayName As String
		Public Property InternalName As String
		Public Property Properties As New List(Of StoredProperty)
	End Class

	''' <summary>A property value kept as text with its type name, so it reads back with its type.</summary>
	Friend Class StoredProperty
		Public Property Name As String
		Public Property PropId As Integer
		Public Property Type As String
		Public Property Value As String

		Public Shared Function FromValue(name As String, propId As Integer, value As Object) As StoredProperty
			Dim stored As New StoredProperty With {.Name = name, .PropId = propId}
			If value IsNot Nothing Then
				stored.Type = value.GetType().Name
				stored.Value = If(TypeOf value Is Date, CDate(value).ToString("o"), Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
			End If
			Return stored
		End Function

		Public Function ToValue() As Object
			Return ToValue(Type, Value)
		End Function

		Public Shared Function ToValue(typeName As String, text As String) As Object
			Select Case typeName
				Case Nothing : Return text
				Case "DateTime" : Return DateTime.Parse(text, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind)
				Case "Boolean" : Return Boolean.Parse(text)
				Case "Double" : Return Double.Parse(text, Globalization.CultureInfo.InvariantCulture)
				Case "Int32" : Return Integer.Parse(text, Globalization.CultureInfo.InvariantCulture)
				Case Else : Return text
			End Select
		End Function
	End Class

	''' <summary>A model state: its name and the property values that differ from the primary state.</summary>
	Friend Class StoredModelState
		Public Property Name As String
		Public Property Properties As New List(Of StoredProperty)
	End Class

	Friend Class StoredSheet
		Public Property Name As String
		''' <summary>Sheet width and height in centimetres.</summary>
		Public Property Width As Double
		Public Property Height As Double
		''' <summary>The documents the sheet's views show, first view first.</summary>
		Public Property Views As New List(Of String)
	End Class

	Friend Class StoredAsset
		Public Property Name As String
		Public Property Type As AssetTypeEnum
	End Class

	Friend Class StoredRule
		Public Property Name As String
		Public Property IsActive As Boolean = True
	End Class

End Namespace
