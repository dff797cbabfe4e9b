Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils

Namespace ViewModels
	''' <summary>
	''' Holds one path typed in or browsed for; an empty path means the responsible folder.
	''' </summary>
	Public Class FilePathConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Key As String

		Private _browseCommand As RelayCommand
		Public ReadOnly Property BrowseCommand As RelayCommand
			Get
				Return If(_browseCommand, ProcessService.AssignCommand(_browseCommand, New RelayCommand(AddressOf Browse)))
			End Get
		End Property

		''' <summary>
		''' A cancelled dialog leaves the path as it is.
		''' </summary>
		Private Sub Browse()
			Dim folder = FileService.BrowseFolder("Select folder")
			If Not String.IsNullOrEmpty(folder) Then Key = folder
		End Sub

	End Class
End Namespace
