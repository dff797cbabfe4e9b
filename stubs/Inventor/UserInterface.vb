' Stand-in for the CAD program's API: the user-interface objects (commands, ribbons, command bars,
' input events). They hold what the code gives them and raise nothing on their own; the built-in
' commands the project runs by name exist and act on the application's view.

Namespace Inventor

	Public Class CommandManager

		Friend Sub New(application As Application)
			ControlDefinitions = New ControlDefinitions(application)
			CommandCategories.List.Add(New CommandCategory("FWxContextMenuCategory"))
		End Sub

		Public ReadOnly Property ControlDefinitions As ControlDefinitions
		Public ReadOnly Property UserInputEvents As New UserInputEvents()
		Public ReadOnly Property CommandCategories As New CommandCategories()

	End Class

	Public Class ControlDefinitions
		Inherits ItemCollection(Of ControlDefinition)

		Private ReadOnly _application As Application

		''' <summary>The visibility toggles (shown at first) and view commands the project runs.</summary>
		Friend Sub New(application As Application)
			_application = application
			For Each name In {"AppAllWorkfeaturesCmd", "App3DSketchesVisibilityCmd", "AppSketchesVisibilityCmd", "AppSketchDimensionsVisibilityCmd", "App3DAnnotationsVisibilityCmd"}
				List.Add(New ButtonDefinition(Me, name, True))
			Next
			For Each name In {"AppIsometricViewCmd", "AppZoomAllCmd", "LoginCmdIntName"}
				List.Add(New ButtonDefinition(Me, name, False))
			Next
		End Sub

		Friend ReadOnly Property Application As Application
			Get
				Return _application
			End Get
		End Property

		''' <summary>An add-in's button; running it raises its OnExecute.</summary>
		Public Function AddButtonDefinition(displayName As String, internalName As String, classification As CommandTypesEnum, clientId As Object) As ButtonDefinition
			' A second definition with an internal name that is already present is added next to
			' the first in this stub, unlike Inventor, which fails the call on a duplicate
			' internal name.
			Dim definition As New ButtonDefinition(Me, internalName, False) With {.DisplayName = displayName, .ClientId = clientId}
			List.Add(definition)
			Return definition
		End Function

		Public Function AddMacroControlDefinition(macroName As String) As MacroControlDefinition
			Dim definition As New MacroControlDefinition(Me, macroName)
			List.Add(definition)
			Return definition
		End Function

		Friend Sub Remove(definition As ControlDefinition)
			List.Remove(definition)
		End Sub

		Friend Overrides Function Matches(entry As ControlDefinition, name As String) As Boolean
			Return entry.InternalName = name
		End Function

	End Class

	Public Class ControlDefinition

		Friend ReadOnly Owner As ControlDefinitions

		Public ReadOnly Property InternalName As String

		Friend Sub New(owner As ControlDefinitions, internalName As String)
			Me.Owner = owner
			Me.InternalName = internalName
		End Sub

		''' <summary>
		''' The base Execute does nothing here, so running a macro definition runs no macro in this
		''' stub, unlike Inventor, where Execute runs the command or macro the definition stands
		''' for.
		''' </summary>
		Public Overridable Sub Execute()
		End Sub

		Public Sub Delete()
			Owner.Remove(Me)
		End Sub

	End Class

	Public Class ButtonDefinition
		Inherits ControlDefinition

		Friend ReadOnly IsToggle As Boolean

		Friend Sub New(owner As ControlDefinitions, internalName As String, isToggle As Boolean)
			MyBase.New(owner, internalName)
			Me.IsToggle = isToggle
			Pressed = isToggle
		End Sub

		Public ReadOnly Property Pressed As Boolean
		Public Property DisplayName As String
		''' <summary>The add-in the button belongs to; Nothing for the application's own commands.</summary>
		Friend ClientId As Object

		Public Event OnExecute(context As NameValueMap)

		''' <summary>A toggle flips; the view commands turn or fit the active view; an add-in's button raises OnExecute.</summary>
		Public Overrides Sub Execute()
			If IsToggle Then
				_Pressed = Not _Pressed
				Return
			End If
			Dim view = Owner.Application.ActiveView
			Select Case InternalName
				Case "AppIsometricViewCmd" : If view IsNot Nothing Then view.Camera.Orientation = "isometric"
				Case "AppZoomAllCmd" : view?.Fit()
			End Select
			If ClientId IsNot Nothing Then RaiseEvent OnExecute(New NameValueMap())
		End Sub

	End Class

	Public Class MacroControlDefinition
		Inherits ControlDefinition

		Friend Sub New(owner As ControlDefinitions, macroName As String)
			MyBase.New(owner, macroName)
		End Sub

	End Class

	Public Class CommandCategories
		Inherits ItemCollection(Of CommandCategory)

		Friend Overrides Function Matches(entry As CommandCategory, name As String) As Boolean
			Return entry.InternalName = name
		End Function

	End Class

	Public Class CommandCategory
		Inherits ItemCollection(Of Object)

		Public ReadOnly Property InternalName As String

		Friend Sub New(internalName As String)
			Me.InternalName = internalName
		End Sub

		Public Sub Add(command As Object)
			List.Add(command)
		End Sub

		Friend Overrides Function Matches(entry As Object, name As String) As Boolean
			Return False
		End Function

	End Class

	Public Class UserInputEvents

		Friend Sub New()
		End Sub

		''' <summary>The signature the project's context-menu handler takes; the stand-in has no menus to raise it.</summary>
		Public Event OnContextMenu(selectionDevice As SelectionDeviceEnum, additionalInfo As NameValueMap, commandBar As CommandBar)

	End Class

	Public Class UserInterfaceManager

		Friend Sub New()
			For Each name In {"ZeroDoc", "Part", "Assembly", "Drawing", "Presentation"}
				Ribbons.List.Add(New Ribbon(name))
			Next
		End Sub

		Public ReadOnly Property Ribbons As New Ribbons()
		Public ReadOnly Property CommandBars As New CommandBars()

	End Class

	Public Class Ribbons
		Inherits ItemCollection(Of Ribbon)

		Friend Overrides Function Matches(entry As Ribbon, name As String) As Boolean
			Return entry.InternalName = name
		End Function

	End Class

	Public Class Ribbon

		Public ReadOnly Property InternalName As String
		Public ReadOnly Property QuickAccessControls As New CommandControls()
		Public ReadOnly Property RibbonTabs As New RibbonTabs()

		Friend Sub New(internalName As String)
			Me.InternalName = internalName
		End Sub

	End Class

	Public Class RibbonTabs
		Inherits ItemCollection(Of RibbonTab)

		Friend Overrides Function Matches(entry As RibbonTab, name As String) As Boolean
			Return entry.InternalName = name
		End Function

	End Class

	Public Class RibbonTab

		Friend Owner As RibbonTabs

		Public ReadOnly Property InternalName As String
		Public ReadOnly Property RibbonPanels As New RibbonPanels()

		Public Sub Delete()
			Owner?.List.Remove(Me)
		End Sub

	End Class

	Public Class RibbonPanels
		Inherits ItemCollection(Of RibbonPanel)

		Friend Overrides Function Matches(entry As RibbonPanel, name As String) As Boolean
			Return entry.InternalName = name
		End Function

	End Class

	Public Class RibbonPanel

		Friend Owner As RibbonPanels

		Public ReadOnly Property InternalName As String
		Public ReadOnly Property DisplayName As String
		Public ReadOnly Property CommandControls As New CommandControls()
		Public ReadOnly Property SlideoutControls As New CommandControls()

		Public Sub Delete()
			Owner?.List.Remove(Me)
		End Sub

	End Class

	''' <summary>Controls placed on a panel or quick-access bar, found again by their definition's name.</summary>
	Public Class CommandControls
		Inherits ItemCollection(Of CommandControl)

		Public Function AddButton(buttonDefinition As ButtonDefinition, Optional useLargeIcon As Boolean = False, Optional showText As Boolean = True, Optional targetControlInternalName As String = "", Optional insertBeforeTargetControl As Boolean = False) As CommandControl
			Return Place(buttonDefinition.InternalName, buttonDefinition, targetControlInternalName, insertBeforeTargetControl)
		End Function

		Public Function AddMacro(macroDefinition As MacroControlDefinition, Optional useLargeIcon As Boolean = False, Optional showText As Boolean = True, Optional targetControlInternalName As String = "", Optional insertBeforeTargetControl As Boolean = False) As CommandControl
			Return Place(macroDefinition.InternalName, macroDefinition, targetControlInternalName, insertBeforeTargetControl)
		End Function

		''' <summary>A popup of the collection's buttons; it answers to the first button's name.</summary>
		Public Function AddButtonPopup(buttonDefinitions As ObjectCollection, Optional useLargeIcon As Boolean = False, Optional showText As Boolean = True, Optional targetControlInternalName As String = "", Optional insertBeforeTargetControl As Boolean = False) As CommandControl
			Dim first = buttonDefinitions.List.OfType(Of ControlDefinition)().FirstOrDefault()
			Return Place(If(first?.InternalName, ""), buttonDefinitions, targetControlInternalName, insertBeforeTargetControl)
		End Function

		Private Function Place(internalName As String, content As Object, target As String, before As Boolean) As CommandControl
			Dim control As New CommandControl(Me, internalName, content)
			Dim index = If(String.IsNullOrEmpty(target), -1, List.FindIndex(Function(x) x.InternalName = target))
			If index < 0 Then
				List.Add(control)
			Else
				List.Insert(If(before, index, index + 1), control)
			End If
			Return control
		End Function

		Friend Overrides Function Matches(entry As CommandControl, name As String) As Boolean
			Return entry.InternalName = name
		End Function

	End Class

	Public Class CommandControl

		Private ReadOnly _owner As CommandControls
		Friend ReadOnly Content As Object

		Public ReadOnly Property InternalName As String

		Friend Sub New(owner As CommandControls, internalName As String, content As Object)
			_owner = owner
			Me.InternalName = internalName
			Me.Content = content
		End Sub

		Public Sub Delete()
			_owner.List.Remove(Me)
		End Sub

	End Class

	Public Class CommandBars
		Inherits ItemCollection(Of CommandBar)

		Public Function Add(displayName As String, internalName As String, Optional barType As CommandBarTypeEnum = CommandBarTypeEnum.kPopUpCommandBar) As CommandBar
			If List.Any(Function(x) x.InternalName = internalName) Then Throw New ArgumentException($"A command bar '{internalName}' exists already.", NameOf(internalName))
			Dim bar As New CommandBar(displayName, internalName)
			List.Add(bar)
			Return bar
		End Function

		Friend Overrides Function Matches(entry As CommandBar, name As String) As Boolean
			Return entry.InternalName = name
		End Function

	End Class

	Public Class CommandBar

		Public ReadOnly Property DisplayName As String
		Public ReadOnly Property InternalName As String
		Public ReadOnly Property Controls As New CommandBarControls()

		Friend Sub New(displayName As String, internalName As String)
			Me.DisplayName = displayName
			Me.InternalName = internalName
		End Sub

	End Class

	''' <summary>The buttons and popups of a command bar, placed before a 1-based position or at the end.</summary>
	Public Class CommandBarControls
		Inherits ItemCollection(Of Object)

		Public Sub AddButton(buttonDefinition As ButtonDefinition, Optional before As Integer = 0)
			Insert(buttonDefinition, before)
		End Sub

		Public Sub AddButtonPopup(commandBar As CommandBar, Optional temporary As Boolean = False, Optional before As Integer = 0)
			Insert(commandBar, before)
		End Sub

		Private Sub Insert(control As Object, before As Integer)
			If before >= 1 AndAlso before <= List.Count Then
				List.Insert(before - 1, control)
			Else
				List.Add(control)
			End If
		End Sub

		Friend Overrides Function Matches(entry As Object, name As String) As Boolean
			Return False
		End Function

	End Class

End Namespace
