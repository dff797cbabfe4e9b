' Wraps Inventor automation used across the program: file-type tests, iProperty reading and
' writing, purging and swapping drawing styles, title blocks, borders and OLE links, sheet-metal
' cut figures, material and appearance assignment, and bill-of-materials export that can be
' enriched with Vault data. Each instance holds either an Inventor Application or an
' InventorServer, and most members use the Application when it is set and the server otherwise.
' The last instance constructed becomes the shared Instance. Property helpers match names
' case-insensitively across all property sets and create missing ones in the set keyed by a fixed
' GUID. Routines that edit a referenced model open it invisibly, and they save and close it only
' if they opened it.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Inventor
Imports Zalnomex.Common.Inventor.Enums.DocumentStandardizer
Imports Zalnomex.Common.Inventor.Models
Imports Zalnomex.Common.Inventor.Models.DocumentData
Imports Zalnomex.Common.Inventor.Models.DocumentStandardizer
Imports Zalnomex.Common.Interfaces
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Extension.Services

Namespace Services
''' <summary>
''' Central service object whose state is the Inventor handle chosen by the constructor, plus lazily
''' filled caches of the iLogic add-in and the library assets; each cache is filled once per
''' instance and reused by later calls.
''' </summary>
Public Class InventorService

    ''' <summary>
    ''' Shared pass-through to VaultService.Instance. The BOM export and the selection validation
    ''' read connection state through it, so it reflects whatever instance that class currently
    ''' holds.
    ''' </summary>
    Public Shared ReadOnly Property VaultService As VaultService
        Get
            Return VaultService.Instance
        End Get
    End Property

    ''' <summary>
    ''' Set by the two Application constructors and left Nothing by the server constructors. Every
    ''' dual-path member tests it for Nothing to decide whether to use InventorServer instead.
    ''' Members that touch the UI, the material libraries or the active document read it directly,
    ''' so they need an Application-based instance.
    ''' </summary>
    Public InventorApplication As Global.Inventor.Application
    ''' <summary>
    ''' Set only by the server constructors and read only where InventorApplication is Nothing.
    ''' </summary>
    Public InventorServer As InventorServer
    Private _iLogicAddIn As ApplicationAddIn = Nothing

    ''' <summary>
    ''' Lazily finds the add-in whose display name contains "iLogic", activates it if needed and
    ''' caches it. The loop does not stop at the first hit, so when several names match, each is
    ''' activated and the last one enumerated is kept. If none matches, the property returns Nothing
    ''' and searches again on the next read.
    ''' </summary>
    Public ReadOnly Property iLogicAddIn As ApplicationAddIn
        Get
            If _iLogicAddIn Is Nothing Then
                For Each addin As ApplicationAddIn In If(InventorApplication Is Nothing, InventorServer.ApplicationAddIns, InventorApplication.ApplicationAddIns)
                    If addin.DisplayName.Contains("iLogic") Then
                        If addin.Activated = False Then
                            addin.Activate()

                        End If
                        _iLogicAddIn = addin

                    End If
                Next


            End If
            Return _iLogicAddIn
        End Get
    End Property
    ''' <summary>
    ''' Created only by the Application constructors, and only when createEnvironment is True;
    ''' otherwise it stays Nothing.
    ''' </summary>
    Public EnvironmentService As EnvironmentService
    ''' <summary>
    ''' Backing store for Instance. Every constructor overwrites it, so the most recently
    ''' constructed service is the one returned.
    ''' </summary>
    Private Shared Property _instance As InventorService
    Public Shared ReadOnly Property Instance As InventorService
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Application constructor that also passes the extension object, the ExtensionService and the
    ''' ribbon tab name to a new EnvironmentService, unless createEnvironment is False.
    ''' </summary>
    Public Sub New(app As Global.Inventor.Application, ByVal extension As Object, extensionService As ExtensionService, Optional createEnvironment As Boolean = True, Optional ribbonTabNameProduct As String = "Zalnomex")
        InventorApplication = app
        If createEnvironment Then
            EnvironmentService = New EnvironmentService(app, extension, extensionService, ribbonTabNameProduct)
        End If
        _instance = Me
    End Sub

    ''' <summary>
    ''' Same as the previous constructor, but builds the EnvironmentService from the application and
    ''' the tab name alone.
    ''' </summary>
    Public Sub New(app As Global.Inventor.Application, Optional createEnvironment As Boolean = True, Optional ribbonTabNameProduct As String = "Zalnomex")
        InventorApplication = app
        If createEnvironment Then
            EnvironmentService = New EnvironmentService(app, ribbonTabNameProduct)
        End If
        _instance = Me
    End Sub
    ''' <summary>
    ''' Server constructors leave InventorApplication Nothing, so the dual-path members route
    ''' through InventorServer. Members that read InventorApplication directly need an
    ''' Application-based instance instead.
    ''' </summary>
    Public Sub New(app As InventorServer)
        InventorServer = app
        _instance = Me
    End Sub
    ''' <summary>
    ''' Accepts the COM class object and stores it in the same InventorServer field.
    ''' </summary>
    Public Sub New(app As InventorServerObject)
        InventorServer = app
        _instance = Me
    End Sub

    ''' <summary>
    ''' Scans the open documents for one whose full file name equals docFullName, ignoring case. It
    ''' returns whether one was found, plus the document (Nothing when absent). Callers use exists
    ''' to decide whether they must open, save and close the document themselves.
    ''' </summary>
    Public Function IsOpen(docFullName As String) As (exists As Boolean, doc As Document)
        Dim returnDoc As Document = Nothing
        For Each doc As Document In If(InventorApplication Is Nothing, InventorServer.Documents, InventorApplication.Documents)
            If doc.FullFileName.ToUpper = docFullName.ToUpper Then
                returnDoc = doc
                Exit For
            End If
        Next
        Dim _returnValue As (exists As Boolean, doc As Document)
        _returnValue.exists = (returnDoc IsNot Nothing)
        _returnValue.doc = returnDoc
        Return _returnValue
    End Function

    ''' <summary>
    ''' Delegates to the name-based overload, so the result depends only on FullFileName and not on
    ''' DocumentType.
    ''' </summary>
    Public Function IsDrawing(doc As Document) As Boolean
        Return IsDrawing(doc.FullFileName)
    End Function

    ''' <summary>
    ''' A name ending in IDW, in any case and with or without a dot, counts as a drawing outright. A
    ''' name ending in DWG counts only when FileManager.IsInventorDWG confirms it, so "A.dwg"
    ''' triggers that check while "A.idw" does not.
    ''' </summary>
    Public Function IsDrawing(fileFullName As String) As Boolean
        If fileFullName.ToUpper.EndsWith("IDW") OrElse (fileFullName.ToUpper.EndsWith("DWG") AndAlso If(InventorApplication Is Nothing, InventorServer.FileManager.IsInventorDWG(fileFullName), InventorApplication.FileManager.IsInventorDWG(fileFullName))) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive extension test: only .ipt and .iam return True, and the file is never
    ''' opened.
    ''' </summary>
    Public Function IsInventorModel(fileFullName As String) As Boolean
        fileFullName = fileFullName.ToUpper
        Select Case True
            Case fileFullName.EndsWith(".IPT")
                Return True
            Case fileFullName.EndsWith(".IAM")
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Like IsInventorModel, but also accepts .ipn and .idw. For .dwg it defers to
    ''' FileManager.IsInventorDWG through whichever Inventor handle is set.
    ''' </summary>
    Public Function IsInventorFile(fileFullName As String) As Boolean
        fileFullName = fileFullName.ToUpper
        Select Case True
            Case fileFullName.EndsWith(".IPN")
                Return True
            Case fileFullName.EndsWith(".IDW")
                Return True
            Case fileFullName.EndsWith(".IPT")
                Return True
            Case fileFullName.EndsWith(".IAM")
                Return True
            Case fileFullName.EndsWith(".DWG")
                If If(InventorApplication Is Nothing, InventorServer.FileManager.IsInventorDWG(fileFullName), InventorApplication.FileManager.IsInventorDWG(fileFullName)) Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Shared, so it works without an Inventor handle. Unlike IsInventorFile, it accepts every .dwg
    ''' name without asking the FileManager.
    ''' </summary>
    Public Shared Function IsCadFile(fileFullName As String) As Boolean
        fileFullName = fileFullName.ToUpper
        Select Case True
            Case fileFullName.EndsWith(".IPN")
                Return True
            Case fileFullName.EndsWith(".IDW")
                Return True
            Case fileFullName.EndsWith(".IPT")
                Return True
            Case fileFullName.EndsWith(".IAM")
                Return True
            Case fileFullName.EndsWith(".DWG")
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Wraps each excluded enum value in a StyleType and forwards the list to the overload below.
    ''' </summary>
    Public Sub UpdateStyles(doc As Global.Inventor.DrawingDocument, excludeStyleTypes As IEnumerable(Of StyleTypeEnum))
        UpdateStyles(doc, excludeStyleTypes.Select(Function(st) New StyleType With {.Type = st}).ToList)
    End Sub

    ''' <summary>
    ''' Calls UpdateFromGlobal only on styles that are out of date and whose StyleType is not in the
    ''' exclusion list. An empty list updates every out-of-date style.
    ''' </summary>
    Public Sub UpdateStyles(doc As Global.Inventor.DrawingDocument, excludeStyleTypes As List(Of StyleType))
        For Each style As Global.Inventor.Style In doc.StylesManager.Styles
            If style.UpToDate = False AndAlso excludeStyleTypes.Any(Function(st) st.Type = style.StyleType) = False Then
                style.UpdateFromGlobal()
            End If
        Next
    End Sub

    Public Sub UpdateStyles(doc As Global.Inventor.DrawingDocument)
        UpdateStyles(doc, New List(Of StyleType))
    End Sub

    ''' <summary>
    ''' Looks up the standard style by name and makes it active. Any failure, including an unknown
    ''' name, is rethrown as a plain Exception carrying only the message text, so the original
    ''' exception type and stack are not passed on.
    ''' </summary>
    Public Sub ActivateStyle(doc As Global.Inventor.DrawingDocument, style As String)
        Try
            doc.StylesManager.ActiveStandardStyle = doc.StylesManager.StandardStyles(style)
        Catch ex As Exception
            Throw New Exception("Set Active Style exception: " & ex.Message)
        End Try
    End Sub

    Public Sub PurgeStyles(doc As Global.Inventor.DrawingDocument)
        Dim stylesManager As Global.Inventor.DrawingStylesManager = doc.StylesManager
        Dim repeat = True
        ' Another pass runs after any pass that deleted an unused local style, so styles that became
        ' unused only after an earlier deletion are also removed.
        While repeat
            repeat = False
            For Each style As Global.Inventor.Style In stylesManager.Styles
                ' Only local, unused styles are candidates. A failed Delete is ignored and does
                ' not set repeat, so styles that cannot be deleted do not keep the loop running.
                If style.StyleLocation = StyleLocationEnum.kLocalStyleLocation AndAlso style.InUse = False Then
                    Try
                        style.Delete()
                        repeat = True
                    Catch ex As Exception
                    End Try
                End If
            Next
        End While
    End Sub

    ''' <summary>
    ''' Deletes the part's material assets that are not in use. Deletion errors are ignored so that
    ''' the remaining assets are still visited.
    ''' </summary>
    Public Sub PurgeMaterials(doc As Global.Inventor.PartDocument)
        For Each mAsset As MaterialAsset In doc.MaterialAssets
            If mAsset.AssetType = AssetTypeEnum.kMaterialAssetType AndAlso mAsset.IsUsed = False Then
                Try
                    mAsset.Delete()
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies each ChangeProperty in turn, and within one entry always in the order delete,
    ''' create, move, copy, so a single entry can delete a property and then recreate it. An empty
    ''' name skips that step.
    ''' </summary>
    Public Sub ChangeProperties(doc As Global.Inventor.Document, conds As IEnumerable(Of ChangeProperty))
        For Each cond As ChangeProperty In conds
            ' DeleteProperty only searches the set keyed by the GUID, while the reads below search
            ' every property set.
            If cond.Delete <> String.Empty Then
                DeleteProperty(doc, cond.Delete)
            End If
            If cond.Create <> String.Empty Then
                Me.SetPropertyValue(doc, cond.Create, cond.CreateDefaultValue, True, cond.CreateOverwriteExistingValue)
            End If
            ' A move reads the source value (Nothing if absent) and writes it to MoveTarget,
            ' creating the target if needed. It then overwrites the source with an empty string
            ' instead of deleting it; because createIfMissing is False there, a source that did
            ' not exist is not created.
            If cond.MoveSource <> String.Empty Then
                Dim val = GetPropertyValue(doc, cond.MoveSource)
                Me.SetPropertyValue(doc, cond.MoveTarget, val, True, cond.MoveOverwriteExistingValue)
                Me.SetPropertyValue(doc, cond.MoveSource, "", False, True)
            End If
            ' A copy works like a move but leaves the source untouched.
            If cond.CopySource <> String.Empty Then
                Dim val = GetPropertyValue(doc, cond.CopySource)
                Me.SetPropertyValue(doc, cond.CopyTarget, val, True, cond.CopyOverwriteExistingValue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps the document type to a lowercase extension that includes its dot; drawings yield .dwg
    ''' or .idw depending on IsInventorDWG. Any other document type throws.
    ''' </summary>
    Public Function GetDocumentExtension(doc As Global.Inventor.Document) As String
        Select Case doc.DocumentType
            Case DocumentTypeEnum.kAssemblyDocumentObject
                Return ".iam"
            Case DocumentTypeEnum.kDrawingDocumentObject
                If CType(doc, Global.Inventor.DrawingDocument).IsInventorDWG = True Then
                    Return ".dwg"
                Else
                    Return ".idw"
                End If
            Case DocumentTypeEnum.kPartDocumentObject
                Return ".ipt"
            Case DocumentTypeEnum.kPresentationDocumentObject
                Return ".ipn"
            Case Else
                Throw New Exception("Unknown document-type for 'GetDocumentExtension'")
        End Select
    End Function

    ''' <summary>
    ''' Both convenience overloads forward to the list version. With no keep list, every
    ''' user-defined property is removed.
    ''' </summary>
    Public Sub PurgeCustomProperties(doc As Global.Inventor.Document, toKeep As IEnumerable(Of CustProp))
        PurgeCustomProperties(doc, toKeep.ToList)
    End Sub

    Public Sub PurgeCustomProperties(doc As Global.Inventor.Document)
        PurgeCustomProperties(doc, New List(Of CustProp))
    End Sub

    Public Sub PurgeCustomProperties(doc As Global.Inventor.Document, toKeep As List(Of CustProp))
        ' Reads the property set by its display name and keeps a property when any CustProp name
        ' matches its DisplayName, ignoring case. For example, the keep list {"Weight"} preserves
        ' "WEIGHT" and deletes everything else; delete errors are swallowed.
        For Each prop As Global.Inventor.Property In doc.PropertySets("Inventor User Defined Properties")
            If toKeep.Any(Function(tk) tk.Name.ToUpper = prop.DisplayName.ToUpper) = False Then
                Try
                    prop.Delete()
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the value of the first property, in property-set order, whose Name matches ignoring
    ''' case, or Nothing when none does. A property whose value is Nothing cannot be told apart from
    ''' a missing one.
    ''' </summary>
    Public Function GetPropertyValue(doc As Global.Inventor.Document, name As String) As Object
        For Each propertySet As PropertySet In doc.PropertySets
            For Each prop As [Property] In propertySet
                If name.ToUpper = prop.Name.ToUpper Then
                    Return prop.Value
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads one property through an ApprenticeServerComponent instead of through the Inventor
    ''' handle.
    ''' </summary>
    Public Function GetPropertyValue(documentFullName As String, propertyName As String) As Object
        Dim asc As New ApprenticeServerComponent()
        ' Open runs outside the Try, so a failure to open reaches the caller. Once the file is
        ' open, any read error returns Nothing, and the Finally block closes the document and the
        ' component, ignoring errors from closing.
        Dim doc As ApprenticeServerDocument = asc.Open(documentFullName)
        Try
            For Each propertySet As PropertySet In doc.PropertySets
                For Each prop As [Property] In propertySet
                    If propertyName.ToUpper = prop.Name.ToUpper Then
                        Return prop.Value
                    End If
                Next
            Next
            Return Nothing
        Catch
            Return Nothing
        Finally
            Try
                doc.Close()
                asc.Close()
            Catch ce As Exception

            End Try

        End Try
    End Function

    ''' <summary>
    ''' Chooses where to read from by occurrence kind: a virtual component's own property sets, or
    ''' the referenced document's property sets when the referenced file is an assembly or the
    ''' referenced document is a part. In any other case no sets are found and Nothing is returned.
    ''' </summary>
    Public Function GetPropertyValue(componentOccurrence As ComponentOccurrence, name As String) As Object
        Dim propertySets As PropertySets = Nothing
        Select Case True
            Case TypeOf componentOccurrence.Definition Is VirtualComponentDefinition
                propertySets = CType(componentOccurrence.Definition, VirtualComponentDefinition).PropertySets
            Case (componentOccurrence.ReferencedFileDescriptor.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject) OrElse (componentOccurrence.ReferencedDocumentDescriptor.ReferencedDocumentType = DocumentTypeEnum.kPartDocumentObject)
                propertySets = componentOccurrence.Definition.Document.PropertySets
        End Select

        If propertySets Is Nothing = False Then
            For Each propertySet In propertySets
                For Each prop As [Property] In propertySet
                    If name.ToUpper = prop.Name.ToUpper Then
                        Return prop.Value
                    End If
                Next
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same first-match, case-insensitive search as the document overload, over a collection the
    ''' caller supplies.
    ''' </summary>
    Public Function GetPropertyValue(propSets As PropertySets, name As String) As Object
        For Each propSet As PropertySet In propSets
            For Each prop As [Property] In propSet
                If name.ToUpper = prop.Name.ToUpper Then
                    Return prop.Value
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches one set only, so same-named properties in other sets are not considered.
    ''' </summary>
    Public Function GetPropertyValue(propSet As PropertySet, name As String) As Object
        For Each prop As [Property] In propSet
            If name.ToUpper = prop.Name.ToUpper Then
                Return prop.Value
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the Property object instead of its value, so a missing property (Nothing) can be
    ''' told apart from an empty one and the result can be written to.
    ''' </summary>
    Public Function GetProperty(doc As Global.Inventor.Document, name As String) As Global.Inventor.Property
        For Each propertySet As PropertySet In doc.PropertySets
            For Each prop As [Property] In propertySet
                If name.ToUpper = prop.Name.ToUpper Then
                    Return prop
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collection form of GetProperty, with the same first-match, case-insensitive rule.
    ''' </summary>
    Public Function GetProperty(propSets As PropertySets, name As String) As Global.Inventor.Property
        For Each propSet As PropertySet In propSets
            For Each prop As [Property] In propSet
                If name.ToUpper = prop.Name.ToUpper Then
                    Return prop
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Updates the first property whose name matches ignoring case, or adds it when none exists and
    ''' createIfMissing is set. Once a match is found the method returns whether or not it wrote
    ''' anything, so createIfMissing never adds a duplicate name.
    ''' </summary>
    Public Sub SetPropertyValue(propertySets As PropertySets, name As String, value As Object, createIfMissing As Boolean, overWriteCurrentValue As Boolean)
        For Each propSet As PropertySet In propertySets
            For Each prop As [Property] In propSet
                If name.ToUpper = prop.Name.ToUpper Then
                    ' A write happens only when the value differs and overwriting is allowed, and
                    ' a Nothing value is stored as an empty string. Example: existing "Part
                    ' Number" = "A0", value "A1", overWriteCurrentValue False: nothing changes and
                    ' nothing is added.
                    If prop.Value <> value Then
                        If overWriteCurrentValue Then
                            If value Is Nothing Then
                                prop.Value = String.Empty

                            Else
                                prop.Value = value

                            End If
                        End If

                    End If
                    Return
                End If
            Next
        Next
        If createIfMissing = True Then
            ' New properties always go into the set keyed by this GUID, whichever set an existing
            ' match would have come from; Nothing is stored as an empty string.
            Dim propSet As PropertySet = propertySets("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            If value Is Nothing Then value = ""
            propSet.Add(value, name)
        End If
    End Sub

    ''' <summary>
    ''' Same update-or-create rules as SetPropertyValue, but only the GUID-keyed set is searched. A
    ''' same-named property in another set is therefore ignored, and a new one is added here.
    ''' </summary>
    Public Sub SetCustomPropertyValue(doc As Global.Inventor.Document, name As String, value As Object, createIfMissing As Boolean, overWriteCurrentValue As Boolean)
        For Each prop As Global.Inventor.[Property] In doc.PropertySets("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            If name.ToUpper = prop.Name.ToUpper Then
                If prop.Value <> value Then
                    If overWriteCurrentValue Then
                        If value Is Nothing Then
                            prop.Value = String.Empty

                        Else
                            prop.Value = value

                        End If
                    End If
                End If
                Return
            End If
        Next
        If createIfMissing = True Then
            Dim propSet As Global.Inventor.PropertySet = doc.PropertySets("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            If value Is Nothing Then value = ""
            propSet.Add(value, name)
        End If
    End Sub

    ''' <summary>
    ''' Document form of SetPropertyValue, with the same matching, overwrite and creation rules.
    ''' ChangeProperties, the revision sync and the drawing-model sync all write through it.
    ''' </summary>
    Public Sub SetPropertyValue(doc As Global.Inventor.Document, name As String, value As Object, createIfMissing As Boolean, overWriteCurrentValue As Boolean)
        For Each propertySet As PropertySet In doc.PropertySets
            For Each prop As Global.Inventor.[Property] In propertySet
                If name.ToUpper = prop.Name.ToUpper Then
                    If prop.Value <> value Then
                        If overWriteCurrentValue Then
                            If value Is Nothing Then
                                prop.Value = String.Empty
                            Else
                                prop.Value = value
                            End If
                        End If
                    End If
                    Return
                End If
            Next
        Next
        If createIfMissing Then
            Dim propSet As Global.Inventor.PropertySet = doc.PropertySets("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            If value Is Nothing Then value = ""
            propSet.Add(value, name)
        End If
    End Sub

    ''' <summary>
    ''' Deletes only the first name match, ignoring case, in the GUID-keyed set, and returns
    ''' silently when no property matches.
    ''' </summary>
    Public Sub DeleteProperty(doc As Global.Inventor.Document, name As String)
        For Each prop As Global.Inventor.[Property] In doc.PropertySets("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            If name.ToUpper = prop.Name.ToUpper Then
                prop.Delete()
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' True when the set's InternalName equals the GUID used for property creation elsewhere. The
    ''' function is declared without a return type, so the Boolean comes back boxed as Object.
    ''' </summary>
    Public Function IsCustom(propertySet As PropertySet)
        Return propertySet.InternalName = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}"
    End Function

    ''' <summary>
    ''' Adds propertyName to the set only when IsCustom accepts it, typed by the validation rule:
    ''' Number gets 0.0, WholeNumber 0, Date the current time, YesNo False and any other rule an
    ''' empty string. A set that IsCustom rejects is left unchanged without an error.
    ''' </summary>
    Public Sub AddNewCustomProperty(ByRef propertySet As PropertySet, propertyName As String, inputValidationRule As Global.Zalnomex.Common.Enums.InputValidationRule, ignoreException As Boolean)
        Try
            If IsCustom(propertySet) Then
                Select Case inputValidationRule
                    Case Global.Zalnomex.Common.Enums.InputValidationRule.Number
                        propertySet.Add(CType(Nothing, Double), propertyName)
                    Case Global.Zalnomex.Common.Enums.InputValidationRule.WholeNumber
                        propertySet.Add(CType(Nothing, Int32), propertyName)
                    Case Global.Zalnomex.Common.Enums.InputValidationRule.Date
                        propertySet.Add(CType(DateTime.Now, DateTime), propertyName)
                    Case Global.Zalnomex.Common.Enums.InputValidationRule.YesNo
                        propertySet.Add(CType(Nothing, Boolean), propertyName)
                    Case Else
                        propertySet.Add(CType(String.Empty, String), propertyName)
                End Select
            End If

        Catch ex As Exception
            ' Any exception raised while adding is rethrown only when ignoreException is False.
            If ignoreException = False Then
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies the active sheet's revision text into the drawing's "Revision Number" and into the
    ''' model shown by the sheet's first view. Properties are overwritten but never created, so a
    ''' document lacking "Revision Number" stays unchanged. Any failure, including First finding no
    ''' sheet with the active sheet's name, ends in an error message box instead of being thrown.
    ''' </summary>
    Public Sub SyncSheetRevisionToDrawingAndModel(doc As Global.Inventor.DrawingDocument)
        Try
            Dim drawingData = New Zalnomex.Common.Inventor.Models.DocumentData.DocumentData(doc, Nothing, False, False, True, False, False, False, False)
            Dim activeSheet = drawingData.Assets.Sheets.First(Function(s) s.Name = doc.ActiveSheet.Name)
            If activeSheet.TitleBlocks.Any() Then
                ' Takes the first title block on the sheet and the first of its text boxes whose
                ' name contains "SHEET REVISION" in any case. A missing box yields Nothing, and
                ' the sync stops at the blank check below.
                Dim val As String = activeSheet.TitleBlocks?.First().TextBoxes?.FirstOrDefault(Function(pe) pe.Name.ToUpper.Contains("Sheet Revision".ToUpper))?.Value
                If String.IsNullOrWhiteSpace(val) = False Then
                    SetPropertyValue(doc, "Revision Number", val, False, True)
                    If activeSheet.View1Reference.Exists Then
                        Dim openResult As (exists As Boolean, doc As Document) = Me.IsOpen(activeSheet.View1Reference.FullName)
                        ' A model that is not already open is opened invisibly, then saved and
                        ' closed after the write. A model the user already had open is only
                        ' modified, and its changes stay unsaved.
                        If openResult.exists = False Then
                            openResult.doc = If(InventorApplication Is Nothing, InventorServer.Documents.Open(activeSheet.View1Reference.FullName, False), InventorApplication.Documents.Open(activeSheet.View1Reference.FullName, False))
                        End If
                        SetPropertyValue(openResult.doc, "Revision Number", val, False, True)
                        If openResult.exists = False Then
                            openResult.doc.Save()
                            openResult.doc.Close(True)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show("Sync revision error: " & ex.Message, "Sync revision error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the Name of occurrences that reference Inventor files and, by default, descends into
    ''' their sub-occurrences. Suppressed occurrences and those with a missing reference are
    ''' skipped, and their children are not visited either.
    ''' </summary>
    Public Sub ResetAssemblyOccurenceNames(occurences As ComponentOccurrences, Optional recurse As Boolean = True)
        For Each occurence As ComponentOccurrence In occurences
            If occurence.ReferencedDocumentDescriptor Is Nothing = False AndAlso (occurence.Suppressed = False And occurence.ReferencedDocumentDescriptor.ReferenceMissing = False) Then
                Dim fullname = occurence.ReferencedDocumentDescriptor.ReferencedFileDescriptor.FullFileName
                If IsInventorFile(fullname) = True Then
                    ' Assigns an empty string. References that IsInventorFile rejects keep their
                    ' names, but their sub-occurrences are still visited when recurse is True.
                    occurence.Name = ""
                End If
                If recurse = True Then
                    ResetAssemblyOccurenceNames(occurence.SubOccurrences, True)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Casts the document to AssemblyDocument, so any other document type throws
    ''' InvalidCastException.
    ''' </summary>
    Public Sub ResetAssemblyOccurenceNames(doc As Global.Inventor.Document, recurse As Boolean)
        ResetAssemblyOccurenceNames(CType(doc, AssemblyDocument).ComponentDefinition.Occurrences, recurse)
    End Sub

    ''' <summary>
    ''' Tries newName first and, after each rejection, the base name with ":1", ":2" and so on; for
    ''' example, if "Bracket" is refused, "Bracket:1" is tried next. The last name tried is ":999".
    ''' If that also fails, the loop ends and the occurrence keeps its old name without any error.
    ''' </summary>
    Private Sub SetAssemblyOccurenceName(occurence As ComponentOccurrence, newName As String)
        Dim name As String = newName
        For suffix As Integer = 1 To 1000
            Try
                occurence.Name = newName
                Exit For
            Catch ex As Exception
                newName = name & ":" & suffix.ToString
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Derives cut length, cut starts, bend lines, thickness and cut time from the flat pattern's
    ''' top face. It returns Nothing unless the document's SubType equals the GUID that
    ''' IsSheetMetalPart also tests and a flat pattern exists.
    ''' </summary>
    Public Function GetCutData(doc As Global.Inventor.Document, cutSpeeds As List(Of CutSpeed)) As Zalnomex.Common.Inventor.Models.DocumentData.SheetMetalCutData
        If doc.SubType <> "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}" Then
            Return Nothing
        Else
            Dim docT As Global.Inventor.PartDocument = CType(doc, Global.Inventor.PartDocument)
            Dim smCompDef As Global.Inventor.SheetMetalComponentDefinition = docT.ComponentDefinition
            If smCompDef.FlatPattern Is Nothing Then
                Return Nothing
            End If
            Dim topFace As Global.Inventor.Face = smCompDef.FlatPattern.TopFace
            Dim oUOM As UnitsOfMeasure = docT.UnitsOfMeasure
            'exclude holes
            Dim eLoop As EdgeLoop
            ' Walks the first outer loop of the top face, adding each edge's length between its
            ' parameter extents; Exit For stops after that one loop.
            Dim totalInnerLength As Double = 0.0#
            For Each eLoop In topFace.EdgeLoops
                If eLoop.IsOuterEdgeLoop Then
                    Dim edge As Global.Inventor.Edge
                    For Each edge In eLoop.Edges
                        Dim length As Double
                        Dim minParam As Double
                        Dim maxParam As Double
                        edge.Evaluator.GetParamExtents(minParam, maxParam)
                        edge.Evaluator.GetLengthAtParam(minParam, maxParam, length)
                        totalInnerLength += length
                    Next edge
                    Exit For
                End If
            Next eLoop
            Dim tlV As Double = totalInnerLength
            ' CutStarts is the total number of edge loops on the top face, one per closed contour,
            ' so an outer outline with two holes gives 3.
            Dim count As Integer = topFace.EdgeLoops.Count
            Dim totalInnerArea As Double = 0.0#

            ' Every loop that is not outer adds its own perimeter to totalInnerArea, so that
            ' variable holds a length. totalInnerLength is reset for each loop so that loops are
            ' measured separately.
            For Each eLoop In topFace.EdgeLoops
                totalInnerLength = 0.0#
                If eLoop.IsOuterEdgeLoop = False Then
                    Dim edge As Global.Inventor.Edge
                    For Each edge In eLoop.Edges
                        Dim length As Double
                        Dim minParam As Double
                        Dim maxParam As Double
                        edge.Evaluator.GetParamExtents(minParam, maxParam)
                        edge.Evaluator.GetLengthAtParam(minParam, maxParam, length)
                        totalInnerLength += length
                    Next edge
                    totalInnerArea += totalInnerLength
                    Dim totalInnerLengthV As String = oUOM.GetStringFromValue(totalInnerLength, UnitsTypeEnum.kDefaultDisplayLengthUnits)
                End If

            Next eLoop
            ' The cut path is the outer perimeter plus all inner perimeters, in the API's internal
            ' centimetres; multiplying by ten gives millimetres. Example: 40 cm outer plus two
            ' holes of 3.14 cm gives 46.28, then 462.8 mm, and CutLength becomes 463 after CInt.
            tlV = tlV + totalInnerArea
            Dim cutTotalValue As Double = tlV
            cutTotalValue *= 10
            cutTotalValue = System.Math.Round(cutTotalValue, 1)
            Dim bendCount As String = ""
            Dim thicknessExpressionValue As String = ""
            Dim sheetThickness As Double
            If docT.SubType = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}" Then
                Try
                    Dim smDef As SheetMetalComponentDefinition = CType(docT.ComponentDefinition, SheetMetalComponentDefinition)
                    thicknessExpressionValue = smDef.Thickness.Expression
                    sheetThickness = CDbl(smDef.Thickness.Value)
                    ' Bend lines are half the count of flat bend results; for example, 8 results
                    ' give "4". A failure here leaves any value not yet assigned at its empty or
                    ' zero default.
                    bendCount = (smDef.FlatPattern.FlatBendResults.Count / 2).ToString
                Catch ex As Exception
                End Try
            End If
            Dim _ReturnValue = New Zalnomex.Common.Inventor.Models.DocumentData.SheetMetalCutData
            ' The checks below turn numbers into text, so cutTotalValue and count are stored for
            ' any value. Only bendCount can be skipped, when it stayed empty.
            If String.IsNullOrWhiteSpace(bendCount) = False Then _ReturnValue.BendLines = CInt(bendCount)
            If String.IsNullOrWhiteSpace(cutTotalValue) = False Then _ReturnValue.CutLength = CInt(cutTotalValue)
            If String.IsNullOrWhiteSpace(count) = False Then _ReturnValue.CutStarts = count
            If String.IsNullOrWhiteSpace(thicknessExpressionValue) = False Then
                Dim column3 As String = String.Empty
                ' Keeps the leading run of digits and commas from the thickness expression and
                ' stops at the first other character: "2,5 mm" gives "2,5" and "3 mm" gives "3".
                ' That prefix is parsed with the current culture. When it is not numeric, the
                ' parameter's evaluated Value is used instead.
                For Each c As Char In thicknessExpressionValue
                    If IsNumeric(c) = False AndAlso c <> "," Then
                        Exit For
                    Else
                        column3 &= c
                    End If
                Next
                If String.IsNullOrWhiteSpace(column3) = False AndAlso IsNumeric(column3) Then
                    _ReturnValue.Thickness = Double.Parse(column3)
                Else
                    _ReturnValue.Thickness = sheetThickness
                End If

            End If

            If cutSpeeds IsNot Nothing AndAlso cutSpeeds.Any Then
                ' The cut speed is the first entry whose Thickness equals the computed thickness
                ' exactly. Cut time is CutLength divided by MmPerMin, rounded to two decimals, so
                ' 463 at 1000 gives 0.46. No list, an empty list or no exact match gives 0.
                Dim speed = cutSpeeds.FirstOrDefault(Function(cutSpeed) cutSpeed.Thickness = _ReturnValue.Thickness)
                If speed IsNot Nothing Then
                    _ReturnValue.CutTime = Math.Round(CDbl(_ReturnValue.CutLength) / speed.MmPerMin, 2)
                Else
                    _ReturnValue.CutTime = 0
                End If
            Else
                _ReturnValue.CutTime = 0
            End If

            Return _ReturnValue

        End If

    End Function

    ''' <summary>
    ''' Checks a part file through Apprentice. Only names ending in IPT are opened. The value at
    ''' property id 31 of "Design Tracking Properties" is compared with the same subtype GUID that
    ''' GetCutData uses, and any error, from opening to reading, returns False. The inner Finally
    ''' closes the document and the component.
    ''' </summary>
    Public Function IsSheetMetalPart(fileFullName As String) As Boolean
        Try
            If fileFullName.ToUpper.EndsWith("IPT") Then
                Dim oAscCompDoc = New ApprenticeServerComponentClass()
                Dim oAscDocument = oAscCompDoc.Open(fileFullName)
                Try
                    Dim returnValue As Boolean = oAscDocument.PropertySets.Item("Design Tracking Properties").ItemByPropId(31).Value = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"
                    Return returnValue
                Finally
                    oAscDocument.Close()
                    oAscCompDoc.Close()
                End Try
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Compares the open document's SubType with the same GUID, without reading the file.
    ''' </summary>
    Public Function IsSheetMetalPart(document As Document) As Boolean
        Return document.SubType = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"
    End Function

    ''' <summary>
    ''' True when the part contains at least one derived part component.
    ''' </summary>
    Public Function IsDerived(document As PartDocument) As Boolean
        Return document.ComponentDefinition.ReferenceComponents.DerivedPartComponents.Count > 0
    End Function


    ''' <summary>
    ''' Saves only when the document was last saved by a different major release than the running
    ''' application, or when forceSave is set. iLogic removal and the thumbnail option happen only
    ''' on that save path, while purgeOldVersion acts whether or not a save happened.
    ''' </summary>
    Public Sub RemoveiLogicAndSave(app As Global.Inventor.Application, doc As Global.Inventor.Document, purgeOldVersion As Boolean, zoom As Boolean, removeiLogic As Boolean, forceSave As Boolean)

        If doc.SoftwareVersionSaved.Major <> app.SoftwareVersion.Major OrElse forceSave Then
            If removeiLogic Then
                Dim addIn As ApplicationAddIn = Nothing
                ' Searches the app argument's add-ins instead of using the cached iLogicAddIn. It
                ' stops at the first display name containing "iLogic" and activates that add-in if
                ' needed.
                For Each _addin As ApplicationAddIn In app.ApplicationAddIns
                    If _addin.DisplayName.Contains("iLogic") Then
                        If _addin.Activated = False Then
                            _addin.Activate()
                        End If
                        addIn = _addin
                        Exit For
                    End If
                Next

                ' If no add-in was found, addIn stays Nothing and the call throws inside this Try.
                ' Rule removal is then skipped with only a debug message, and the save still goes
                ' ahead.
                Try
                    addIn.Automation.DeleteAllRules(doc)
                Catch ex As Exception
                    Debug.Print(ex.Message)
                End Try
            End If
            If zoom Then
                ' Asks Inventor to capture the active component's isometric view as the thumbnail
                ' when the document is saved.
                doc.SetThumbnailSaveOption(ThumbnailSaveOptionEnum.kActiveComponentIsoViewOnSave, "")
            End If
            doc.Save()
        End If
        If purgeOldVersion Then
            PurgeOldVersions(doc.FullFileName)
        End If

    End Sub

    ''' <summary>
    ''' Deletes every top-level file in the OldVersions folder beside the given file through
    ''' FileService, then deletes the folder recursively, including any subfolders. When the folder
    ''' is missing, nothing happens.
    ''' </summary>
    Public Sub PurgeOldVersions(fileFullName As String)
        Dim oldVersionsDir = System.IO.Path.GetDirectoryName(fileFullName) & "\" & "OldVersions"
        If Directory.Exists(oldVersionsDir) Then
            Dim files As List(Of String) = Directory.GetFiles(oldVersionsDir, "*", SearchOption.TopDirectoryOnly).ToList
            files.ForEach(Sub(f)
                              FileService.DeleteFile(f)
                          End Sub)
            Directory.Delete(oldVersionsDir, True)
        End If
    End Sub

    ''' <summary>
    ''' Attaches to a running Inventor through the running object table. If none is registered, it
    ''' starts one from the ProgID, lets pending events run and makes it visible. A failed start
    ''' returns Nothing, or throws when raiseErr is True.
    ''' </summary>
    Public Shared Function StartInventor(Optional raiseErr As Boolean = False, Optional silentOperation As Boolean = False, Optional moveToUpperLeftCorner As Boolean = True) As Global.Inventor.Application
        Dim InventorApp As Global.Inventor.Application = Nothing
        Try
            Try
                InventorApp = Marshal.GetActiveObject("Inventor.Application")
            Catch ex As Exception
                InventorApp = Activator.CreateInstance(Type.GetTypeFromProgID("Inventor.Application"))
                ProcessService.ProcessEvents(2)
                InventorApp.Visible = True
            End Try
        Catch ex As Exception
            If InventorApp Is Nothing Then
                If raiseErr Then Throw New System.Exception("Failed start inventor: " & ex.Message)
            End If
        End Try
        If InventorApp Is Nothing Then Return Nothing
        ' Reached only with an instance; SilentOperation is applied to attached and newly started
        ' instances alike.
        InventorApp.SilentOperation = silentOperation
        If moveToUpperLeftCorner Then
            ' Sizes the window to a third of the primary screen's width and half its height; for
            ' example, 1920×1080 gives 640×540.
            InventorApp.Width = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 3)
            InventorApp.Height = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 2)
        End If
        Return InventorApp
    End Function

    ''' <summary>
    ''' Copies properties between a drawing and the model of the first view on its first sheet, one
    ''' scheme at a time. ModelToDrawing schemes read From on the model and write To on the drawing,
    ''' and every other type runs the other way. A missing value is written as an empty string, and
    ''' creation and overwriting follow each scheme's flags.
    ''' </summary>
    Public Sub SynchronizeModelDrawingProperties(doc As DrawingDocument, syncSchemes As IEnumerable(Of PropertySyncScheme))
        Try
            ' Returns quietly for documents that are not drawings and for drawings whose first
            ' sheet has no views.
            If doc.DocumentType <> DocumentTypeEnum.kDrawingDocumentObject Then Exit Sub
            If doc.Sheets.Item(1).DrawingViews.Count <= 0 Then Exit Sub
            Dim drawingData = New Zalnomex.Common.Inventor.Models.DocumentData.DocumentData(doc, Nothing, False, False, True, False, False, False, False)
            Dim modelFullFileName = drawingData.Assets.Sheets.First().View1Reference.FullName
            ' A model path that no longer exists on disk throws, and the Catch below rethrows
            ' every exception unchanged.
            If System.IO.File.Exists(modelFullFileName) = False Then
                Throw New Exception("Model file missing, failed sync with drawing: " & modelFullFileName)
            Else
                Dim modelDoc As (exists As Boolean, doc As Document) = IsOpen(modelFullFileName)
                If modelDoc.exists = False Then
                    modelDoc.doc = If(InventorApplication Is Nothing, InventorServer.Documents.Open(modelFullFileName, False), InventorApplication.Documents.Open(modelFullFileName, False))
                End If
                For Each scheme As PropertySyncScheme In syncSchemes
                    If scheme.Type = PropertySyncType.ModelToDrawing Then
                        Dim val = GetPropertyValue(modelDoc.doc, scheme.From)
                        If val Is Nothing Then val = String.Empty
                        SetPropertyValue(doc, scheme.To, val, scheme.CreateIfMissing, scheme.OverWriteCurrentValue)

                    Else
                        Dim val = GetPropertyValue(doc, scheme.From)
                        If val Is Nothing Then val = String.Empty
                        SetPropertyValue(modelDoc.doc, scheme.To, val, scheme.CreateIfMissing, scheme.OverWriteCurrentValue)

                    End If
                Next
                ' Only a model opened here is saved and closed. One the user already had open
                ' keeps its changes unsaved.
                If modelDoc.exists = False Then
                    modelDoc.doc.Save()
                    modelDoc.doc.Close()
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Flattens the assembly tree into a depth-first list in which each occurrence comes before its
    ''' sub-occurrences.
    ''' </summary>
    Public Function GetAssemblyOccurences(doc As Global.Inventor.AssemblyDocument) As List(Of Global.Inventor.ComponentOccurrence)
        Return CType(GetAssemblyOccurences(doc.ComponentDefinition.Occurrences), List(Of Global.Inventor.ComponentOccurrence))
    End Function

    ''' <summary>
    ''' Recursive worker that shares one list through ByRef; the first call creates it. Virtual
    ''' components, suppressed occurrences and those with a missing reference are skipped together
    ''' with their children. Part and assembly references are added, and any occurrence with
    ''' sub-occurrences is descended into.
    ''' </summary>
    Private Function GetAssemblyOccurences(componentOccurrences As Global.Inventor.ComponentOccurrences, Optional ByRef occurences As List(Of Global.Inventor.ComponentOccurrence) = Nothing) As List(Of Global.Inventor.ComponentOccurrence)
        Try
            If occurences Is Nothing Then occurences = New List(Of Global.Inventor.ComponentOccurrence)

            For Each componentOccurence As Global.Inventor.ComponentOccurrence In componentOccurrences
                Dim isVirtualComponent = False
                ' If reading Definition throws, isVirtualComponent stays False, so that occurrence
                ' is still considered.
                Try
                    If TypeOf componentOccurence.Definition Is Global.Inventor.VirtualComponentDefinition Then
                        isVirtualComponent = True
                    End If
                Catch ex As Exception

                End Try
                If isVirtualComponent = False Then
                    If componentOccurence.ReferencedDocumentDescriptor Is Nothing = False AndAlso (componentOccurence.Suppressed = False And componentOccurence.ReferencedDocumentDescriptor.ReferenceMissing = False) Then
                        Select Case componentOccurence.ReferencedDocumentDescriptor.ReferencedDocumentType
                            Case Global.Inventor.DocumentTypeEnum.kPartDocumentObject
                                occurences.Add(componentOccurence)
                            Case Global.Inventor.DocumentTypeEnum.kAssemblyDocumentObject
                                occurences.Add(componentOccurence)
                        End Select
                        If componentOccurence.SubOccurrences Is Nothing = False AndAlso componentOccurence.SubOccurrences.Count > 0 Then
                            GetAssemblyOccurences(componentOccurence.SubOccurrences, occurences)
                        End If
                    End If
                End If
            Next
            Return occurences
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function GetFirstViewFileInformation(sheet As Global.Inventor.Sheet) As DrawingFirstViewFileInformation
        Return New DrawingFirstViewFileInformation(sheet)
    End Function

    ''' <summary>
    ''' Finds the first text box in the title block definition's sketch whose prompt, as extracted
    ''' by GetPromptField, equals propertyField exactly, case included. It returns that box's result
    ''' text on this title block, or Nothing when no prompt matches.
    ''' </summary>
    Public Function GetPromptedTextValue(oTitleBlock As Global.Inventor.TitleBlock, propertyField As String) As String
        Dim _ReturnValue As String = Nothing
        For Each textBox As Global.Inventor.TextBox In oTitleBlock.Definition.Sketch.TextBoxes
            If GetPromptField(textBox.FormattedText) = propertyField Then
                _ReturnValue = oTitleBlock.GetResultText(textBox)
                Exit For
            End If
        Next
        Return _ReturnValue
    End Function

    ''' <summary>
    ''' Same lookup as the title block overload, against a border's definition sketch.
    ''' </summary>
    Public Function GetPromptedTextValue(oBorder As Global.Inventor.Border, propertyField As String) As String
        Dim _ReturnValue As String = Nothing
        For Each textBox As Global.Inventor.TextBox In oBorder.Definition.Sketch.TextBoxes
            If GetPromptField(textBox.FormattedText) = propertyField Then
                _ReturnValue = oBorder.GetResultText(textBox)
                Exit For
            End If
        Next
        Return _ReturnValue
    End Function

    ''' <summary>
    ''' Same lookup, against a sketched symbol's definition sketch.
    ''' </summary>
    Public Function GetPromptedTextValue(oSs As Global.Inventor.SketchedSymbol, propertyField As String) As String
        Dim _ReturnValue As String = Nothing
        For Each textBox As Global.Inventor.TextBox In oSs.Definition.Sketch.TextBoxes
            If GetPromptField(textBox.FormattedText) = propertyField Then
                _ReturnValue = oSs.GetResultText(textBox)
                Exit For
            End If
        Next
        Return _ReturnValue
    End Function

    ''' <summary>
    ''' Writes val as the prompted result of the first matching text box and returns True. False
    ''' means no prompt with that text exists, and nothing was changed.
    ''' </summary>
    Public Function SetPromptedTextValue(oTitleBlock As Global.Inventor.TitleBlock, propertyField As String, val As String) As Boolean
        For Each textBox As Global.Inventor.TextBox In oTitleBlock.Definition.Sketch.TextBoxes
            If GetPromptField(textBox.FormattedText) = propertyField Then
                oTitleBlock.SetPromptResultText(textBox, val)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Extracts a prompt from formatted text. Text not starting with "&lt;Prompt" yields "".
    ''' Otherwise the result is the text between the first "&gt;" and the next "&lt;", with &amp;lt;
    ''' and &amp;gt; unescaped; for example, "&lt;Prompt&gt;A &amp;lt; B&lt;/Prompt&gt;" gives "A
    ''' &lt; B".
    ''' </summary>
    Public Function GetPromptField(formattedText As String) As String
        ' Any runtime error jumps to L0 and returns "". One example is having no "<" after the
        ' first ">", which passes -1 to Left.
        On Error GoTo L0
        If Left(formattedText, 7) <> "<Prompt" Then
            Return ""
        Else
            Dim value As String = Right(formattedText, Len(formattedText) - InStr(formattedText, ">"))
            value = Left(value, InStr(value, "<") - 1)
            value = Replace(value, "&lt;", "<")
            value = Replace(value, "&gt;", ">")
            Return value
        End If
L0:
        Return ""
    End Function

    ''' <summary>
    ''' Removes whole categories of drawing content by EntityType. The symbol, border and title
    ''' cases cast doc to DrawingDocument. conds is read only in the Ole case, which calls Count on
    ''' it, so it must be supplied whenever Ole is requested.
    ''' </summary>
    Public Sub DeleteEntities(doc As Global.Inventor.Document, sheet As Global.Inventor.Sheet, entTypes As IEnumerable(Of EntityType), Optional conds As IEnumerable(Of DeleteOle) = Nothing)
        For Each entType In entTypes
            Select Case entType
                Case EntityType.SketchedSymbol
                    ' Each definition deletion is attempted separately, and failures are ignored.
                    For Each sketchedSymbolDefinition As SketchedSymbolDefinition In CType(doc, Global.Inventor.DrawingDocument).SketchedSymbolDefinitions
                        Try
                            sketchedSymbolDefinition.Delete()
                        Catch ex As Exception
                        End Try
                    Next
                Case EntityType.Border
                    ' The sheet's border instance is deleted first, outside any Try, and then
                    ' deletion of every border definition in the document is attempted.
                    If sheet.Border Is Nothing = False Then
                        sheet.Border.Delete()
                    End If
                    For Each borderDefinition As BorderDefinition In CType(doc, Global.Inventor.DrawingDocument).BorderDefinitions
                        Try
                            borderDefinition.Delete()
                        Catch ex As Exception
                        End Try
                    Next
                Case EntityType.Title
                    If sheet.TitleBlock Is Nothing = False Then
                        sheet.TitleBlock.Delete()
                    End If
                    For Each titleBlockDefinition As TitleBlockDefinition In CType(doc, Global.Inventor.DrawingDocument).TitleBlockDefinitions
                        ' Deletion is attempted for every title block definition except the one
                        ' named exactly "ISO", which is kept.
                        If titleBlockDefinition.Name <> "ISO" Then
                            Try
                                titleBlockDefinition.Delete()
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                Case EntityType.Ole
                    ' Each OLE reference is handled in two phases. If any condition has
                    ' OnlyIfMissing False, the reference is deleted whatever its name. Otherwise
                    ' it is deleted when its file name ends with a condition's Name, ignoring
                    ' case, and that file does not exist on disk; for example, {Name "logo.bmp",
                    ' OnlyIfMissing True} removes "C:\x\logo.bmp" only when that file is absent.
                    If conds.Count > 0 Then
                        For Each referencedOLEFileDescriptor As ReferencedOLEFileDescriptor In doc.ReferencedOLEFileDescriptors
                            Dim deleted As Boolean = False
                            For Each cond In conds
                                If cond.OnlyIfMissing = False Then
                                    Try
                                        referencedOLEFileDescriptor.Delete()
                                    Catch ex As Exception
                                    End Try
                                    deleted = True
                                    Exit For
                                End If
                            Next
                            If deleted = False AndAlso referencedOLEFileDescriptor.FullFileName IsNot Nothing Then
                                Dim fName = referencedOLEFileDescriptor.FullFileName
                                For Each c In conds
                                    If fName.ToUpper.EndsWith(c.Name.ToUpper) Then
                                        If c.OnlyIfMissing = False OrElse System.IO.File.Exists(fName) = False Then
                                            referencedOLEFileDescriptor.Delete()
                                            Exit For
                                        End If
                                    End If
                                Next

                            End If

                        Next
                    End If

                Case EntityType.IlogicCode
                    Try
                        ' Uses the cached iLogicAddIn property. If no add-in was found or the call
                        ' fails, the error is swallowed and the rules stay in place.
                        iLogicAddIn.Automation.DeleteAllRules(doc)
                    Catch ex As Exception

                    End Try

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Shows an error box and returns if the source file is missing. Otherwise it opens the source
    ''' invisibly, copies the requested definitions into targetDrawing and, when closeSource is set,
    ''' closes the source without saving.
    ''' </summary>
    Public Sub ImportEntities(targetDrawing As Global.Inventor.DrawingDocument, sourceDrawingFullName As String, entTypes As IEnumerable(Of EntityType), Optional closeSource As Boolean = True)
        If System.IO.File.Exists(sourceDrawingFullName) = False Then
            System.Windows.MessageBox.Show("File missing: " & sourceDrawingFullName, "File missing", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
        Dim sourceDrawing As Global.Inventor.DrawingDocument = If(InventorApplication Is Nothing, InventorServer.Documents.Open(sourceDrawingFullName, False), InventorApplication.Documents.Open(sourceDrawingFullName, False))
        ImportEntities(targetDrawing, sourceDrawing, entTypes)
        If closeSource Then
            sourceDrawing.Close(True)
        End If

    End Sub

    ''' <summary>
    ''' Copies definitions from sourceDrawing into targetDrawing, passing True to CopyTo so that
    ''' same-named definitions are replaced. Borders named "Default Border" are not copied; all
    ''' title blocks and sketched symbols are; other entity types are ignored.
    ''' </summary>
    Public Sub ImportEntities(targetDrawing As Global.Inventor.DrawingDocument, sourceDrawing As Global.Inventor.DrawingDocument, entTypes As IEnumerable(Of EntityType))

        For Each entType In entTypes
            Select Case entType
                Case EntityType.Border
                    For Each borderDefinition As BorderDefinition In sourceDrawing.BorderDefinitions
                        If borderDefinition.Name <> "Default Border" Then
                            borderDefinition.CopyTo(targetDrawing, True)
                        End If
                    Next
                Case EntityType.Title
                    For Each titleBlockDefinition As TitleBlockDefinition In sourceDrawing.TitleBlockDefinitions
                        titleBlockDefinition.CopyTo(targetDrawing, True)
                    Next
                Case EntityType.SketchedSymbol
                    For Each sketchedSymbolDefinition As SketchedSymbolDefinition In sourceDrawing.SketchedSymbolDefinitions
                        sketchedSymbolDefinition.CopyTo(targetDrawing, True)
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Replaces the sheet's title block using the first condition that applies, then returns. A
    ''' condition applies when From is empty or matches the current title block name ignoring case,
    ''' and when overwriting is allowed, the sheet has no title block, or the current one differs
    ''' from To.
    ''' </summary>
    Public Sub ChangeTitle(doc As Global.Inventor.DrawingDocument, sheet As Global.Inventor.Sheet, conds As IEnumerable(Of ChangeTitle))
        For Each cond In conds
            ' A non-empty From on a sheet without a title block skips the condition.
            If cond.From = String.Empty OrElse sheet.TitleBlock Is Nothing = False Then
                If cond.From = String.Empty OrElse sheet.TitleBlock Is Nothing OrElse cond.From.ToUpper = sheet.TitleBlock.Name.ToUpper Then
                    ' Example: From "", To "A3", current "a3", OverWriteExisting False. The names
                    ' match ignoring case, so nothing changes and the next condition is tried.
                    If cond.OverWriteExisting OrElse sheet.TitleBlock Is Nothing OrElse cond.To.ToUpper <> sheet.TitleBlock.Name.ToUpper Then
                        Try
                            If sheet.TitleBlock Is Nothing = False Then
                                sheet.TitleBlock.Delete()
                            End If
                            ' The old title block is deleted before the lookup. If no definition
                            ' matches To, the sheet is left without a title block, and the caller
                            ' receives "Change titleblock exception: titleblock not found in
                            ' current drawing/template".
                            For Each oTb As TitleBlockDefinition In doc.TitleBlockDefinitions
                                If oTb.Name.ToUpper = cond.To.ToUpper Then
                                    Dim oNewTb As TitleBlockDefinition = doc.TitleBlockDefinitions(oTb.Name)
                                    sheet.AddTitleBlock(oNewTb)
                                    Exit Sub
                                End If
                            Next
                            Throw New Exception("titleblock not found in current drawing/template")
                        Catch ex As Exception
                            Throw New Exception("Change titleblock exception: " & ex.Message)
                        End Try
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Border counterpart of ChangeTitle, with two extra filters: SheetSize and SheetOrientation
    ''' left at their default value match any sheet; otherwise each must equal the sheet's value.
    ''' The first condition that applies replaces the border and ends the method, and lookup or add
    ''' failures are wrapped as "Change border exception".
    ''' </summary>
    Public Sub ChangeBorder(doc As Global.Inventor.DrawingDocument, sheet As Global.Inventor.Sheet, conds As IEnumerable(Of ChangeBorder))
        For Each cond As ChangeBorder In conds
            If cond.From = String.Empty OrElse sheet.Border Is Nothing = False Then
                If cond.From = String.Empty OrElse cond.From.ToUpper = sheet.Border.Name.ToUpper Then
                    If sheet.Border Is Nothing OrElse cond.OverWriteExisting OrElse cond.To.ToUpper <> sheet.Border.Name.ToUpper Then
                        If cond.SheetSize = Nothing OrElse sheet.Size = cond.SheetSize Then
                            If cond.SheetOrientation = Nothing OrElse sheet.Orientation = cond.SheetOrientation Then
                                Try
                                    If sheet.Border Is Nothing = False Then sheet.Border.Delete()
                                    ' The definition is fetched through Item(cond.To), not through
                                    ' the case-insensitive loop that ChangeTitle uses.
                                    sheet.AddBorder(doc.BorderDefinitions.Item(cond.To))
                                    Exit Sub
                                Catch ex As Exception
                                    Throw New Exception("Change border exception: " & ex.Message)
                                End Try
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Changes the style of the sheet's first parts list only. A condition applies when From is
    ''' empty or equals that list's style name exactly, case included. The first applying condition
    ''' sets the style named To and returns, or throws when no such style exists. With an empty From
    ''' and no parts list, Item(1) throws and is reported as a ChangePartsList exception.
    ''' </summary>
    Public Sub ChangePartsList(doc As Global.Inventor.DrawingDocument, sheet As Global.Inventor.Sheet, conds As IEnumerable(Of ChangePartsList))
        For Each cond As ChangePartsList In conds
            If cond.From = String.Empty OrElse (sheet.PartsLists.Count <> 0 AndAlso sheet.PartsLists.Item(1).Style.Name = cond.From) Then
                Try
                    For Each style As PartsListStyle In doc.StylesManager.PartsListStyles
                        If style.Name = cond.To Then
                            sheet.PartsLists.Item(1).Style = style
                            Exit Sub
                        End If
                    Next
                    Throw New Exception("Change PartsList ToPartsListName not found in current drawing")
                Catch ex As Exception
                    Throw New Exception("ChangePartsList exception: " & ex.Message)
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks up the library asset by exact display name and applies it to the part itself. First
    ''' throws InvalidOperationException when no asset has that name.
    ''' </summary>
    Public Sub SetMaterial(document As PartDocument, materialAssetName As String)
        SetMaterial(document, Nothing, MaterialAssets.First(Function(x) x.DisplayName = materialAssetName))
    End Sub

    ''' <summary>
    ''' With an occurrence, only virtual components are handled: the asset is copied into the owning
    ''' assembly if absent, and the material of that name is assigned; other occurrences are left
    ''' unchanged. Without an occurrence, the asset is ensured in the part and made its active
    ''' material.
    ''' </summary>
    Public Sub SetMaterial(document As PartDocument, componentOccurence As ComponentOccurrence, materialAsset As Asset)
        If componentOccurence IsNot Nothing Then
            If TypeOf componentOccurence.Definition Is VirtualComponentDefinition Then
                Dim doc = CType(componentOccurence.Definition.Document, AssemblyDocument)
                Dim newAsset As Asset
                ' Presence is checked by display name among the document's material assets. CopyTo
                ' with True replaces a same-named asset, and an existing asset is fetched from
                ' Assets by that name.
                If doc.MaterialAssets.OfType(Of Asset).Any(Function(a) a.DisplayName = materialAsset.DisplayName) = False Then
                    newAsset = materialAsset.CopyTo(doc, True)
                Else
                    newAsset = doc.Assets.Item(materialAsset.DisplayName)
                End If
                CType(componentOccurence.Definition, VirtualComponentDefinition).Material = doc.Materials.Item(newAsset.DisplayName)
            End If
        Else
            Dim newAsset As Asset
            If document.MaterialAssets.OfType(Of Asset).Any(Function(a) a.DisplayName = materialAsset.DisplayName) = False Then
                newAsset = materialAsset.CopyTo(document, True)
            Else
                newAsset = document.Assets.Item(materialAsset.DisplayName)
            End If
            document.ActiveMaterial = newAsset
        End If
    End Sub

    Private Property _materialAssets As IEnumerable(Of Asset)

    ''' <summary>
    ''' Snapshot of the active material library, sorted by display name, built when IsNullOrEmpty
    ''' holds for the cache and reused afterwards. Because the empty sequence is assigned before the
    ''' read, a failed read leaves the cache empty and the next access tries again. Needs
    ''' InventorApplication.
    ''' </summary>
    Public ReadOnly Property MaterialAssets As IEnumerable(Of Asset)
        Get
            If _materialAssets.IsNullOrEmpty Then
                _materialAssets = Enumerable.Empty(Of Asset)
                Dim assets As New List(Of Asset)
                For Each asset As Asset In InventorApplication.ActiveMaterialLibrary.MaterialAssets
                    assets.Add(asset)
                Next
                _materialAssets = assets.OrderBy(Function(x) x.DisplayName).ToArray()
            End If
            Return _materialAssets
        End Get
    End Property

    ''' <summary>
    ''' Appearance counterpart of the name-based SetMaterial; First throws in the same way for an
    ''' unknown name.
    ''' </summary>
    Public Sub SetAppearance(document As PartDocument, appearanceAssetName As String)
        SetAppearance(document, AppearanceAssets.First(Function(x) x.DisplayName = appearanceAssetName))
    End Sub

    ''' <summary>
    ''' Copies the asset into the part when no appearance asset there has that display name, then
    ''' makes it the part's active appearance.
    ''' </summary>
    Public Sub SetAppearance(document As PartDocument, appearanceAsset As Asset)
        Dim newAsset As Asset
        If document.AppearanceAssets.OfType(Of Asset).Any(Function(a) a.DisplayName = appearanceAsset.DisplayName) = False Then
            newAsset = appearanceAsset.CopyTo(document, True)
        Else
            newAsset = document.Assets.Item(appearanceAsset.DisplayName)
        End If
        document.ActiveAppearance = newAsset
    End Sub

    Private Property _appearanceAssets As IEnumerable(Of Asset)

    ''' <summary>
    ''' Sorted, lazily loaded snapshot of the active appearance library, with the same caching and
    ''' retry behaviour as MaterialAssets.
    ''' </summary>
    Public ReadOnly Property AppearanceAssets As IEnumerable(Of Asset)
        Get
            If _appearanceAssets.IsNullOrEmpty Then
                _appearanceAssets = Enumerable.Empty(Of Asset)
                Dim assets As New List(Of Asset)
                For Each asset As Asset In InventorApplication.ActiveAppearanceLibrary.AppearanceAssets
                    assets.Add(asset)
                Next
                _appearanceAssets = assets.OrderBy(Function(x) x.DisplayName).ToArray()
            End If
            Return _appearanceAssets
        End Get
    End Property


    ''' <summary>
    ''' Reaches the Vault connection held by the Vault add-in through reflection. It returns Nothing
    ''' when the executable's folder is unknown, when the add-in assembly is absent (after a message
    ''' box), or when nobody is signed in and logIn is False. Exceptions are rethrown unchanged. The
    ''' function has no declared return type, so the result is an Object.
    ''' </summary>
    Public Function GetVaultConnection(application As Global.Inventor.Application, Optional logIn As Boolean = False)
        Try
            ' The add-in assembly is looked for in the folder of the current process's main
            ' module.
            Dim appPath = System.IO.Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName)
            If appPath Is Nothing Then
                Return Nothing
            Else
                Dim dllPath = System.IO.Path.Combine(appPath, "Connectivity.InventorAddin.EdmAddin.dll")
                If System.IO.File.Exists(dllPath) = False Then
                    System.Windows.MessageBox.Show("Vault EdmAddin not installed!", "Vault LogIn Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return Nothing
                Else
                    Dim edmAddinAsm As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(dllPath)
                    Dim services = edmAddinAsm.GetTypes()
                    ' Takes the first type whose name contains "EdmSecurity" and reads its public
                    ' static Instance property. First throws if no such type exists.
                    Dim securityServiceType As Type = services.First(Function(c) c.Name.Contains("EdmSecurity"))
                    Dim securityServiceInstance As Object = securityServiceType.GetProperty("Instance", BindingFlags.Static Or BindingFlags.Public).GetValue(Nothing, Nothing)

                    ' IsSignedIn is invoked without arguments, and a Nothing result counts as not
                    ' signed in.
                    Dim isSignedIn = securityServiceInstance.GetType().GetMethod("IsSignedIn").Invoke(securityServiceInstance, Nothing)
                    If isSignedIn Is Nothing OrElse Not Convert.ToBoolean(isSignedIn) Then
                        ' With logIn, the login command is executed and the code reads
                        ' VaultConnection straight away. The returned value therefore reflects
                        ' whatever state the add-in has once Execute returns.
                        If logIn Then
                            Dim intellisenseErrorFix1 = application.CommandManager.ControlDefinitions
                            Dim intellisenseErrorFix2 = intellisenseErrorFix1("LoginCmdIntName")
                            intellisenseErrorFix2.Execute()
                        Else
                            Return Nothing
                        End If
                    End If
                    Return securityServiceInstance.GetType().GetProperty("VaultConnection", BindingFlags.Instance Or BindingFlags.Public).GetValue(securityServiceInstance, Nothing)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies each print setting from the configuration onto the drawing's print manager, then
    ''' submits the job.
    ''' </summary>
    Public Sub Print(doc As DrawingDocument, printConfiguration As PrintConfiguration)
        Dim oPM As Global.Inventor.DrawingPrintManager = doc.PrintManager
        oPM.PaperSource = printConfiguration.PaperSource
        oPM.AllColorsAsBlack = printConfiguration.AllColorsAsBlack
        oPM.ColorMode = printConfiguration.ColorMode
        oPM.Orientation = printConfiguration.Orientation
        oPM.PaperSize = printConfiguration.PaperSize
        oPM.Printer = printConfiguration.Printer
        oPM.PrintRange = printConfiguration.PrintRange
        oPM.ScaleMode = printConfiguration.ScaleMode
        oPM.RemoveLineWeights = printConfiguration.RemoveLineWeights
        oPM.Rotate90Degrees = printConfiguration.Rotate90Degrees
        oPM.SubmitPrint()
    End Sub

    ''' <summary>
    ''' True when any property set's InternalName equals the GUID. Like the other two overloads, it
    ''' returns Object.
    ''' </summary>
    Public Function IsContentCenter(propertySet As PropertySets)
        Dim val As Boolean = False
        For Each propSet As Global.Inventor.PropertySet In propertySet
            If propSet.InternalName = "{B9600981-DEE8-4547-8D7C-E525B3A1727A}" Then
                val = True
                Exit For
            End If
        Next
        Return val
    End Function

    ''' <summary>
    ''' Reads IsContentMember from the part's component definition.
    ''' </summary>
    Public Function IsContentCenter(doc As PartDocument)
        Return doc.ComponentDefinition.IsContentMember
    End Function

    ''' <summary>
    ''' Opens the file through Apprentice and reads IsContentMember. A file that is not a part fails
    ''' the cast; like any other error, this shows a message box naming the file and returns False.
    ''' Errors while closing in Finally are ignored.
    ''' </summary>
    Public Function IsContentCenter(fileFullName As String)
        Dim partDoc As ApprenticeServerComponent = Nothing
        Dim oDoc As ApprenticeServerDocument = Nothing
        Try
            Dim val As Boolean = False
            partDoc = New ApprenticeServerComponent
            oDoc = partDoc.Open(fileFullName)
            val = CType(oDoc.ComponentDefinition, Global.Inventor.PartComponentDefinition).IsContentMember
            Return val
        Catch ex As Exception
            MsgBox("Error validating Content Center part: " & fileFullName)
            Return False
        Finally
            Try
                If oDoc IsNot Nothing Then oDoc.Close()
                If partDoc IsNot Nothing Then partDoc.Close()
            Catch ce As Exception

            End Try
        End Try
    End Function

    ''' <summary>
    ''' EnsureHandle creates the WPF window's native handle before the window is shown, so its Owner
    ''' can be set to Inventor's main frame window, which keeps the window above Inventor.
    ''' </summary>
    Public Sub SetInventorAsWindowOwner(mainWindow As System.Windows.Window)
        Dim helper As New WindowInteropHelper(mainWindow)
        helper.EnsureHandle()
        helper.Owner = (New WindowWrapper(New IntPtr(InventorApplication.MainFrameHWND))).Handle
    End Sub

    ''' <summary>
    ''' Every element must implement IControlExtension2. The For Each cast throws
    ''' InvalidCastException at the first element that does not, after earlier controls have already
    ''' committed.
    ''' </summary>
    Public Sub CommitValues(controls As List(Of Object))
        For Each control As IControlExtension2 In controls
            control.CommitValue()
        Next
    End Sub

    ''' <summary>
    ''' Registers a macro control definition for the named macro and places it on the ribbon purely
    ''' by position: fourth ribbon, first tab, sixth panel. Any change to that ribbon layout changes
    ''' which panel receives it.
    ''' </summary>
    Public Sub AddMacro()
        Dim oApplication = InventorApplication
        Dim oDoc = InventorApplication.ActiveDocument
        Dim oMacroDef As MacroControlDefinition
        oMacroDef =
            oApplication.CommandManager.ControlDefinitions.AddMacroControlDefinition(
                "macro:iPropFunctions.FillPropWithoutApproval")
        oApplication.UserInterfaceManager.Ribbons.Item(4).RibbonTabs.Item(1).RibbonPanels.Item(6).CommandControls.AddMacro _
            (oMacroDef, False, True, "", False)
    End Sub

    ''' <summary>
    ''' Adds the command to the command category looked up by the internal name
    ''' "FWxContextMenuCategory".
    ''' </summary>
    Public Sub AddCommandToNoRepeatCategory(command As Object)
        Dim commandCtrlCat As CommandCategory = InventorApplication.CommandManager.CommandCategories.Item("FWxContextMenuCategory")
        commandCtrlCat.Add(command)
    End Sub


    ''' <summary>
    ''' These four tests only check the end of the name, ignoring case and without a dot, and return
    ''' Object rather than Boolean. IsModel is true for names ending in IAM or IPT.
    ''' </summary>
    Public Function IsAssembly(fileName As String)
        Return fileName.ToUpper.EndsWith("IAM")
    End Function

    Public Function IsPart(fileName As String)
        Return fileName.ToUpper.EndsWith("IPT")
    End Function

    Public Function IsPresentation(fileName As String)
        Return fileName.ToUpper.EndsWith("IPN")
    End Function

    Public Function IsModel(fileName As String)
        Return IsAssembly(fileName) OrElse IsPart(fileName)
    End Function

    ''' <summary>
    ''' Gatekeeper for replacing a component, checked in this order: an active document exists and
    ''' is an assembly (both checked silently), Vault is connected, exactly one ComponentOccurrence
    ''' is selected, it references a part or assembly, and that document has been saved. Each
    ''' failure after the first two shows a message box, and every failure returns False.
    ''' </summary>
    Public Function ValidateOnePartOrAssemblyIsSelected() As Boolean
        If InventorApplication.ActiveDocument Is Nothing Then
            Return False
        End If
        If InventorApplication.ActiveDocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then
            Return False
        End If
        If VaultService Is Nothing OrElse VaultService.IsConnected = False Then
            System.Windows.MessageBox.Show("Not loged in to vault", "Vault login", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End If
        If InventorApplication.ActiveDocument.SelectSet.Count <> 1 OrElse TypeOf InventorApplication.ActiveDocument.SelectSet(1) IsNot ComponentOccurrence Then
            System.Windows.MessageBox.Show("You can only replace one component at a time. Select a component (iam or ipt) in the file tree and try again", "Select component", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End If
        Dim occurence As ComponentOccurrence = InventorApplication.ActiveDocument.SelectSet(1)
        If TypeOf occurence.Definition.Document IsNot PartDocument AndAlso TypeOf occurence.Definition.Document IsNot AssemblyDocument Then
            System.Windows.MessageBox.Show("You can only replace part or assembly occurence (iam or ipt)", "Select component", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End If
        ' Documents that were never saved (FileSaveCounter of zero or less) are rejected.
        If occurence.Definition.Document.FileSaveCounter <= 0 Then
            System.Windows.MessageBox.Show("File needs saving", "Error", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs the same validation, so the user sees its messages, and returns the selected
    ''' occurrence's document or Nothing.
    ''' </summary>
    Public Function GetSelectedOccurenceDocument() As Global.Inventor.Document
        If ValidateOnePartOrAssemblyIsSelected() Then
            Return CType(InventorApplication.ActiveDocument.SelectSet(1), ComponentOccurrence).Definition.Document
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Shared. With createStandardDrawingNumber, a drawing is named after the file of the first
    ''' view on its active sheet, or after user input when that sheet has no views; a document that
    ''' is not a drawing gets no name and an empty result. Otherwise the name comes from the Vault
    ''' numbering scheme for "FILE".
    ''' </summary>
    Public Shared Function GenerateNewDocumentName(vaultNumberingSchemeControl As NumberingSchemeCombobox, vaultFolderControl As SelectFolderControl, document As Object, fileExtension As String, createStandardDrawingNumber As Boolean) As String
        Dim newFileName As String = String.Empty
        If createStandardDrawingNumber Then
            Dim iDoc As Document = CType(document, Document)
            If iDoc.DocumentType = DocumentTypeEnum.kDrawingDocumentObject Then
                Dim iDrawingDoc As DrawingDocument = CType(iDoc, DrawingDocument)
                If iDrawingDoc.ActiveSheet.DrawingViews.Count > 0 Then
                    Dim firstViewFileInfo = New DrawingFirstViewFileInformation(iDrawingDoc.ActiveSheet)
                    newFileName = System.IO.Path.Combine(newFileName, System.IO.Path.GetFileNameWithoutExtension(firstViewFileInfo.FileFullName))
                Else
                    ' Cancelling the input box returns an empty string, which makes the method
                    ' return String.Empty.
                    newFileName = InputBox("Enter name for new drawing", "Enter name for new drawing", "Drawing1")
                End If

            End If
        Else
            newFileName = vaultNumberingSchemeControl.ViewModel.GenerateNumber("FILE")
        End If
        If String.IsNullOrEmpty(newFileName) Then
            Return String.Empty
        Else
            ' With a selected local folder, the folder is created if needed and the result becomes
            ' folder plus name plus fileExtension; for example, first view "C:\W\P-1001.iam",
            ' folder "C:\W\Drw" and ".idw" give "C:\W\Drw\P-1001.idw". Without a folder, the bare
            ' name is returned without the extension.
            If String.IsNullOrWhiteSpace(vaultFolderControl.ViewModel.SelectedFolderLocalPath) = False Then
                FileService.CreateDir(vaultFolderControl.ViewModel.SelectedFolderLocalPath, False)
                newFileName = System.IO.Path.Combine(vaultFolderControl.ViewModel.SelectedFolderLocalPath, newFileName & fileExtension)
                ' An existing file at the target path throws. Otherwise the entities selected in
                ' the folder comboboxes are passed to ReloadPreviousFolder.
                If System.IO.File.Exists(newFileName) Then
                    Throw New Exception("File exist on disc: " & newFileName)
                Else
                    SelectFolderControlViewModel.ReloadPreviousFolder(vaultFolderControl.ViewModel.VaultFolderComboboxes.Where(Function(x) x.ViewModel.SelectedEntity IsNot Nothing).Select(Function(x) x.ViewModel.SelectedEntity.Entity).ToArray())
                End If
            End If
            Return newFileName
        End If

    End Function

    ''' <summary>
    ''' Round-trips a drawing through the other drawing format and back, so the path and type end up
    ''' as they started. The original file is deleted and rewritten from the intermediate copy, and
    ''' doc is replaced by the reopened document. Needs InventorApplication.
    ''' </summary>
    Public Sub ReSaveDrawing(ByRef doc As Global.Inventor.DrawingDocument)
        'Trick iLogic to replace links

        If doc.FullDocumentName.ToUpper.EndsWith(".dwg".ToUpper) Then
            'Run if file is a dwg, run trick
            Dim newfileName As String = System.IO.Path.ChangeExtension(doc.FullDocumentName, ".idw")
            ' SaveAs with True writes a copy, so doc still refers to the DWG. Its name is read
            ' after that save, and the DWG is then closed without saving and deleted from disk
            ' before the IDW copy is opened visibly.
            doc.SaveAs(newfileName, True)
            ProcessService.DoEvents(1)
            Dim oldFileName = doc.FullDocumentName
            doc.Close(True)
            System.IO.File.Delete(oldFileName)
            doc = InventorApplication.Documents.Open(newfileName, True)
            ProcessService.DoEvents(1)
            ' Replace matches ".idw" case-sensitively and relies on the lowercase extension
            ' produced by ChangeExtension above.
            newfileName = doc.FullDocumentName.Replace(".idw", ".dwg")
            doc.SaveAsInventorDWG(newfileName, True)
            ProcessService.DoEvents(1)
            oldFileName = doc.FullDocumentName
            doc.Close(True)
            System.IO.File.Delete(oldFileName)
            doc = InventorApplication.Documents.Open(newfileName, True)
            ProcessService.DoEvents(1)
        End If
        ' After the DWG branch the document is a DWG again, so this branch runs only for drawings
        ' that started as IDW. It repeats the same save-copy, close, delete and reopen steps with
        ' the formats reversed.
        If doc.FullDocumentName.ToUpper.EndsWith(".idw".ToUpper) Then
            Dim newfileName As String = System.IO.Path.ChangeExtension(doc.FullDocumentName, ".dwg")
            doc.SaveAsInventorDWG(newfileName, True)
            ProcessService.DoEvents(1)
            Dim oldFileName = doc.FullDocumentName
            doc.Close(True)
            System.IO.File.Delete(oldFileName)

            doc = InventorApplication.Documents.Open(newfileName, True)
            ProcessService.DoEvents(1)
            newfileName = doc.FullDocumentName.Replace(".dwg", ".idw")
            doc.SaveAs(newfileName, True)
            ProcessService.DoEvents(1)
            oldFileName = doc.FullDocumentName
            doc.Close(True)
            System.IO.File.Delete(oldFileName)

            doc = InventorApplication.Documents.Open(newfileName, True)
            ProcessService.DoEvents(1)
        End If
    End Sub

    ''' <summary>
    ''' Recursive worker that mirrors Inventor's BOM rows into BillOfMaterialRow objects. Rows
    ''' without a parent go into the result's top-level Rows and the rest into their parent's
    ''' Children, and each row keeps a Parent link. Child rows are visited unless purchased
    ''' components are excluded and the row is purchased, in which case that branch is cut off.
    ''' </summary>
    Private Sub GetBillOfMaterial(bomRowsEnumerator As BOMRowsEnumerator, ByRef returnBillOfMaterial As BillOfMaterial, ByRef parentBomRow As BillOfMaterialRow, configuration As BillOfMaterialConfiguration)
        Try
            For Each bomRow As BOMRow In bomRowsEnumerator
                Dim _bomRow = New BillOfMaterialRow(bomRow)
                _bomRow.Parent = parentBomRow
                If parentBomRow Is Nothing Then
                    returnBillOfMaterial.Rows.Add(_bomRow)
                Else
                    parentBomRow.Children.Add(_bomRow)
                End If
                If bomRow.ChildRows IsNot Nothing AndAlso ((configuration.ExcludePurchasedComponents = False) OrElse (bomRow.BOMStructure <> BOMStructureEnum.kPurchasedBOMStructure)) Then
                    GetBillOfMaterial(bomRow.ChildRows, returnBillOfMaterial, _bomRow, configuration)
                End If
            Next
        Catch ex As Exception
            ' Each recursion level catches and wraps the error, so a failure deep in the tree
            ' reaches the caller with the guidance prefix repeated once per level.
            Throw New Exception($"Error reading assembly BOM and/or model drawings, please open IAM in inventor and validate/edit BOM to see if any errors occur: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Exports the assembly's BOM as the configuration asks: it optionally activates a named level
    ''' of detail, enables and selects the requested view and builds the row tree. When
    ''' IncludeVaultData is set, it also attaches Vault files, properties and drawings to every row
    ''' and to the assembly. Asking for Vault data while Vault is not connected throws.
    ''' </summary>
    Public Function GetBillOfMaterial(doc As Global.Inventor.AssemblyDocument, configuration As BillOfMaterialConfiguration) As BillOfMaterial
        If String.IsNullOrWhiteSpace(configuration.LevelOfDetail) = False Then
            Try
                ' Any activation failure, such as an unknown level-of-detail name, is replaced by
                ' a generic message.
                doc.ComponentDefinition.RepresentationsManager.LevelOfDetailRepresentations.Item(configuration.LevelOfDetail).Activate(False)
            Catch ex As Exception
                Throw New Exception("Failed to activate level of detail for BOM Export")
            End Try
        End If
        Dim bom As Global.Inventor.BOM = doc.ComponentDefinition.BOM
        ' Structured enables the structured view; PartsOnly and ModelData both enable the
        ' parts-only view.
        If configuration.BomView = Enums.BomView.Structured Then
            bom.StructuredViewEnabled = True
        Else
            bom.PartsOnlyViewEnabled = True
        End If
        bom.StructuredViewDelimiter = configuration.StructuredViewDelimiter
        bom.StructuredViewFirstLevelOnly = configuration.StructuredViewFirstLevelOnly
        Dim inventorBomView As Global.Inventor.BOMView = Nothing
        ' Views are fetched by fixed names, and ModelData maps to the view named "Unnamed". A
        ' BomView outside these three leaves inventorBomView Nothing, and reading BOMRows then
        ' throws.
        Select Case configuration.BomView
            Case Enums.BomView.PartsOnly
                inventorBomView = bom.BOMViews.Item("Parts Only")
                Exit Select
            Case Enums.BomView.Structured
                inventorBomView = bom.BOMViews.Item("Structured")
                Exit Select
            Case Enums.BomView.ModelData
                inventorBomView = bom.BOMViews.Item("Unnamed")
                Exit Select
        End Select

        Dim rVal = New BillOfMaterial(configuration.BomView, doc.FullFileName)
        Dim bomRow As BillOfMaterialRow = Nothing
        GetBillOfMaterial(inventorBomView.BOMRows, rVal, bomRow, configuration)
        If configuration.IncludeVaultData Then
            If VaultService IsNot Nothing AndAlso VaultService.IsConnected Then
                'First get files
                Dim files As List(Of String) = rVal.AllRows.Where(Function(billOfMaterialRow) Not billOfMaterialRow.InventorData.IsVirtualComponent).Where(Function(billOfMaterialRow) Not String.IsNullOrEmpty(billOfMaterialRow.InventorData.FileFullName)).Select(Function(billOfMaterialRow) billOfMaterialRow.InventorData.FileFullName.ToVaultFullName()).Distinct().ToList()
                ' The lookup list holds the distinct Vault paths of non-virtual rows that have a
                ' file name, plus the assembly itself.
                files.Add(doc.FullFileName.ToVaultFullName())
                Dim filesByFullName = New Dictionary(Of String, Autodesk.Connectivity.WebServices.File)()
                ' Paths are queried in the groups that Split(990) yields. Results are keyed by
                ' ToWorkFolderFullName, so that key must reproduce the local FileFullName used for
                ' the lookups below.
                For Each filePaths As IEnumerable(Of String) In files.Split(990)
                    Dim fileResults As List(Of Autodesk.Connectivity.WebServices.File) = VaultService.Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths(filePaths.ToArray()).ToList()
                    Dim fileResultsByFullName As Dictionary(Of String, Autodesk.Connectivity.WebServices.File) = fileResults.ToDictionary(Function(x) x.ToFileIteration().ToWorkFolderFullName(), Function(y) y)
                    For Each pair As KeyValuePair(Of String, Autodesk.Connectivity.WebServices.File) In fileResultsByFullName
                        filesByFullName.Add(pair.Key, pair.Value)
                    Next
                Next
                If (filesByFullName.Any()) Then
                    ' Update the vault file in each BillOfMaterialRow
                    For Each _billOfMaterialRow As BillOfMaterialRow In rVal.AllRows
                        If Not _billOfMaterialRow.InventorData.IsVirtualComponent AndAlso Not String.IsNullOrEmpty(_billOfMaterialRow.InventorData.FileFullName) Then
                            ' The indexer throws KeyNotFoundException for any row whose local file
                            ' has no Vault match.
                            _billOfMaterialRow.VaultData.File = filesByFullName(_billOfMaterialRow.InventorData.FileFullName)
                        End If
                    Next
                End If
                'Last get properties
                Dim filePropertyInstances As List(Of PropInst) = New List(Of PropInst)()
                ' Property lookups cover each distinct master's file once, plus the assembly's
                ' file and every drawing that FileRelations reports for it.
                Dim fileIterations = rVal.AllRows.Where(Function(x) x.VaultData.File IsNot Nothing AndAlso x.VaultData.File.Name IsNot Nothing).Select(Function(x) x.VaultData.File).DistinctBy(Function(x) x.MasterId).ToArray().ToFileIterations().ToList()

                fileIterations.Add(rVal.Parent.VaultFile.ToFileIteration())
                Dim fileRelations = New FileRelations(rVal.Parent.VaultFile)
                fileIterations.AddRange(fileRelations.Drawings)
                ' Values for every "FILE" property definition are fetched per group and gathered
                ' into one list. Each row then takes the instances whose EntityId equals its
                ' file's Id, and a row without a file gets an empty array.
                For Each entities As IEnumerable(Of IEntity) In fileIterations.Split(990)
                    Dim propertyInstances As PropInst() = VaultService.GetPropertyValues(entities, VaultService.PropertyDefinitions("FILE").ToArray()).ToArray()
                    If (propertyInstances.Any()) Then
                        filePropertyInstances.AddRange(propertyInstances)
                    End If
                Next
                For Each billOfMaterialRow As BillOfMaterialRow In rVal.AllRows
                    billOfMaterialRow.VaultData.Properties = filePropertyInstances.Where(Function(x) billOfMaterialRow.VaultData.File IsNot Nothing AndAlso x.EntityId = billOfMaterialRow.VaultData.File.Id).ToArray()
                Next

                ' The assembly's own Vault file and properties come from the same lookup results;
                ' the indexer throws if the assembly was not found.
                rVal.Parent.VaultFile = filesByFullName(doc.FullFileName)
                rVal.Parent.VaultProperties = filePropertyInstances.Where(Function(x) x.EntityId = rVal.Parent.VaultFile.Id).ToArray()
                ' childFiles keeps associations with a non-zero parent id whose parent is not one
                ' of the assembly's dependency iterations. Each drawing then attaches itself to
                ' the rows whose file is among its children.
                Dim childFiles As FileAssocLite() = fileRelations.RelatedAllAssociations.Where(Function(file) file.ParFileId <> Nothing).Where(Function(file) Not fileRelations.Dependencies.Any(Function(t) t.EntityIterationId = file.ParFileId)).Select(Function(file) file).ToArray()
                For Each drawingIteration As FileIteration In fileRelations.Drawings
                    Dim drawingReferences As FileAssocLite() = childFiles.Where(Function(x) x.ParFileId = drawingIteration.EntityIterationId).ToArray()
                    Dim billOfMaterialRows As BillOfMaterialRow() = rVal.AllRows.Where(Function(x) x.VaultData.File IsNot Nothing AndAlso drawingReferences.Any(Function(x2) x2.CldFileId = x.VaultData.File.Id)).ToArray()
                    For Each billOfMaterialRow In billOfMaterialRows
                        billOfMaterialRow.VaultData.Drawings.Add(New BillOfMaterialDrawing(drawingIteration))
                    Next
                Next
                For Each billOfMaterialRow In rVal.AllRows
                    For Each billOfMaterialDrawing In billOfMaterialRow.VaultData.Drawings
                        billOfMaterialDrawing.VaultProperties = filePropertyInstances.Where(Function(x) x.EntityId = billOfMaterialDrawing.VaultFile.Id).ToArray()
                    Next
                Next
                ' Every drawing that FileRelations reports is also listed on the BOM itself, with
                ' its properties matched by EntityIterationId.
                For Each drawingIteration In fileRelations.Drawings
                    Dim billOfMaterialDrawing = New BillOfMaterialDrawing(drawingIteration)
                    billOfMaterialDrawing.VaultProperties = filePropertyInstances.Where(Function(x) x.EntityId = drawingIteration.EntityIterationId).ToArray()
                    rVal.AssemblyDrawings.Add(billOfMaterialDrawing)
                Next
            Else
                Throw New Exception("Read bom configuration says include vault data but vault is not connected")
            End If

        End If
        Return rVal
    End Function

    ''' <summary>
    ''' Returns the document behind the first selected item: the document of an occurrence or
    ''' component definition, a drawing view's referenced document, or the active document when a
    ''' sheet is selected. Other selection types, or an empty selection, give Nothing. With no
    ''' active document, the first check throws.
    ''' </summary>
    Public Function GetSelectedDocument() As Global.Inventor.Document
        If InventorApplication.ActiveDocument.SelectSet IsNot Nothing AndAlso InventorApplication.ActiveDocument.SelectSet.Count > 0 Then
            Const value As Boolean = True
            ' Select Case on the constant True runs the first Case whose TypeOf test evaluates to
            ' True.
            Select Case value
                Case (TypeOf InventorApplication.ActiveDocument.SelectSet(1) Is ComponentOccurrence)
                    Return CType(InventorApplication.ActiveDocument.SelectSet(1), ComponentOccurrence).Definition.Document
                Case (TypeOf InventorApplication.ActiveDocument.SelectSet(1) Is AssemblyComponentDefinition)
                    Return CType(InventorApplication.ActiveDocument.SelectSet(1), AssemblyComponentDefinition).Document
                Case (TypeOf InventorApplication.ActiveDocument.SelectSet(1) Is DrawingView)
                    Return CType(InventorApplication.ActiveDocument.SelectSet(1), DrawingView).ReferencedDocumentDescriptor.ReferencedDocument
                Case (TypeOf InventorApplication.ActiveDocument.SelectSet(1) Is PartComponentDefinition)
                    Return CType(InventorApplication.ActiveDocument.SelectSet(1), PartComponentDefinition).Document
                Case (TypeOf InventorApplication.ActiveDocument.SelectSet(1) Is Global.Inventor.Sheet)
                    Return InventorApplication.ActiveDocument
            End Select
        End If
        Return Nothing
    End Function
End Class

End Namespace
