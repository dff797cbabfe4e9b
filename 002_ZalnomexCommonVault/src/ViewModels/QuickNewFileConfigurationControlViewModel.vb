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
	''' Edits the template a quick new file is copied from and the property that receives the new
	''' number.
	''' </summary>
	Public Class QuickNewFileConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As QuickNewFileConfigurationControl

		Private Property _configuration As QuickNewFile

		Public Property Configuration As QuickNewFile
			Get
				Return _configuration
			End Get
			Set(value As QuickNewFile)
				If Equals(_configuration, value) Then Return
				_configuration = value
				' The stored definition is swapped for the listed one of the same display name, so
				' the selector shows it. No match leaves Nothing.
				If _configuration IsNot Nothing AndAlso _configuration.PartNumberPropertyDefinition IsNot Nothing Then
					_configuration.PartNumberPropertyDefinition = PropertyDefinitions.FirstOrDefault(Function(x) x.DispName = _configuration.PartNumberPropertyDefinition.DispName)
				End If
			End Set
		End Property

		Private Property _propertyDefinitions As ObservableCollection(Of PropDef)

		''' <summary>
		''' The file property definitions by display name, read once on first use.
		''' </summary>
		Public ReadOnly Property PropertyDefinitions As ObservableCollection(Of PropDef)
			Get
				If _propertyDefinitions Is Nothing Then
					_propertyDefinitions = New ObservableCollection(Of PropDef)(VaultService.Instance.PropertyDefinitions("FILE").OrderBy(Function(x) x.DispName))
				End If
				Return _propertyDefinitions
			End Get
		End Property

		Public Sub New(mainControl As QuickNewFileConfigurationControl)
			Me.MainControl = mainControl
		End Sub

		Private _browseTemplateCommand As RelayCommand

		Public ReadOnly Property BrowseTemplateCommand As RelayCommand
			Get
				Return If(_browseTemplateCommand, ProcessService.AssignCommand(_browseTemplateCommand, New RelayCommand(AddressOf BrowseTemplate)))
			End Get
		End Property

		''' <summary>
		''' Cancelling the browse dialog keeps the current template.
		''' </summary>
		Private Sub BrowseTemplate()
			If Configuration Is Nothing Then Return
			Dim template = VaultService.Instance.BrowseFile()
			If template IsNot Nothing Then
				Configuration.Template = VaultService.Instance.Connection.WebServiceManager.DocumentService.GetFileById(template.EntityIterationId)
			End If
		End Sub

	End Class

End Namespace
