Imports Inventor

Namespace Models.DocumentData
    ''' <summary>
    ''' Snapshot of a drawing document: referenced files and, on request, symbol, border and title
    ''' block definitions, OLE links and per-sheet contents.
    ''' </summary>
    Public Class Assets
        ''' <summary>
        ''' Each list starts empty rather than Nothing, so callers can enumerate any of them without
        ''' a null check, even after the parameterless constructor. TitleBlocks holds
        ''' definition-level entries: prompts with no values. The per-sheet copies with resolved
        ''' values are stored on the matching entry in Sheets.
        ''' </summary>
        Public Property TitleBlocks As List(Of TitleBlock) = New List(Of TitleBlock)
        Public Property Borders As List(Of Border) = New List(Of Border)
        Public Property SketchedSymbols As List(Of SketchedSymbol) = New List(Of SketchedSymbol)
        Public Property OleReferences As List(Of OleReference) = New List(Of OleReference)
        Public Property Sheets As List(Of Sheet) = New List(Of Sheet)
        ''' <summary>
        ''' This is the only list filled when createAssets is False. It is still filled only for
        ''' drawing documents.
        ''' </summary>
        Public Property References As List(Of ReferencedFile) = New List(Of ReferencedFile)

        ''' <summary>
        ''' Only drawing documents are read; any other type leaves every list empty. With
        ''' createAssets False only References is filled.
        ''' </summary>
        Public Sub New(doc As Global.Inventor.Document, createAssets As Boolean)
            If doc.DocumentType = DocumentTypeEnum.kDrawingDocumentObject Then
                ' The cast cannot fail, because the document type was checked on the line above.
                Dim drawDoc As DrawingDocument = DirectCast(doc, DrawingDocument)

                ' Each referenced file is recorded whether or not it is on disk. Exists reflects a
                ' local file-system check made at the moment of construction, so a later move or
                ' delete is not reflected.
                For Each refDoc As Global.Inventor.Document In drawDoc.ReferencedFiles
                    References.Add(New ReferencedFile() With {
                        .FullName = refDoc.FullFileName,
                        .Type = refDoc.DocumentType,
                        .Exists = IO.File.Exists(refDoc.FullFileName)
                    })
                Next

                ' The sections run in this order: symbol definitions, OLE links, border
                ' definitions, title block definitions, then sheets. A throw in any section ends
                ' the constructor, so the caller never receives a half-filled instance.
                If createAssets Then

                    ' Unlike the later sections, this pass has no outer Try. An exception raised
                    ' while reading a definition's name or sketch therefore propagates as thrown,
                    ' with no section prefix.
                    For Each sketchSymbol As SketchedSymbolDefinition In drawDoc.SketchedSymbolDefinitions
                        ' Yields to the Windows Forms message loop so the UI stays responsive
                        ' during long COM enumerations. Other UI events can therefore run inside
                        ' this loop.
                        System.Windows.Forms.Application.DoEvents()
                        ' Definitions without a name are skipped, so a sheet symbol whose name
                        ' matches none of the collected definitions makes the lookup further down
                        ' throw.
                        If sketchSymbol IsNot Nothing AndAlso sketchSymbol.Name IsNot Nothing Then
                            ' The name is the key that the sheet pass later uses to find this
                            ' definition again.
                            Dim sketched As SketchedSymbol = New SketchedSymbol() With {.Name = sketchSymbol.Name}

                            ' A definition with no sketch or no text boxes is still added, with an
                            ' empty prompt list.
                            If sketchSymbol.Sketch IsNot Nothing AndAlso sketchSymbol.Sketch.TextBoxes IsNot Nothing Then
                                ' If enumerating the text boxes fails partway, the prompts
                                ' gathered so far are kept and the definition is still added
                                ' below.
                                Try
                                    For Each txtBox As Global.Inventor.TextBox In sketchSymbol.Sketch.TextBoxes
                                        ' A failure on one text box skips only that box, and the
                                        ' loop moves on to the next.
                                        Try
                                            ' Only text boxes whose formatted text begins with a
                                            ' prompt tag are collected. Left returns the whole
                                            ' string when it is shorter than 7 characters, so
                                            ' short texts do not throw.
                                            If Left(txtBox.FormattedText, 7) = "<Prompt" Then
                                                ' The prompt string is produced by the shared
                                                ' InventorService instance from the raw formatted
                                                ' text. Value is left unset at this level.
                                                sketched.PromtedEntrys.Add(New PromptedEntry() With {
                                                                           .Prompt = Services.InventorService.Instance.GetPromptField(txtBox.FormattedText)
                                                                           })
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    Next
                                Catch ex As Exception

                                End Try
                            End If
                            ' Entries keep the collection order. If two entries ever shared a
                            ' name, the First lookups in the sheet pass would always pick the
                            ' earlier one.
                            SketchedSymbols.Add(sketched)
                        End If
                    Next

                    Try
                        ' An exception here, including one from enumerating the collection itself,
                        ' is caught below and rethrown with a section prefix.
                        For Each refFile As ReferencedOLEFileDescriptor In drawDoc.ReferencedOLEFileDescriptors
                            System.Windows.Forms.Application.DoEvents()
                            ' Descriptors with no file name are skipped. The others store the full
                            ' path as Name.
                            If refFile.FullFileName IsNot Nothing Then
                                OleReferences.Add(New OleReference() With {
                                                  .Name = refFile.FullFileName,
                                                  .Exists = IO.File.Exists(refFile.FullFileName)
                                                  })
                            End If
                        Next
                    Catch ex As Exception
                        ' Only the message is carried over, prefixed with the failing section, and
                        ' the constructor aborts.
                        Throw New Exception("Failed in ReferencedOLEFileDescriptors: " & ex.Message)
                    End Try

                    Try
                        ' Both a missing collection and an empty one leave Borders empty without
                        ' throwing.
                        If drawDoc.BorderDefinitions IsNot Nothing AndAlso drawDoc.BorderDefinitions.Count > 0 Then
                            For Each brder As BorderDefinition In drawDoc.BorderDefinitions
                                System.Windows.Forms.Application.DoEvents()
                                ' Only the name and the prompts are kept at definition level. Text
                                ' boxes are gathered later per sheet, from the placed border's own
                                ' definition.
                                Dim borderItem As Border = New Border() With {.Name = brder.Name}

                                If brder.Sketch IsNot Nothing AndAlso brder.Sketch.TextBoxes IsNot Nothing Then
                                    ' As in the symbol pass, a failed text-box enumeration keeps
                                    ' the prompts collected so far, and a failure on a single box
                                    ' skips only that box.
                                    Try
                                        For Each txtBox As Global.Inventor.TextBox In brder.Sketch.TextBoxes
                                            Try
                                                If Left(txtBox.FormattedText, 7) = "<Prompt" Then
                                                    borderItem.PromtedEntrys.Add(New PromptedEntry() With {
                                                                             .Prompt = Services.InventorService.Instance.GetPromptField(txtBox.FormattedText)
                                                                             })
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        Next
                                    Catch ex As Exception

                                    End Try
                                End If

                                ' Definition-level entries hold prompts only, with no values;
                                ' per-sheet values are stored on copies.
                                Borders.Add(borderItem)
                            Next
                        End If
                    Catch ex As Exception
                        Throw New Exception("Failed in BorderDefinitions: " & ex.Message)
                    End Try

                    ' Same structure as the border pass, but this loop does not call DoEvents.
                    Try
                        If drawDoc.TitleBlockDefinitions IsNot Nothing AndAlso drawDoc.TitleBlockDefinitions.Count > 0 Then
                            For Each tb As TitleBlockDefinition In drawDoc.TitleBlockDefinitions
                                ' The name is the key for the sheet pass's TitleBlocks lookup.
                                Dim site As TitleBlock = New TitleBlock() With {.Name = tb.Name}
                                If tb.Sketch IsNot Nothing AndAlso tb.Sketch.TextBoxes IsNot Nothing Then
                                    Try
                                        For Each txtBox As Global.Inventor.TextBox In tb.Sketch.TextBoxes
                                            Try

                                                If Left(txtBox.FormattedText, 7) = "<Prompt" Then
                                                    site.PromtedEntrys.Add(New PromptedEntry() With {
                                                                           .Prompt = Services.InventorService.Instance.GetPromptField(txtBox.FormattedText)
                                                                           })
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        Next
                                    Catch ex As Exception

                                    End Try
                                End If

                                TitleBlocks.Add(site)
                            Next
                        End If
                    Catch ex As Exception
                        ' Any failure that escapes the inner handlers, such as reading a
                        ' definition's name, ends up here.
                        Throw New Exception("Failed in TitleBlockDefinitions: " & ex.Message)
                    End Try

                    ' Sheets are processed in collection order. Each sheet's sections run in a
                    ' fixed sequence: views, border, title block, symbols, parts lists.
                    If drawDoc.Sheets IsNot Nothing AndAlso drawDoc.Sheets.Count > 0 Then
                        For Each invSheet As Global.Inventor.Sheet In drawDoc.Sheets
                            ' Each sheet is added only after all of its sections have been read;
                            ' any rethrown failure aborts the whole constructor.
                            Dim sheetItem = New Zalnomex.Common.Inventor.Models.DocumentData.Sheet() With {.Name = invSheet.Name, .Size = invSheet.Size, .Orientation = invSheet.Orientation}
                            Try
                                ' A sheet with no views leaves View1Reference as the Sheet model
                                ' created it.
                                If invSheet.DrawingViews.Count > 0 Then
                                    ' Only the first drawing view is read, and the COM collection
                                    ' is 1-based.
                                    sheetItem.View1Reference.FullName = invSheet.DrawingViews(1).ReferencedDocumentDescriptor.FullDocumentName
                                    ' A trailing "<...>" is split off as the level of detail.
                                    ' Example: "C:\a\asm.iam<Master>" has its last "<" at 1-based
                                    ' position 13, so LevelOfDetail is "<Master>" and FullName is
                                    ' "C:\a\asm.iam". If the name ends in ">" but has no "<",
                                    ' InStrRev returns 0, Substring throws, and the error surfaces
                                    ' as "Failed in DrawingViews".
                                    If sheetItem.View1Reference.FullName.EndsWith(">") Then
                                        ' InStrRev gives the 1-based position of the last "<", so
                                        ' a "<" earlier in the path does not affect the split.
                                        Dim levelIndex As Integer = InStrRev(sheetItem.View1Reference.FullName, "<")
                                        ' Subtracting 1 converts the position to a 0-based start.
                                        ' For the 20-character example, the start is 12 and the
                                        ' length is 20 - 12 = 8, which yields "<Master>".
                                        sheetItem.View1Reference.LevelOfDetail = sheetItem.View1Reference.FullName.Substring(levelIndex - 1, sheetItem.View1Reference.FullName.Length - (levelIndex - 1))
                                        ' The length works out to levelIndex - 1. In the example
                                        ' that is 20 - (20 - 12) = 12, which keeps "C:\a\asm.iam".
                                        sheetItem.View1Reference.FullName = sheetItem.View1Reference.FullName.Substring(0, sheetItem.View1Reference.FullName.Length - (sheetItem.View1Reference.FullName.Length - (levelIndex - 1)))
                                    End If
                                    ' Existence is checked after the suffix is removed, because
                                    ' the suffixed name is not a file path.
                                    sheetItem.View1Reference.Exists = IO.File.Exists(sheetItem.View1Reference.FullName)
                                    ' The type comes from the view's descriptor, not from the
                                    ' file, so it is set even when Exists is False.
                                    sheetItem.View1Reference.Type = invSheet.DrawingViews(1).ReferencedDocumentDescriptor.ReferencedDocumentType
                                End If
                            Catch ex As Exception
                                ' An exception from any view property, including Substring on a
                                ' malformed name, stops the whole snapshot.
                                Throw New Exception("Failed in DrawingViews: " & ex.Message)
                            End Try

                            Try
                                ' A sheet without a border adds nothing, so each sheet's Borders
                                ' list ends up with either zero entries or one.
                                If invSheet.Border IsNot Nothing Then
                                    ' Looks up the definition collected above by name. This is why
                                    ' the definition passes must run before the sheet pass. First
                                    ' throws if no definition has that name.
                                    Dim br As Border = Borders.First(Function(b) b.Name = invSheet.Border.Name)
                                    ' A new instance keeps the definition-level entry free of
                                    ' sheet values.
                                    Dim newBorder = New Border() With {.Name = br.Name}
                                    ' Values are resolved only for prompts found in the definition
                                    ' pass. A prompt whose text box failed there gets no per-sheet
                                    ' entry.
                                    For Each pe In br.PromtedEntrys
                                        ' GetPromptedTextValue is given the placed border on this
                                        ' sheet, so the same prompt can yield a different value on
                                        ' each sheet.
                                        Dim newPe = New PromptedEntry() With {
                                            .Prompt = pe.Prompt,
                                            .Value = Services.InventorService.Instance.GetPromptedTextValue(invSheet.Border, pe.Prompt)
                                        }
                                        newBorder.PromtedEntrys.Add(newPe)
                                    Next

                                    ' Every text box of the definition is recorded, not only
                                    ' prompted ones. Name holds the formatted text and Value the
                                    ' text as resolved on this sheet.
                                    If invSheet.Border.Definition.Sketch IsNot Nothing AndAlso invSheet.Border.Definition.Sketch.TextBoxes IsNot Nothing Then
                                        ' The placed border's definition is enumerated directly,
                                        ' not the collected model. There is no per-box Try here,
                                        ' so one failing text box aborts with "Failed in Border".
                                        For Each txtBox As Global.Inventor.TextBox In invSheet.Border.Definition.Sketch.TextBoxes
                                            newBorder.TextBoxes.Add(New Zalnomex.Common.Inventor.Models.DocumentData.TextBox() With {.Name = txtBox.FormattedText, .Value = invSheet.Border.GetResultText(txtBox)})
                                        Next
                                    End If

                                    ' The sheet receives the fresh copy. The definition-level
                                    ' entry in Borders remains unchanged for the sheets that
                                    ' follow.
                                    sheetItem.Borders.Add(newBorder)
                                End If
                            Catch ex As Exception
                                Throw New Exception("Failed in Border: " & ex.Message)
                            End Try


                            Try
                                If invSheet.TitleBlock IsNot Nothing Then
                                    ' Matched by name against the title block definitions
                                    ' collected earlier. First throws when nothing matches, and
                                    ' that error surfaces as "Failed in TitleBlock".
                                    Dim tb As TitleBlock = TitleBlocks.First(Function(t) t.Name = invSheet.TitleBlock.Name)
                                    Dim newTitleBlock = New Zalnomex.Common.Inventor.Models.DocumentData.TitleBlock() With {.Name = tb.Name}
                                    ' Each prompt is paired with its value from this sheet's
                                    ' placed title block.
                                    For Each pe In tb.PromtedEntrys
                                        Dim newPe = New PromptedEntry() With {
                                            .Prompt = pe.Prompt,
                                            .Value = Services.InventorService.Instance.GetPromptedTextValue(invSheet.TitleBlock, pe.Prompt)
                                        }
                                        newTitleBlock.PromtedEntrys.Add(newPe)
                                    Next

                                    ' As with borders, every text box of the placed title block's
                                    ' definition is recorded, with its text resolved for this
                                    ' sheet.
                                    If invSheet.TitleBlock.Definition.Sketch IsNot Nothing AndAlso invSheet.TitleBlock.Definition.Sketch.TextBoxes IsNot Nothing Then
                                        For Each txtBox As Global.Inventor.TextBox In invSheet.TitleBlock.Definition.Sketch.TextBoxes
                                            newTitleBlock.TextBoxes.Add(New Zalnomex.Common.Inventor.Models.DocumentData.TextBox() With {.Name = txtBox.FormattedText, .Value = invSheet.TitleBlock.GetResultText(txtBox)})
                                        Next
                                    End If

                                    ' The title block list likewise holds either zero entries or
                                    ' one per sheet.
                                    sheetItem.TitleBlocks.Add(newTitleBlock)
                                End If
                            Catch ex As Exception
                                Throw New Exception("Failed in TitleBlock: " & ex.Message)
                            End Try

                            Try
                                ' Placed symbols that are Nothing or have no name are skipped
                                ' silently.
                                If invSheet.SketchedSymbols IsNot Nothing Then
                                    For Each sketched As Global.Inventor.SketchedSymbol In invSheet.SketchedSymbols
                                        If sketched IsNot Nothing AndAlso sketched.Name IsNot Nothing Then
                                            ' The sheet symbol is matched to its definition by
                                            ' name, and First throws when there is no match.
                                            Dim s As SketchedSymbol = SketchedSymbols.First(Function(a) a.Name = sketched.Name)
                                            ' A new instance is made for each placement, so a
                                            ' symbol placed twice on a sheet appears twice, each
                                            ' with its own values.
                                            Dim newSketched = New Zalnomex.Common.Inventor.Models.DocumentData.SketchedSymbol() With {.Name = s.Name}
                                            For Each pe In s.PromtedEntrys
                                                Dim newPe = New PromptedEntry() With {
                                                    .Prompt = pe.Prompt,
                                                    .Value = Services.InventorService.Instance.GetPromptedTextValue(sketched, pe.Prompt)
                                                }
                                                newSketched.PromtedEntrys.Add(newPe)
                                            Next

                                            ' Text boxes come from the placed symbol's definition,
                                            ' and their results come from that specific placement.
                                            If sketched.Definition.Sketch IsNot Nothing AndAlso sketched.Definition.Sketch.TextBoxes IsNot Nothing Then
                                                For Each txtBox As Global.Inventor.TextBox In sketched.Definition.Sketch.TextBoxes
                                                    newSketched.TextBoxes.Add(New Zalnomex.Common.Inventor.Models.DocumentData.TextBox() With {.Name = txtBox.FormattedText, .Value = sketched.GetResultText(txtBox)})
                                                Next
                                            End If
                                            ' Placements are added in the order the sheet's
                                            ' collection returns them.
                                            sheetItem.SketchedSymbols.Add(newSketched)
                                        End If
                                    Next
                                End If
                            Catch ex As Exception
                                ' A failed name lookup or value read for any one symbol discards
                                ' the whole snapshot.
                                Throw New Exception("Failed in SketchedSymbols: " & ex.Message)
                            End Try

                            Try
                                ' A sheet can hold several parts lists, and each becomes its own
                                ' entry.
                                If invSheet.PartsLists IsNot Nothing AndAlso invSheet.PartsLists.Count > 0 Then
                                    For Each parts As Global.Inventor.PartsList In invSheet.PartsLists
                                        If parts IsNot Nothing Then
                                            ' Only the style's name is stored, not the style
                                            ' object.
                                            Dim pl = New Zalnomex.Common.Inventor.Models.DocumentData.PartsList() With {
                                                .Style = parts.Style.Name
                                            }
                                            ' A column failure is wrapped twice, once here and
                                            ' once by the outer handler. The resulting message
                                            ' reads "Failed in PartsLists: Failed in read
                                            ' PartsListColumns: ...".
                                            Try
                                                ' Column indices are 1-based and stored that way;
                                                ' the list built here holds one entry per column in
                                                ' the same order.
                                                For c = 1 To parts.PartsListColumns.Count
                                                    ' The column header title becomes Name, and the
                                                    ' column's property type becomes Type.
                                                    pl.Columns.Add(New Zalnomex.Common.Inventor.Models.DocumentData.Column() With {
                                                        .Index = c,
                                                        .Name = parts.PartsListColumns(c).Title,
                                                        .Type = parts.PartsListColumns(c).PropertyType
                                                        })
                                                Next
                                            Catch ex As Exception
                                                Throw New Exception("Failed in read PartsListColumns: " & ex.Message)
                                            End Try
                                            ' Rows are 1-based, and their Index keeps that
                                            ' numbering.
                                            For r = 1 To parts.PartsListRows.Count
                                                ' The row is fetched once and reused for its flags,
                                                ' its referenced files and its cells.
                                                Dim partsRow = parts.PartsListRows(r)
                                                ' The row's state flags are copied as they stand
                                                ' when the snapshot is taken.
                                                Dim newRow = New Zalnomex.Common.Inventor.Models.DocumentData.Row() With {
                                                    .Index = r,
                                                    .Ballooned = partsRow.Ballooned,
                                                    .Visible = partsRow.Visible,
                                                    .Expanded = partsRow.Expanded,
                                                    .Expandable = partsRow.Expandable,
                                                    .Custom = partsRow.Custom
                                                }
                                                ' Files added before a failure are kept, so the
                                                ' placeholder entry added below can follow real
                                                ' entries in the same row.
                                                Try
                                                    If partsRow.ReferencedFiles IsNot Nothing AndAlso partsRow.ReferencedFiles.Count > 0 Then
                                                        For Each refDoc As Global.Inventor.ReferencedFileDescriptor In partsRow.ReferencedFiles
                                                            newRow.ReferencedFiles.Add(
                                                            New Zalnomex.Common.Inventor.Models.DocumentData.ReferencedFile() With {
                                                                .FullName = refDoc.FullFileName,
                                                                .Exists = IO.File.Exists(refDoc.FullFileName),
                                                                .Type = refDoc.DocumentType
                                                            })
                                                        Next
                                                    End If
                                                Catch ex As Exception
                                                    ' On failure, one entry with an empty name, Exists
                                                    ' False and an unknown document type marks the row's
                                                    ' references as unreadable, instead of aborting.
                                                    newRow.ReferencedFiles.Add(
                                                        New Zalnomex.Common.Inventor.Models.DocumentData.ReferencedFile() With {
                                                            .FullName = String.Empty,
                                                            .Exists = False,
                                                            .Type = DocumentTypeEnum.kUnknownDocumentObject
                                                        })
                                                End Try

                                                Try
                                                    ' Iterates over the same column count as the column
                                                    ' pass, so every cell is linked to the Column entry
                                                    ' at its position.
                                                    For col = 1 To parts.PartsListColumns.Count
                                                        ' The row item is 1-based, while pl.Columns is a
                                                        ' zero-based list, hence col - 1. This relies on the
                                                        ' column loop above having added exactly one column
                                                        ' per index.
                                                        Dim cellToAdd = partsRow.Item(col)
                                                        ' Edited takes the cell's Static flag.
                                                        Dim newCell = New Zalnomex.Common.Inventor.Models.DocumentData.Cell() With {
                                                                .Index = col,
                                                                .Column = pl.Columns(col - 1),
                                                                .Edited = cellToAdd.Static
                                                            }
                                                        ' Value stays Nothing when the cell returns Nothing.
                                                        If cellToAdd.Value IsNot Nothing Then
                                                            ' The value is stored as the cell returns it.
                                                            newCell.Value = cellToAdd.Value
                                                        End If
                                                        newRow.Cells.Add(newCell)
                                                    Next
                                                Catch ex As Exception
                                                    ' This is wrapped again by the outer handler, giving
                                                    ' "Failed in PartsLists: Failed in read
                                                    ' PartsListCells: ...".
                                                    Throw New Exception("Failed in read PartsListCells: " & ex.Message)
                                                End Try
                                                ' A row is added only after all of its cells have
                                                ' been read.
                                                pl.Rows.Add(newRow)
                                            Next
                                            ' A parts list is added only after all of its rows
                                            ' have been read.
                                            sheetItem.PartsLists.Add(pl)
                                        End If
                                    Next
                                End If
                            Catch ex As Exception
                                Throw New Exception("Failed in PartsLists: " & ex.Message)
                            End Try

                            ' The sheet is added only after every section has completed. A throw
                            ' in any section therefore leaves Sheets without this sheet, and the
                            ' constructor does not finish.
                            Sheets.Add(sheetItem)
                        Next
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' Creates an instance with all lists empty and reads no document.
        ''' </summary>
        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Used both as a definition (prompts without values) and per sheet (prompts with values, plus
    ''' all text boxes with resolved text).
    ''' </summary>
    Public Class Border
        ''' <summary>
        ''' Defaults to an empty string, so the name comparisons in the sheet pass never meet
        ''' Nothing on this side.
        ''' </summary>
        Public Property Name As String = String.Empty
        ''' <summary>
        ''' For a definition entry, each item has a Prompt and no Value. For a per-sheet copy, each
        ''' item carries both.
        ''' </summary>
        Public Property PromtedEntrys As List(Of PromptedEntry) = New List(Of PromptedEntry)
        ''' <summary>
        ''' Filled only on per-sheet copies. Each item holds the formatted text as its Name and the
        ''' text resolved on that sheet as its Value.
        ''' </summary>
        Public Property TextBoxes As List(Of TextBox) = New List(Of TextBox)
    End Class

    ''' <summary>
    ''' A plain data holder. Assets neither sets nor reads it.
    ''' </summary>
    Public Class CutSpeed
        ''' <summary>
        ''' Defaults to 88 when not set.
        ''' </summary>
        Public Property Thickness As Double = 88
        ''' <summary>
        ''' Defaults to 30 when not set.
        ''' </summary>
        Public Property MmPerMin As Double = 30
    End Class
End Namespace
