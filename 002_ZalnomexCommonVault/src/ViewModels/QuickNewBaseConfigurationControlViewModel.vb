Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' Edits what every quick new entry shares: its icon, the category and the numbering scheme of
	''' the new file or folder, and whether its properties are edited after creation.
	''' </summary>
	Public Class QuickNewBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As QuickNewBaseConfigurationControl

		Public Property Categories As New ObservableCollection(Of Cat)

		Public Property NumberingSchemeNames As New ObservableCollection(Of String)

		Private Property _configuration As QuickNewBase

		Public Property Configuration As QuickNewBase
			Get
				Return _configuration
			End Get
			Set(value As QuickNewBase)
				If Equals(_configuration, value) Then Return
				_configuration = value

				Categories.Clear()
				NumberingSchemeNames.Clear()
				If _configuration Is Nothing Then Return

				' A folder entry creates a folder, every other entry a file; the choices are those
				' of that entity class.
				Dim entityClassId As String = If(TypeOf _configuration Is QuickNewFolder, "FLDR", "FILE")
				For Each category In VaultService.Instance.Categories(entityClassId).OrderBy(Function(x) x.Name)
					Categories.Add(category)
				Next
				For Each scheme In VaultService.Instance.NumberingSchemes(entityClassId).Where(Function(x) x.IsAct)
					NumberingSchemeNames.Add(scheme.Name)
				Next

				' The stored category is a copy; it is swapped for the listed one of the same name
				' so the selector shows it. No match leaves Nothing.
				If _configuration.Category IsNot Nothing Then
					_configuration.Category = Categories.FirstOrDefault(Function(x) x.Name = _configuration.Category.Name)
				End If
			End Set
		End Property

		Public Sub New(mainControl As QuickNewBaseConfigurationControl)
			Me.MainControl = mainControl
		End Sub

		Private _browseForQuickNewIconCommand As RelayCommand

		Public ReadOnly Property BrowseForQuickNewIconCommand As RelayCommand
			Get
				Return If(_browseForQuickNewIconCommand, ProcessService.AssignCommand(_browseForQuickNewIconCommand, New RelayCommand(AddressOf BrowseForQuickNewIcon)))
			End Get
		End Property

		''' <summary>
		''' The current icon is handed to the dialog and whatever it returns replaces it.
		''' </summary>
		Private Sub BrowseForQuickNewIcon()
			If Configuration Is Nothing Then Return
			Configuration.Icon = ImageService.BrowseForIcon(Configuration.Icon)
		End Sub

	End Class

End Namespace
