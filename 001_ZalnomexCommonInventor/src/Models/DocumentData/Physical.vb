' Captures a snapshot of an Inventor document's physical and descriptive data into plain property
' classes: file size, volume, BOM settings, material, factory and member flags, iProperties, sheet
' metal cut data and, for assemblies, details parsed from an embedded import translation report.
' The Document constructor first chains to the file-name constructor for the size. It then reads
' component data, runs the import check and gathers iProperties. Finally it derives the content
' center and sheet metal flags. The content center flag comes after the iProperties are gathered
' because it can fall back to them.
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports Inventor
Imports Zalnomex.Common.Extensions
Imports Zalnomex.Common.ExtensionsVault
Imports Zalnomex.Common.Inventor.Extensions
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Services

Namespace Models.DocumentData
	Public Class Physical
		Public Property Size As Long = 0
		Public Property CheckSum As Integer = 0
		Public Property Material As String = String.Empty
		Public Property BOMStructure As BOMStructureEnum = BOMStructureEnum.kDefaultBOMStructure
		Public Property BaseUnits As String = String.Empty
		Public Property UnitQuantity As String = String.Empty
		Public Property SheetMetalCutData As New SheetMetalCutData
		Public Property IsContentCenter As Boolean = False
		Public Property IsSheetMetal As Boolean = False
		Public Property IsiFactory As Boolean = False
		Public Property IsiMember As Boolean = False
		Public Property Volume As Double
		Public Property ImportedInfo As New ImportedInfo
		Public Property Iproperties As New List(Of Iproperty)
		Public Property Thumbnail As New Thumbnail

		Public Sub New()

		End Sub


		''' <summary>
		''' Each Optional flag switches off one gathering step; with the defaults, the import check,
		''' iProperties and sheet metal cut data are all collected.
		''' </summary>
		Public Sub New(ByRef doc As Document, Optional createThumbNail As Boolean = False, Optional collectiPropData As Boolean = True, Optional collectSheetMData As Boolean = True, Optional validateIsImported As Boolean = True)
			' Chaining to the file-name constructor sets Size from the file on disk, so the
			' document needs a file at its FullFileName.
			Me.New(doc.FullFileName)

			' Late binding through CObj lets one block read ComponentDefinition from both parts
			' and assemblies; other document types keep the default values.
			If doc.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject OrElse doc.DocumentType = DocumentTypeEnum.kPartDocumentObject Then
				Me.Volume = CObj(doc).ComponentDefinition.MassProperties.Volume
				Me.BOMStructure = CObj(doc).ComponentDefinition.BOMStructure
				Me.BaseUnits = CObj(doc).ComponentDefinition.BOMQuantity.BaseUnits
				Me.UnitQuantity = CObj(doc).ComponentDefinition.BOMQuantity.UnitQuantity
				If doc.DocumentType = DocumentTypeEnum.kPartDocumentObject Then
					Dim p = CType(doc, PartDocument)
					' Material stays empty when the part has no material assigned.
					If p.ComponentDefinition.Material IsNot Nothing Then Me.Material = p.ComponentDefinition.Material.Name
					Me.IsiFactory = CType(doc, PartDocument).ComponentDefinition.IsiPartFactory
					Me.IsiMember = CType(doc, PartDocument).ComponentDefinition.IsiPartMember
				Else
					Me.IsiFactory = CType(doc, AssemblyDocument).ComponentDefinition.IsiAssemblyFactory
					Me.IsiMember = CType(doc, AssemblyDocument).ComponentDefinition.IsiAssemblyMember
				End If
			End If
			' Only assemblies are examined by IsImported; for parts the call changes nothing.
			If validateIsImported Then
				IsImported(doc)

			End If
			If createThumbNail Then
				Dim tfname = FileService.GetReportThumbnailFullName(doc.FullFileName)
				FileService.DeleteFile(tfname)
				Thumbnail.FullName = tfname
				Dim vault As New ApprenticeServerComponent
				Dim doc1 As ApprenticeServerDocument = Nothing

				Try
					If doc1 IsNot Nothing Then doc1.Close()
				Catch ex As Exception

				End Try
				Try
					vault.Close()
				Catch ex As Exception

				End Try
			End If


			' Every property in every set yields one entry, even when its value can't be read, so
			' the list keeps all names and groups; DoEvents keeps the host UI responsive during
			' the loop.
			If collectiPropData Then
				For Each set1 As PropertySet In doc.PropertySets
					For Each p As [Property] In set1
						Windows.Forms.Application.DoEvents()
						Dim i As New Iproperty With {.Group = set1.DisplayName, .Name = p.Name}
						Try
							' Thumbnail and Part Icon values are never converted, and a value that
							' fails conversion to String is swallowed, leaving Value unset.
							If p.Name <> "Thumbnail" AndAlso p.Name <> "Part Icon" Then
								If p.Value IsNot Nothing Then
									i.Value = CStr(p.Value)
								End If
							End If
						Catch ex As Exception

						End Try
						Me.Iproperties.Add(i)
					Next
				Next
			End If


			If doc.DocumentType = DocumentTypeEnum.kPartDocumentObject Then
				' A content member counts directly; otherwise the part counts if any gathered
				' entry is in the Content Library Component Properties group, so with
				' collectiPropData off only the definition flag decides.
				Me.IsContentCenter = If(CType(doc, PartDocument).ComponentDefinition.IsContentMember, True, Me.Iproperties.Any(Function(p) p.Group = "Content Library Component Properties"))
				' IsSheetMetal is true only when SubType equals this fixed identifier string
				' exactly.
				Me.IsSheetMetal = CType(doc, PartDocument).SubType = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"

				If collectSheetMData AndAlso Me.IsSheetMetal Then
					' Unfold failures are ignored, and cut data is still requested afterwards.
					Try
						CType(CType(doc, PartDocument).ComponentDefinition, SheetMetalComponentDefinition).Unfold()
					Catch ex As Exception

					End Try
					Me.SheetMetalCutData = InventorService.Instance.GetCutData(doc, Nothing)
				End If
			End If
		End Sub

		''' <summary>
		''' Looks through an assembly's OLE attachments for an HTM translation report and fills
		''' ImportedInfo from it; a failure on one descriptor is swallowed by the outer Catch and
		''' the loop moves on.
		''' </summary>
		Private Sub IsImported(doc As Document)
			If doc.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
				' OLE descriptors are indexed from 1.
				For i = 1 To CType(doc, AssemblyDocument).ReferencedOLEFileDescriptors.Count
					Try
						Dim t = CType(doc, AssemblyDocument).ReferencedOLEFileDescriptors(i)

						If t.OLEDocumentType = CType(3330, OLEDocumentTypeEnum) AndAlso t.DisplayName IsNot Nothing AndAlso t.DisplayName.ToUpper.EndsWith("HTM") Then
							Dim fname = ""
							Try
								Try
									' Excel is killed before activation and again in Finally, so
									' activation starts with no Excel running and leaves none
									' behind; ProcessEvents waits before the temp folder is read.
									ProcessService.Kill("excel")
									Dim ret As Object = Nothing
									t.Activate(CType(3076, OLEVerbEnum), ret)
									ProcessService.ProcessEvents(2.0)
									Dim tfilenames = Directory.GetFiles(Path.GetTempPath(), "*.htm", SearchOption.TopDirectoryOnly)
									Dim startfn = Path.GetFileNameWithoutExtension(doc.FullFileName)
									' The extract is accepted only when the temp folder holds
									' exactly one .htm file whose name starts with the model's
									' base name, ignoring case; anything else throws and is
									' swallowed per descriptor.
									If tfilenames.Count = 1 AndAlso Path.GetFileNameWithoutExtension(tfilenames.First).ToUpper.StartsWith(startfn.ToUpper) Then

										' The report is copied beside the model, replacing an
										' earlier copy, and its attributes are reset to Normal so
										' it can later be deleted or overwritten.
										fname = doc.FullFileName + ".ImportInfo.htm"
										FileService.DeleteFile(fname)
										IO.File.Copy(tfilenames.First, fname)
										IO.File.SetAttributes(fname, IO.FileAttributes.Normal)
										Dim icontents = IO.File.ReadAllLines(fname)
										' Only a translation report marks the model as imported;
										' any other HTM copy is deleted again.
										If icontents.Any(Function(s) s.Contains("Autodesk Inventor Translation Report")) Then
											Me.ImportedInfo.Imported = True
											For i1 = 0 To icontents.Count - 1
												' Select Case True runs only the first matching case
												' for each line.
												Select Case True
													' The source path sits on the line after the label,
													' between its first '>' and the next '<'; for
													' <td>C:\a.stp</td>, InStr gives 4, t1 is
													' C:\a.stp</td>, '<' is at 9 and t2 is C:\a.stp.
													Case icontents(i1).ToUpper.Contains("Source File".ToUpper)
														Dim idx = InStr(icontents(i1 + 1), ">")
														Dim t1 = icontents(i1 + 1).Substring(idx, icontents(i1 + 1).Length - idx)
														Dim idx2 = InStr(t1, "<")
														Dim t2 = t1.Substring(0, idx2 - 1)
														Me.ImportedInfo.ImportedFrom = t2
													' The import time is the text after the first '>' up
													' to, but not including, the first '('; InStr is
													' 1-based, so idx is already the zero-based start of
													' that text.
													Case icontents(i1).ToUpper.Contains("<td class=""timestamp"">".ToUpper)
														Dim idx = InStr(icontents(i1), ">")
														Dim idx2 = InStr(icontents(i1), "(")
														Dim t1 = icontents(i1).Substring(idx, idx2 - (idx + 1))
														Me.ImportedInfo.ImportDate = t1
													' Each line holding a quoted .ipt or .iam path adds
													' one ImportedTo with the text between the line's
													' first two double quotes, so href="C:\p.ipt" gives
													' C:\p.ipt; repeated paths are added again.
													Case icontents(i1).ToUpper.Contains(".ipt".ToUpper & """") OrElse icontents(i1).ToUpper.Contains(".iam".ToUpper & """")
														Dim idx = InStr(icontents(i1), """")
														Dim t1 = icontents(i1).Substring(idx, icontents(i1).Length - idx)
														Dim idx2 = InStr(t1, """")
														Dim t2 = t1.Substring(0, idx2 - 1)
														Me.ImportedInfo.ImportedTos.Add(New ImportedTo With {.FullFileName = t2})
												End Select

											Next
										Else
											FileService.DeleteFile(fname)
										End If
									Else
										Throw New Exception("Failed copy import HTM file From model")
									End If
								Catch ex As Exception
									Throw New Exception("Failed copy import HTM file From model")

								End Try

							Finally
								ProcessService.Kill("excel")
							End Try

						End If
					Catch ex As Exception

					End Try
				Next
			End If
		End Sub

		''' <summary>
		''' Size is the file length in bytes, read from disk.
		''' </summary>
		Public Sub New(fname As String)
			Me.Size = (New FileInfo(fname)).Length
		End Sub


	End Class
	''' <summary>
	''' Holds one prompt and the value entered for it, both empty by default.
	''' </summary>
	Public Class PromptedEntry
		Public Property Prompt As String = String.Empty
		Public Property Value As String = String.Empty

	End Class

	''' <summary>
	''' Describes a referenced file; Type stays unknown and Exists stays false until the caller sets
	''' them.
	''' </summary>
	Public Class ReferencedFile
		Public Property FullName As String = String.Empty
		Public Property Type As DocumentTypeEnum = DocumentTypeEnum.kUnknownDocumentObject
		Public Property Exists As Boolean = False
		Public Property LevelOfDetail As String = String.Empty
	End Class
	''' <summary>
	''' Holds one table row: its index, display flags, the files it references and its cells.
	''' </summary>
	Public Class Row
		Public Property Index As Integer
		Public Property Visible As Boolean
		Public Property Expanded As Boolean
		Public Property Expandable As Boolean
		Public Property Custom As Boolean
		Public Property Ballooned As Boolean = False
		Public Property ReferencedFiles As New List(Of ReferencedFile)
		Public Property Cells As New List(Of Cell)
	End Class

	''' <summary>
	''' Describes a drawing sheet, A3 landscape by default, with its borders, title blocks, sketched
	''' symbols, parts lists and the file kept in View1Reference.
	''' </summary>
	Public Class Sheet
		Public Property Name As String = String.Empty
		Public Property Size As DrawingSheetSizeEnum = DrawingSheetSizeEnum.kA3DrawingSheetSize
		Public Property Orientation As PageOrientationTypeEnum = PageOrientationTypeEnum.kLandscapePageOrientation
		Public Property Borders As New List(Of Border)
		Public Property TitleBlocks As New List(Of TitleBlock)
		Public Property SketchedSymbols As New List(Of SketchedSymbol)
		Public Property PartsLists As New List(Of PartsList)
		Public Property View1Reference As New ReferencedFile
	End Class

	''' <summary>
	''' Keeps sheet metal cut results as strings, each empty until filled, plus a list of cut
	''' speeds.
	''' </summary>
	Public Class SheetMetalCutData
		Public Property CutLength As String = String.Empty
		Public Property BendLines As String = String.Empty
		Public Property CutStarts As String = String.Empty
		Public Property Thickness As String = String.Empty
		Public Property CutSpeeds As List(Of CutSpeed) = New List(Of CutSpeed)
		Public Property CutTime As String = String.Empty
	End Class

End Namespace
