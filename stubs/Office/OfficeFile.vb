' Stand-in for the Office programs' file handling: the file behind a document opened by the Office stand-ins.
Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Linq
Imports iTextSharp.text.pdf
Imports Pdf = iTextSharp.text

Namespace Microsoft.Office.Interop

	''' <summary>
	''' A file in the Office Open XML format (a zip package: .docx, .xlsx, .pptx, .vsdx) gives its XML parts; any
	''' other file is kept as it is and gives none. Parts that were read are kept with their changes, and Save writes
	''' the package back to the file.
	''' </summary>
	Friend Class OfficeFile

		Private _content As Byte()
		Private ReadOnly _partNames As New List(Of String)
		Private ReadOnly _parts As New Dictionary(Of String, XDocument)(StringComparer.OrdinalIgnoreCase)

		Friend Sub New(fullName As String)
			If Not File.Exists(fullName) Then Throw New FileNotFoundException("The file could not be found.", fullName)
			Me.FullName = fullName
			_content = File.ReadAllBytes(Me.FullName)
			Try
				Using archive As New ZipArchive(New MemoryStream(_content), ZipArchiveMode.Read)
					_partNames.AddRange(archive.Entries.Select(Function(e) e.FullName))
				End Using
			Catch ex As InvalidDataException
				' Not a package: the file has no parts.
			End Try
		End Sub

		Friend ReadOnly Property FullName As String

		Friend ReadOnly Property Name As String
			Get
				Return Path.GetFileName(FullName)
			End Get
		End Property

		''' <summary>
		''' The XML part of that name (e.g. "word/document.xml"), or Nothing when the file has no such part.
		''' </summary>
		Friend Function Part(partName As String) As XDocument
			If partName Is Nothing Then Return Nothing
			If _parts.ContainsKey(partName) Then Return _parts(partName)
			Dim entryName = _partNames.FirstOrDefault(Function(n) String.Equals(n, partName, StringComparison.OrdinalIgnoreCase))
			If entryName Is Nothing Then Return Nothing
			Using archive As New ZipArchive(New MemoryStream(_content), ZipArchiveMode.Read)
				Using stream = archive.GetEntry(entryName).Open()
					_parts(partName) = XDocument.Load(stream, LoadOptions.PreserveWhitespace)
				End Using
			End Using
			Return _parts(partName)
		End Function

		''' <summary>
		''' The name of the part that a part's relationship (by its id) points at, or Nothing.
		''' </summary>
		Friend Function RelatedPartName(partName As String, relationshipId As String) As String
			Return RelatedPartName(partName, Function(r) r.Attribute("Id")?.Value = relationshipId)
		End Function

		''' <summary>
		''' The name of the part that the first matching relationship of a part points at, or Nothing.
		''' </summary>
		Friend Function RelatedPartName(partName As String, match As Func(Of XElement, Boolean)) As String
			Dim folder = partName.Substring(0, partName.LastIndexOf("/"c) + 1)
			Dim relationships = Part(folder & "_rels/" & partName.Substring(folder.Length) & ".rels")
			Dim target = relationships?.Root.Elements().FirstOrDefault(match)?.Attribute("Target")?.Value
			If target Is Nothing Then Return Nothing
			Return Uri.UnescapeDataString(New Uri(New Uri("http://package/" & folder), target).AbsolutePath.TrimStart("/"c))
		End Function

		''' <summary>
		''' The package's main part (document, workbook, presentation or drawing): the first part the package's own
		''' relationships point at outside its properties folder. Nothing for a file that is no package.
		''' </summary>
		Friend Function MainPartName() As String
			Dim target = Part("_rels/.rels")?.Root.Elements().Select(Function(r) r.Attribute("Target")?.Value).
				FirstOrDefault(Function(t) t IsNot Nothing AndAlso t.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) AndAlso
								   Not t.TrimStart("/"c).StartsWith("docProps/", StringComparison.OrdinalIgnoreCase))
			Return target?.TrimStart("/"c)
		End Function

		''' <summary>
		''' The property parts of the package (its properties folder).
		''' </summary>
		Friend Function PropertyParts() As IEnumerable(Of XDocument)
			Return _partNames.Where(Function(n) n.StartsWith("docProps/", StringComparison.OrdinalIgnoreCase) AndAlso n.EndsWith(".xml", StringComparison.OrdinalIgnoreCase)).
				Select(Function(n) Part(n)).ToList()
		End Function

		''' <summary>
		''' The first attribute of that local name, whatever its namespace, or Nothing.
		''' </summary>
		Friend Shared Function Attribute(element As XElement, localName As String) As String
			Return element?.Attributes().FirstOrDefault(Function(a) a.Name.LocalName = localName)?.Value
		End Function

		''' <summary>
		''' The relationship id an element carries: its "id" attribute in a namespace (a plain "id" is something else).
		''' </summary>
		Friend Shared Function RelationshipId(element As XElement) As String
			Return element?.Attributes().FirstOrDefault(Function(a) a.Name.LocalName = "id" AndAlso a.Name.Namespace <> XNamespace.None)?.Value
		End Function

		''' <summary>
		''' The text of each paragraph (element "p") in the elements, joined from its text runs (elements "t").
		''' </summary>
		Friend Shared Function Paragraphs(elements As IEnumerable(Of XElement)) As IEnumerable(Of String)
			Return elements.SelectMany(Function(e) e.DescendantsAndSelf()).Where(Function(e) e.Name.LocalName = "p").
				Select(Function(p) String.Concat(p.Descendants().Where(Function(e) e.Name.LocalName = "t").Select(Function(t) t.Value))).
				Where(Function(text) text.Length > 0).ToList()
		End Function

		''' <summary>
		''' Writes the file: a package with the parts as they are now, any other file as it was read.
		''' </summary>
		Friend Sub Save()
			If _parts.Count > 0 Then
				Using output As New MemoryStream()
					Using source As New ZipArchive(New MemoryStream(_content), ZipArchiveMode.Read),
						  target As New ZipArchive(output, ZipArchiveMode.Create, True)
						For Each entry In source.Entries
							Using stream = target.CreateEntry(entry.FullName).Open()
								If _parts.ContainsKey(entry.FullName) Then
									_parts(entry.FullName).Save(stream, SaveOptions.DisableFormatting)
								Else
									Using original = entry.Open()
										original.CopyTo(stream)
									End Using
								End If
							End Using
						Next
					End Using
					_content = output.ToArray()
				End Using
			End If
			File.WriteAllBytes(FullName, _content)
		End Sub

		''' <summary>
		''' Writes a one-page PDF: a title line, then one paragraph a line.
		''' </summary>
		Friend Shared Sub WritePdf(fullName As String, title As String, lines As IEnumerable(Of String))
			Using stream As New FileStream(fullName, FileMode.Create, FileAccess.Write)
				Dim document As New Pdf.Document(Pdf.PageSize.A4)
				PdfWriter.GetInstance(document, stream)
				document.AddTitle(title)
				document.Open()
				document.Add(New Pdf.Paragraph(title))
				For Each line In lines
					document.Add(New Pdf.Paragraph(line))
				Next
				document.Close()
			End Using
		End Sub

	End Class

End Namespace
