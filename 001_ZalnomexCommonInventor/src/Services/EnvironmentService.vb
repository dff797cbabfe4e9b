' Builds and tears down an Inventor add-in's user interface: ribbon tabs, panels, buttons, quick
' access popups and the selection-driven right-click menu. State is mostly Shared, so every
' instance works on one set of ribbons, buttons and registered context-menu commands, and only the
' first constructor call initializes it. Context-menu entries are registered through the
' AddCommandEntity methods and later filtered in OnContextMenu by document type and selection
' type. Quick access buttons are grouped per panel name into ObjectCollections that are rebuilt
' and re-added whenever a button joins. Dispose removes quick access controls before button
' definitions, then panels, then tabs.
Imports Inventor
Imports Zalnomex.Common.Inventor.Enums
Imports Zalnomex.Common.Inventor.Models
Imports Zalnomex.Extension.Services
Namespace Services
Partial Public Class EnvironmentService
    ''' <summary>
    ''' Shared handle to the command manager's control definitions; DeleteButtons uses it to delete
    ''' each tracked button by InternalName.
    ''' </summary>
    Private Shared _controlDefs As ControlDefinitions
    Friend Shared App As Global.Inventor.Application
    ''' <summary>
    ''' Holds the objects that were selected when the context menu last opened; OnContextMenu
    ''' replaces it with a new list each time.
    ''' </summary>
    Public Shared SelectSet As List(Of Object)
    Public RibbonTabNameProduct As String = "Zalnomex"
    Public Extension As Object
    Public ExtensionService As Zalnomex.Extension.Services.ExtensionService
    ''' <summary>
    ''' Ribbon tabs keyed by string; Dispose deletes every tab in it and then empties it.
    ''' </summary>
    Private Shared _ribbonTabs As New Dictionary(Of String, RibbonTab)
    ''' <summary>
    ''' Panels this service owns; panel lookups by display name search only this list, so panels
    ''' added elsewhere are never found.
    ''' </summary>
    Private Shared _ribbonPanels As New List(Of RibbonPanel)
    ''' <summary>
    ''' Every button definition that Dispose must later remove from quick access and from the
    ''' control definitions.
    ''' </summary>
    Private Shared _buttons As New List(Of ButtonDefinition)
    Private Shared _userInputEvents As UserInputEvents
    ''' <summary>
    ''' Keyed by the panel name passed to AddButtonToQuickAccessPanel; each value is the collection
    ''' currently shown as a popup on the quick access toolbars.
    ''' </summary>
    Private Shared _quickAccessToolbars As New Dictionary(Of String, ObjectCollection)
    ''' <summary>
    ''' Acts as a run-once guard: once filled by the first constructor, later constructions skip all
    ''' shared initialization. Dispose does not reset it.
    ''' </summary>
    Private Shared _addInGuid As String = String.Empty
    ''' <summary>
    ''' Registered context-menu commands with the selection types they apply to; AddCommand walks it
    ''' in insertion order.
    ''' </summary>
    Private Shared _userInputCommandEntities As New List(Of UserInputCommandEntity)
    ''' <summary>
    ''' Delegates to the shorter constructor first, then stores the extension references on this
    ''' instance, so they are set even when shared initialization is skipped.
    ''' </summary>
    Sub New(ByVal application As Global.Inventor.Application, ByVal [extension] As Object, ByVal extensionService As Zalnomex.Extension.Services.ExtensionService, Optional ByVal ribbonTabNameProduct As String = "Zalnomex")
        MyClass.New(application, ribbonTabNameProduct)
        Me.Extension = extension
        Me.ExtensionService = extensionService
    End Sub
    Sub New(ByVal application As Global.Inventor.Application, Optional ByVal ribbonTabNameProduct As String = "Zalnomex")
        ' Later instances skip this block, so their RibbonTabNameProduct keeps the field's initial
        ' value and they reuse the first instance's App and shared collections.
        If String.IsNullOrEmpty(_addInGuid) Then
            Me.RibbonTabNameProduct = ribbonTabNameProduct
            App = application
            SelectSet = New List(Of Object)
            _userInputEvents = App.CommandManager.UserInputEvents
            _controlDefs = App.CommandManager.ControlDefinitions
            _addInGuid = Guid.NewGuid().ToString()
            CreateEnvironment()
        End If
    End Sub
    ''' <summary>
    ''' Dispose runs first so the old tabs, panels, buttons and context-menu hook are gone before
    ''' the environment is created again.
    ''' </summary>
    Public Sub RebuildEnvironment()
        Dispose()
        CreateEnvironment()
    End Sub
    ''' <summary>
    ''' Runs when the context menu opens: copies the document's selection, adds matching commands to
    ''' the given menu bar by document type, and stores the selection in SelectSet.
    ''' </summary>
    Private Sub OnContextMenu(ByVal selectionDevice As SelectionDeviceEnum,
                             ByVal additionalInfo As NameValueMap,
                             ByVal menuBar As CommandBar)

        Dim currentSelection = New List(Of Object)
        ' Inventor's SelectSet is 1-based, so the copy runs from 1 to Count; an empty set leaves
        ' currentSelection empty.
        If App.ActiveDocument.SelectSet IsNot Nothing AndAlso Not App.ActiveDocument.SelectSet.Count = 0 Then
            If App.ActiveDocument.SelectSet(1) IsNot Nothing Then
                For i As Integer = 1 To App.ActiveDocument.SelectSet.Count
                    currentSelection.Add(App.ActiveDocument.SelectSet(i))
                Next
            End If
        End If

        If additionalInfo IsNot Nothing Then
            For i As Integer = 1 To additionalInfo.Count
            Next
        End If

        ' Assemblies get both face and occurrence commands, parts only face commands, drawings
        ' only drawing-view commands; any other document type adds nothing.
        Select Case App.ActiveDocumentType
            Case DocumentTypeEnum.kAssemblyDocumentObject
                AddFaceCommands(currentSelection, menuBar)
                AddComponentOccurenceCommands(currentSelection, menuBar)
            Case DocumentTypeEnum.kPartDocumentObject
                AddFaceCommands(currentSelection, menuBar)
            Case DocumentTypeEnum.kDrawingDocumentObject
                AddDrawingViewCommands(currentSelection, menuBar)
        End Select

        ' Clearing first also empties the previous list object, so code still holding that old
        ' reference sees it empty.
        SelectSet.Clear()
        SelectSet = currentSelection

    End Sub
    ''' <summary>
    ''' For each registered entry whose SupportedEntities shares at least one type with the passed
    ''' types, adds it to the menu at its DisplayIndex.
    ''' </summary>
    Private Sub AddCommand(ByVal selection As List(Of Object),
                                ByVal supportedUserInputSelectedObjects As IEnumerable(Of UserInputSelectedObjectType),
                                ByVal menuBar As CommandBar)

        For Each cm As UserInputCommandEntity In _userInputCommandEntities

            Dim isSupportedEntity As Boolean = cm.SupportedEntities.Any(Function(supportedEntity) supportedUserInputSelectedObjects.Any(Function(supportedEntity2) supportedEntity2 = supportedEntity))
            If isSupportedEntity Then
                ' Entries with MultiSelect False appear only for zero or one selected object; with
                ' three faces selected they are left out.
                If cm.MultiSelect OrElse selection.Count <= 1 Then

                    ' Buttons are added as plain entries and command bars as popups; an entry
                    ' holding any other type is skipped.
                    Select Case True
                        Case TypeOf cm.Command Is ButtonDefinition
                            menuBar.Controls.AddButton(cm.Command, cm.DisplayIndex)
                        Case TypeOf cm.Command Is CommandBar
                            menuBar.Controls.AddButtonPopup(cm.Command, , cm.DisplayIndex)
                    End Select
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' Enumerable.All is True for an empty list, so with nothing selected the Face commands are
    ''' still offered.
    ''' </summary>
    Private Sub AddFaceCommands(ByVal selection As List(Of Object),
                                ByVal menuBar As CommandBar)
        If selection.All(Function(sel) TypeOf sel Is Face) Then
            AddCommand(selection, {UserInputSelectedObjectType.Face}, menuBar)
        End If
    End Sub
    ''' <summary>
    ''' Offers commands registered for the None type only when the selection is empty.
    ''' </summary>
    Private Sub AddNoneSelectedCommands(ByVal selection As List(Of Object),
                                ByVal menuBar As CommandBar)
        If Not selection.Any() Then
            AddCommand(selection, {UserInputSelectedObjectType.None}, menuBar)
        End If
    End Sub
    ''' <summary>
    ''' Chooses one command group for a selection made entirely of occurrences: part references
    ''' first, then assembly references, then virtual components; the first match wins.
    ''' </summary>
    Private Sub AddComponentOccurenceCommands(ByVal selection As List(Of Object),
                            ByVal menuBar As CommandBar)

        'part in assembly
        If selection.All(Function(sel) TypeOf sel Is ComponentOccurrence) Then
            ' b is True, so each "b = All(...)" test is simply whether All returns True.
            Dim b As Boolean = True
            ' A mixed selection, for example one part occurrence and one sub-assembly, fails the
            ' part and assembly tests and falls through to the virtual test, which also fails, so
            ' nothing is added. An empty selection passes the first test and gets part commands.
            If b = selection.All(Function(sel) DirectCast(sel, ComponentOccurrence).ReferencedDocumentDescriptor IsNot Nothing AndAlso
                                 DirectCast(sel, ComponentOccurrence).ReferencedDocumentDescriptor.ReferencedDocumentType = DocumentTypeEnum.kPartDocumentObject) Then
                AddCommand(selection, {UserInputSelectedObjectType.PartDocument}, menuBar)
            ElseIf b = selection.All(Function(sel) DirectCast(sel, ComponentOccurrence).ReferencedDocumentDescriptor IsNot Nothing AndAlso
                                 DirectCast(sel, ComponentOccurrence).ReferencedDocumentDescriptor.ReferencedDocumentType = DocumentTypeEnum.kAssemblyDocumentObject) Then
                AddCommand(selection, {UserInputSelectedObjectType.AssemblyDocument}, menuBar)
            ElseIf b = selection.All(Function(sel) TypeOf DirectCast(sel, ComponentOccurrence).Definition Is VirtualComponentDefinition) Then
                AddCommand(selection, {UserInputSelectedObjectType.VirtualDocument}, menuBar)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Like the occurrence case but for drawing views, matching only on the referenced document
    ''' type; there is no virtual branch, so views of other types get nothing.
    ''' </summary>
    Private Sub AddDrawingViewCommands(ByVal selection As List(Of Object),
                            ByVal menuBar As CommandBar)

        If selection.All(Function(sel) TypeOf sel Is DrawingView) Then
            Dim b As Boolean = True
            If b = selection.All(Function(x) DirectCast(x, DrawingView).ReferencedDocumentDescriptor IsNot Nothing AndAlso
                                 DirectCast(x, DrawingView).ReferencedDocumentDescriptor.ReferencedDocumentType = DocumentTypeEnum.kPartDocumentObject) Then
                AddCommand(selection, {UserInputSelectedObjectType.PartDocument}, menuBar)
            ElseIf b = selection.All(Function(x) DirectCast(x, DrawingView).ReferencedDocumentDescriptor IsNot Nothing AndAlso
                                 DirectCast(x, DrawingView).ReferencedDocumentDescriptor.ReferencedDocumentType = DocumentTypeEnum.kAssemblyDocumentObject) Then
                AddCommand(selection, {UserInputSelectedObjectType.AssemblyDocument}, menuBar)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds a single button, a popup collection, or both, to the quick access controls of each
    ''' ribbon whose flag is True.
    ''' </summary>
    Private Sub AddButtonToQuickAccessToolbar(ByVal Optional button As ButtonDefinition = Nothing,
                            ByVal Optional objectCollection As ObjectCollection = Nothing,
                            Optional ByVal addToPresentation As Boolean = False,
                            Optional ByVal addToZeroDoc As Boolean = False,
                            Optional ByVal addToPart As Boolean = False,
                            Optional ByVal addToAssembly As Boolean = False,
                            Optional ByVal addToDrawing As Boolean = False)
        If button IsNot Nothing Then
            If addToZeroDoc Then
                ' The ribbon name fields are used as keys into the Ribbons collection.
                App.UserInterfaceManager.Ribbons.Item(RibbonNameZeroDoc).QuickAccessControls.AddButton(button, False, True, "", False)
            End If

            If addToPresentation Then
                App.UserInterfaceManager.Ribbons.Item(RibbonNamePresentation).QuickAccessControls.AddButton(button, False, True, "", False)
            End If

            If addToPart Then
                App.UserInterfaceManager.Ribbons.Item(RibbonNamePart).QuickAccessControls.AddButton(button, False, True, "", False)
            End If

            If addToDrawing Then
                App.UserInterfaceManager.Ribbons.Item(RibbonNameDrawing).QuickAccessControls.AddButton(button, False, True, "", False)
            End If

            If addToAssembly Then
                App.UserInterfaceManager.Ribbons.Item(RibbonNameAssembly).QuickAccessControls.AddButton(button, False, True, "", False)
            End If
        End If

        If objectCollection IsNot Nothing Then
            If addToZeroDoc Then
                App.UserInterfaceManager.Ribbons.Item(RibbonNameZeroDoc).QuickAccessControls.AddButtonPopup(objectCollection, False, True, "", False)
            End If

            If addToPresentation Then
                App.UserInterfaceManager.Ribbons.Item(RibbonNamePresentation).QuickAccessControls.AddButtonPopup(objectCollection, False, True, "", False)
            End If

            If addToPart Then
                App.UserInterfaceManager.Ribbons.Item(RibbonNamePart).QuickAccessControls.AddButtonPopup(objectCollection, False, True, "", False)
            End If

            If addToDrawing Then
                App.UserInterfaceManager.Ribbons.Item(RibbonNameDrawing).QuickAccessControls.AddButtonPopup(objectCollection, False, True, "", False)
            End If

            If addToAssembly Then
                App.UserInterfaceManager.Ribbons.Item(RibbonNameAssembly).QuickAccessControls.AddButtonPopup(objectCollection, False, True, "", False)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Untracks each panel and then deletes it from the user interface.
    ''' </summary>
    Private Sub DeletePanels(ByVal panels As IEnumerable(Of RibbonPanel))
        For Each i As RibbonPanel In panels
            _ribbonPanels.Remove(i)
            i.Delete()
        Next
    End Sub
    ''' <summary>
    ''' Quick access entries are removed first, then each tracked definition is deleted by
    ''' InternalName from the control definitions and the tracking list is emptied.
    ''' </summary>
    Private Sub DeleteButtons()
        DeleteButtonsFromQuickAccess()
        For Each b As ButtonDefinition In _buttons
            _controlDefs.Item(b.InternalName).Delete()
        Next
        _buttons.Clear()
    End Sub
    Private Sub DeleteButtonsFromQuickAccess()

        'dont remember why we need this
        'need these for the quick access toolbar
        'need these at the end because deleting the commandbars kills the quick access commands and all references to the commandbars
        On Error Resume Next

        For Each b As ButtonDefinition In _buttons
            App.UserInterfaceManager.Ribbons.Item(RibbonNameZeroDoc).QuickAccessControls.Item(b.InternalName).Delete()
            App.UserInterfaceManager.Ribbons.Item(RibbonNamePresentation).QuickAccessControls.Item(b.InternalName).Delete()
            App.UserInterfaceManager.Ribbons.Item(RibbonNamePart).QuickAccessControls.Item(b.InternalName).Delete()
            App.UserInterfaceManager.Ribbons.Item(RibbonNameDrawing).QuickAccessControls.Item(b.InternalName).Delete()
            App.UserInterfaceManager.Ribbons.Item(RibbonNameAssembly).QuickAccessControls.Item(b.InternalName).Delete()
        Next
        ' Only the dictionary is emptied here; the quick access controls themselves were removed
        ' above by button InternalName.
        _quickAccessToolbars.Clear()

    End Sub
    ''' <summary>
    ''' Records the button for later deletion and places it on each panel's main row or slide-out,
    ''' using the large icon when requested.
    ''' </summary>
    Private Sub AddButtonDefToPanels(ByVal panels As IEnumerable(Of RibbonPanel), ByVal btn As ButtonDefinition, ByVal useLargeIcon As Boolean, ByVal placeOnSlideOut As Boolean)
        _buttons.Add(btn)


        For Each i As RibbonPanel In panels
            If placeOnSlideOut Then
                i.SlideoutControls.AddButton(btn, useLargeIcon, True, "", False)
            Else
                i.CommandControls.AddButton(btn, useLargeIcon, True, "", False)
            End If

        Next
    End Sub
    ''' <summary>
    ''' Layout depends on I: 0 gives a large icon, 1 to 3 small icons on the main row, 4 and above
    ''' the slide-out; for example I = 5 goes to the slide-out. Values below 0 also land on the main
    ''' row as small icons.
    ''' </summary>
    Private Sub AddDynamicButtonToPanels(ByVal panels As List(Of RibbonPanel), ByVal I As Integer, ByVal btn As ButtonDefinition)
        _buttons.Add(btn)
        For Each panel As RibbonPanel In panels
            If I = 0 Then
                panel.CommandControls.AddButton(btn, True, True, "", False)
            ElseIf I <= 3 Then
                panel.CommandControls.AddButton(btn, False, True, "", False)
            Else
                panel.SlideoutControls.AddButton(btn, False, True, "", False)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each command is added to the "FWxContextMenuCategory" command category and registered with
    ''' one selection type, sharing the same MultiSelect and DisplayIndex.
    ''' </summary>
    Public Sub AddCommandEntitiesToUserInputMenu(ByVal commands As IEnumerable(Of Object), supportedObject As UserInputSelectedObjectType, Optional ByVal multiSelect As Boolean = True, Optional ByVal displayIndex As Integer = 0)

        commands.ToList.ForEach(Sub(command)
                                    App.CommandManager.CommandCategories.Item("FWxContextMenuCategory").Add(command)
                                    _userInputCommandEntities.Add(New UserInputCommandEntity(command, {supportedObject}, multiSelect, displayIndex))
                                End Sub)
    End Sub


    ''' <summary>
    ''' Same as the single-type version, but each command applies to every type in supportedObjects.
    ''' </summary>
    Public Sub AddCommandEntitiesToUserInputMenus(ByVal commands As IEnumerable(Of Object), supportedObjects As IEnumerable(Of UserInputSelectedObjectType), Optional ByVal multiSelect As Boolean = True, Optional ByVal displayIndex As Integer = 0)

        commands.ToList.ForEach(Sub(command)
                                    App.CommandManager.CommandCategories.Item("FWxContextMenuCategory").Add(command)
                                    _userInputCommandEntities.Add(New UserInputCommandEntity(command, supportedObjects, multiSelect, displayIndex))
                                End Sub)
    End Sub

    Public Sub AddCommandEntityToUserInputMenu(ByVal command As Object, supportedObjects As IEnumerable(Of UserInputSelectedObjectType), Optional ByVal multiSelect As Boolean = True, Optional ByVal displayIndex As Integer = 0)
        App.CommandManager.CommandCategories.Item("FWxContextMenuCategory").Add(command)
        _userInputCommandEntities.Add(New UserInputCommandEntity(command, supportedObjects, multiSelect, displayIndex))
    End Sub
    Public Sub AddCommandEntityToUserInputMenu(ByVal command As Object, supportedObject As UserInputSelectedObjectType, Optional ByVal multiSelect As Boolean = True, Optional ByVal displayIndex As Integer = 0)
        App.CommandManager.CommandCategories.Item("FWxContextMenuCategory").Add(command)
        _userInputCommandEntities.Add(New UserInputCommandEntity(command, {supportedObject}, multiSelect, displayIndex))
    End Sub
    ''' <summary>
    ''' Reuses the command bar of a registered entry whose InternalName matches and whose Command is
    ''' a CommandBar; otherwise creates a new bar, and reports in the tuple whether an entry already
    ''' existed.
    ''' </summary>
    Private Function GetUserInputCommandBar(ByVal commandbarDisplayName As String,
                                                ByVal commandbarInternalName As String,
                                                ByVal commandbarType As CommandBarTypeEnum) _
                                                As (userInputCommandEntityExists As Boolean, menuBar As CommandBar)
        Dim userInputCommand = _userInputCommandEntities.FirstOrDefault(Function(cb) cb.InternalName = commandbarInternalName AndAlso TypeOf cb.Command Is CommandBar)

        Dim menuBar As CommandBar
        If userInputCommand IsNot Nothing Then
            menuBar = userInputCommand.Command
        End If

        If userInputCommand Is Nothing Then
            menuBar = App.UserInterfaceManager.CommandBars.Add(commandbarDisplayName, commandbarInternalName, commandbarType)
        End If
        Return (userInputCommand IsNot Nothing, menuBar)
    End Function

    ''' <summary>
    ''' Returns Nothing when no registered command bar entry has that internal name.
    ''' </summary>
    Public Function GetUserInputCommandBarByInternalName(ByVal internalName As String) As CommandBar

        Dim userInputCommand = _userInputCommandEntities.FirstOrDefault(Function(cb) cb.InternalName = internalName AndAlso TypeOf cb.Command Is CommandBar)

        Dim menuBar As CommandBar = Nothing
        If userInputCommand IsNot Nothing Then
            menuBar = userInputCommand.Command
        End If

        Return menuBar
    End Function
    ''' <summary>
    ''' Matches any registered entry type, returning the first with the given internal name or
    ''' Nothing.
    ''' </summary>
    Public Function GetUserInputCommandEntityByInternalName(ByVal internalName As String) As UserInputCommandEntity
        Dim userInputCommand = _userInputCommandEntities.FirstOrDefault(Function(cb) cb.InternalName = internalName)
        Return userInputCommand
    End Function
    ''' <summary>
    ''' Builds or extends a popup menu bar, fills it with the given buttons and sub-bars, and
    ''' registers it as one context-menu entry for the given selection types.
    ''' </summary>
    Public Function AddCommandEntitiesToUserInputMenuCommandBar(ByVal commandbarDisplayName As String,
                                                ByVal commandbarInternalName As String,
                                                ByVal commandbarType As CommandBarTypeEnum,
                                                ByVal commands As IEnumerable(Of Object),
                                                ByVal supportedObjects As IEnumerable(Of UserInputSelectedObjectType),
                                                         Optional ByVal multiSelect As Boolean = True,
                                                         Optional ByVal displayIndex As Integer = 0) As CommandBar

        Dim userInputCommand = GetUserInputCommandBar(commandbarDisplayName,
                                                commandbarInternalName,
                                                commandbarType)


        ' When the bar was reused, its old entry is dropped so the new registration replaces it;
        ' calling twice with the same internal name still leaves one entry, though the bar keeps
        ' the controls from both calls.
        If userInputCommand.userInputCommandEntityExists Then
            _userInputCommandEntities.RemoveAll(Function(cb) cb.InternalName = commandbarInternalName AndAlso TypeOf cb.Command Is CommandBar)
        End If
        For Each command As Object In commands

            Select Case True
                Case TypeOf command Is ButtonDefinition
                    userInputCommand.menuBar.Controls.AddButton(command)
                Case TypeOf command Is CommandBar
                    userInputCommand.menuBar.Controls.AddButtonPopup(command)
            End Select
        Next

        ' The bar itself becomes the registered command, so AddCommand shows it as a popup.
        _userInputCommandEntities.Add(New UserInputCommandEntity(userInputCommand.menuBar, supportedObjects, multiSelect, displayIndex))
        Return userInputCommand.menuBar
    End Function

    ''' <summary>
    ''' Adds the button to every tracked panel with that display name; if none match, the button is
    ''' still tracked for deletion but placed nowhere.
    ''' </summary>
    Public Sub AddButtonToRibbonPanel(ByVal button As ButtonDefinition, ByVal panelName As String,
                                      ByVal useLargeIcon As Boolean,
                                      ByVal placeOnSlideOut As Boolean)

        Dim ribbonPanels = GetRibbonPanelByDisplayName(panelName)


        ' The Contains check stops the same definition being tracked twice, so DeleteButtons
        ' deletes it only once.
        If Not _buttons.Contains(button) Then
            _buttons.Add(button)
        End If

        For Each rp In ribbonPanels
            If placeOnSlideOut Then
                rp.SlideoutControls.AddButton(button, useLargeIcon, True, "", False)
            Else
                rp.CommandControls.AddButton(button, useLargeIcon, True, "", False)
            End If
        Next
    End Sub
    Public Sub AddButtonToQuickAccessPanels(ByVal button As ButtonDefinition, ByVal panelNames As IEnumerable(Of String))
        panelNames.ToList.ForEach(Sub(pn)
                                      AddButtonToQuickAccessPanel(button, pn)
                                  End Sub)
    End Sub
    Public Sub AddButtonsToQuickAccessPanel(ByVal buttons As IEnumerable(Of ButtonDefinition), ByVal panelName As String)
        buttons.ToList.ForEach(Sub(button)
                                   AddButtonToQuickAccessPanel(button, panelName)
                               End Sub)
    End Sub

    ''' <summary>
    ''' Groups quick access buttons by panel name into one popup per group, rebuilding the popup
    ''' each time a button joins.
    ''' </summary>
    Public Sub AddButtonToQuickAccessPanel(ByVal button As ButtonDefinition, ByVal panelName As String)

        If Not _buttons.Contains(button) Then
            _buttons.Add(button)
        End If

        Dim presentation = False
        Dim zeroDoc = False
        Dim part = False
        Dim assembly = False
        Dim drawing = False

        Dim objectCollectionToAdd As ObjectCollection

        ' "Mixed" targets every ribbon except the zero-document one, "Quick New" targets all five,
        ' and a single ribbon name targets only that ribbon; any other name sets no flag, so the
        ' collection is tracked but shown nowhere.
        Select Case panelName
            Case RibbonPanelNameMixed
                presentation = True
                part = True
                assembly = True
                drawing = True
            Case RibbonNameAssembly
                assembly = True
            Case RibbonNameDrawing
                drawing = True
            Case RibbonNamePart
                part = True
            Case RibbonNamePresentation
                presentation = True
            Case RibbonNameZeroDoc
                zeroDoc = True
            Case RibbonPanelNameQuickNew
                presentation = True
                part = True
                assembly = True
                drawing = True
                zeroDoc = True
        End Select

        objectCollectionToAdd = App.TransientObjects.CreateObjectCollection

        ' First call for a panel name: the collection holds just this button, is shown at once and
        ' stored. Later calls first copy the stored items so the new button can be appended after
        ' them.
        If _quickAccessToolbars.ContainsKey(panelName) Then
            For Each i In _quickAccessToolbars.Item(panelName)
                objectCollectionToAdd.Add(i)
            Next
        Else
            objectCollectionToAdd.Add(button)
            AddButtonToQuickAccessToolbar(Nothing, objectCollectionToAdd, presentation, zeroDoc, part, assembly, drawing)
            _quickAccessToolbars.Add(panelName, objectCollectionToAdd)
            Exit Sub
        End If

        objectCollectionToAdd.Add(button)


        ' For "Quick New" holding A, adding B builds [A, B], deletes A's quick access controls,
        ' empties the stored collection, refills it with A and B, and re-adds it as a popup.
        DeleteObjectCollectionFromQuickAccess(_quickAccessToolbars.Item(panelName), presentation, zeroDoc, part, assembly, drawing)
        ' Removing from Count down to 1 keeps the remaining 1-based indexes valid while items are
        ' removed; the stored collection object is kept, only its contents change.
        For idx As Integer = _quickAccessToolbars.Item(panelName).Count To 1 Step -1
            _quickAccessToolbars.Item(panelName).Remove(idx)
        Next

        'fill them back in again
        For Each i In objectCollectionToAdd
            _quickAccessToolbars.Item(panelName).Add(i)
        Next

        AddObjectCollectionToQuickAccess(_quickAccessToolbars.Item(panelName), presentation, zeroDoc, part, assembly, drawing)

    End Sub
    ''' <summary>
    ''' Shows the collection as a popup on each ribbon whose flag is True, in the order drawing,
    ''' assembly, part, zero document, presentation.
    ''' </summary>
    Private Sub AddObjectCollectionToQuickAccess(ByVal objCol As ObjectCollection, ByVal addToPresentation As Boolean, ByVal addToZeroDoc As Boolean, ByVal addToPart As Boolean, ByVal addToAssembly As Boolean, ByVal addToDrawing As Boolean)
        If addToDrawing = True Then
            App.UserInterfaceManager.Ribbons.Item(RibbonNameDrawing).QuickAccessControls.AddButtonPopup(objCol, False, True, "", False)

        End If

        If addToAssembly = True Then
            App.UserInterfaceManager.Ribbons.Item(RibbonNameAssembly).QuickAccessControls.AddButtonPopup(objCol, False, True, "", False)
        End If

        If addToPart = True Then
            App.UserInterfaceManager.Ribbons.Item(RibbonNamePart).QuickAccessControls.AddButtonPopup(objCol, False, True, "", False)
        End If

        If addToZeroDoc = True Then
            App.UserInterfaceManager.Ribbons.Item(RibbonNameZeroDoc).QuickAccessControls.AddButtonPopup(objCol, False, True, "", False)
        End If

        If addToPresentation = True Then
            App.UserInterfaceManager.Ribbons.Item(RibbonNamePresentation).QuickAccessControls.AddButtonPopup(objCol, False, True, "", False)
        End If
    End Sub
    ''' <summary>
    ''' The flags choose which ribbons to clear; each item is looked up by InternalName, and errors
    ''' are suppressed so entries absent from a ribbon are skipped.
    ''' </summary>
    Private Sub DeleteObjectCollectionFromQuickAccess(ByVal objCol As ObjectCollection, ByVal addToPresentation As Boolean, ByVal addToZeroDoc As Boolean, ByVal addToPart As Boolean, ByVal addToAssembly As Boolean, ByVal addToDrawing As Boolean)
        'need these for the quick access toolbar
        'need these at the end because deleting the commandbars kills the quick access commands and all references to the commandbars
        On Error Resume Next

        For Each b In objCol
            If addToDrawing = True Then App.UserInterfaceManager.Ribbons.Item(RibbonNameDrawing).QuickAccessControls.Item(b.InternalName).Delete()
            If addToAssembly = True Then App.UserInterfaceManager.Ribbons.Item(RibbonNameAssembly).QuickAccessControls.Item(b.InternalName).Delete()
            If addToPart = True Then App.UserInterfaceManager.Ribbons.Item(RibbonNamePart).QuickAccessControls.Item(b.InternalName).Delete()
            If addToZeroDoc = True Then App.UserInterfaceManager.Ribbons.Item(RibbonNameZeroDoc).QuickAccessControls.Item(b.InternalName).Delete()
            If addToPresentation = True Then App.UserInterfaceManager.Ribbons.Item(RibbonNamePresentation).QuickAccessControls.Item(b.InternalName).Delete()
        Next

    End Sub
    ''' <summary>
    ''' Returns an empty list when no tracked panel has that display name.
    ''' </summary>
    Private Function GetRibbonPanelByDisplayName(panelName As String) As List(Of RibbonPanel)
        Return _ribbonPanels.FindAll(Function(ribbonPanel) ribbonPanel.DisplayName = panelName)
    End Function
    ''' <summary>
    ''' Panels are deleted before their tabs, then both tracking collections are emptied; registered
    ''' context-menu entries and the run-once guard are left as they are.
    ''' </summary>
    Public Sub Dispose()
        DeleteOnContextMenu()
        DeleteButtons()
        For Each p As RibbonPanel In _ribbonPanels
            p.Delete()
        Next
        For Each t As RibbonTab In _ribbonTabs.Values
            t.Delete()
        Next

        _ribbonPanels.Clear()
        _ribbonTabs.Clear()
    End Sub
    ''' <summary>
    ''' Declared without a type, so these are Object fields holding the enum member names; they
    ''' serve both as Ribbons collection keys and as Select Case labels in
    ''' AddButtonToQuickAccessPanel.
    ''' </summary>
    Public RibbonNameZeroDoc = Enums.Environment.ZeroDoc.ToString()
    Public RibbonNamePart = Enums.Environment.Part.ToString()
    Public RibbonNameDrawing = Enums.Environment.Drawing.ToString()
    Public RibbonNameAssembly = Enums.Environment.Assembly.ToString()
    Public RibbonNamePresentation = Enums.Environment.Presentation.ToString()
    ''' <summary>
    ''' Group names understood by AddButtonToQuickAccessPanel: "Mixed" for the four document
    ''' ribbons, "Quick New" for all five.
    ''' </summary>
    Public RibbonPanelNameMixed As String = "Mixed"
    Public RibbonPanelNameSaveCopyAs As String = "Save Copy As"
    Public RibbonPanelNameQuickNew As String = "Quick New"
End Class
End Namespace
