Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels

	''' <summary>
	''' Backs the dialog that picks the kind of path scheme item to add.
	''' DialogResult stays Cancel unless OK is clicked, so closing the window any other way
	''' counts as cancelled.
	''' </summary>
	Public Class PathSchemeItemAddWindowViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property DialogResult As DialogResult = DialogResult.Cancel

		Public Property MainWindow As PathSchemeItemAddWindow

		''' <summary>
		''' A new instance of every kind on offer.
		''' </summary>
		Public ReadOnly Property Items As New ObservableCollection(Of PathSchemeItemBase)(Services.ConfigurationService.GetNewPathSchemeItemsList())

		Public Property SelectedPathSchemeItem As PathSchemeItemBase

		''' <summary>
		''' The first kind on offer starts selected.
		''' </summary>
		Public Sub New(mainWindow As PathSchemeItemAddWindow)
			Me.MainWindow = mainWindow
			SelectedPathSchemeItem = Items.FirstOrDefault()
		End Sub

#Region "Commands"

		Private _okCommand As RelayCommand

		Public ReadOnly Property OkCommand As RelayCommand
			Get
				Return If(_okCommand, ProcessService.AssignCommand(_okCommand, New RelayCommand(AddressOf OkClick)))
			End Get
		End Property

		''' <summary>
		''' The result is set before Close, so a caller reading DialogResult after ShowDialog sees
		''' OK.
		''' </summary>
		Private Sub OkClick(parameter As Object)
			DialogResult = DialogResult.OK
			MainWindow.Close()
		End Sub

#End Region

	End Class

End Namespace
