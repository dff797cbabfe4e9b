Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

	''' <summary>
	''' Lists the configured iTools extensions and shows the settings controls of the selected one.
	''' The list is the configuration's own collection.
	''' </summary>
	Public Class iToolsExtensionConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As iToolsExtensionConfigurationControl

		Public Property Extensions As New ObservableCollection(Of Object)

		Public Property ExtensionControls As New ObservableCollection(Of Object)

		Private Property _selectedExtension As iToolsExtensionBase

		Public Property SelectedExtension As iToolsExtensionBase
			Get
				Return _selectedExtension
			End Get
			Set(value As iToolsExtensionBase)
				If Equals(_selectedExtension, value) Then Return
				_selectedExtension = value
				' The controls are rebuilt for the extension just selected; Nothing leaves none.
				ExtensionControls.Clear()
				If _selectedExtension IsNot Nothing Then
					For Each control In Services.ConfigurationService.ToCommonConfigurationControls(_selectedExtension)
						ExtensionControls.Add(control)
					Next
				End If
			End Set
		End Property

		Public Sub New(mainControl As iToolsExtensionConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class

End Namespace
