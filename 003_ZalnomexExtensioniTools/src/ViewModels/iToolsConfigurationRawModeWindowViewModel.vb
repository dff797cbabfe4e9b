' Backs a raw-mode window that moves the iTools configuration between the Vault and a JSON file on
' disc, all under one storage key. Saving to disc reads the stored collection from Vault data and
' serializes it. Uploading deserializes a typed collection from disc and saves it under that key.
' Clearing asks for confirmation and then overwrites the Vault option with an empty string. The
' constructor creates the VaultService whose connection the clear step depends on.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Extension.iTools.Models
Imports CommonConfigurationService = Zalnomex.Common.Services.ConfigurationService
Imports VaultConfigurationService = Zalnomex.Common.Vault.Services.ConfigurationService
Imports iToolsConfigurationService = Zalnomex.Extension.iTools.Services.ConfigurationService

Namespace ViewModels

	Public Class iToolsConfigurationRawModeWindowViewModel
		Implements INotifyPropertyChanged

#Region "Notify Property Changed"

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Property Changed"

		Protected Sub OnPropertyChanged(eventArgs As PropertyChangedEventArgs)
			RaiseEvent PropertyChanged(Me, eventArgs)
		End Sub

#End Region

#Region "Properties"

		Private _VaultService As VaultService
		Public Property VaultService As VaultService
			Get
				Return _VaultService
			End Get
			Set(value As VaultService)
				' Shared Object.Equals copes with Nothing on either side, so setting the same
				' instance again raises nothing.
				If Equals(_VaultService, value) Then Exit Property
				_VaultService = value
				' A change is also reported for ClearConfigurationCommand, because that command
				' acts through this service's connection; bindings to it re-read the property.
				OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ClearConfigurationCommand)))
				OnPropertyChanged(New PropertyChangedEventArgs(NameOf(VaultService)))
			End Set
		End Property

#End Region

#Region "Commands"

#Region "SaveConfigurationToDisc"

		Private _saveConfigurationToDiscCommand As RelayCommand
		Public ReadOnly Property SaveConfigurationToDiscCommand() As RelayCommand
			Get
				Return If(_saveConfigurationToDiscCommand, ProcessService.AssignCommand(_saveConfigurationToDiscCommand, New RelayCommand(Sub(x) SaveConfigurationToDisc())))
			End Get
		End Property

		Private Sub SaveConfigurationToDisc()
			' Read as a collection of plain Object so the stored content is exported as it is,
			' whereas uploading expects a typed iToolsConfiguration collection.
			Dim configList As ObservableCollection(Of Object) = VaultConfigurationService.GetVaultData(Of ObservableCollection(Of Object))(iToolsConfigurationService.iToolsConfigurationVaultStorageKey)

			' When the Vault holds no data for the key, a message naming the key is shown and
			' nothing is serialized.
			If configList IsNot Nothing Then
				CommonConfigurationService.SerializeToJsonString(configList)
			Else
				System.Windows.MessageBox.Show($"No iTools configurations found for current release {iToolsConfigurationService.iToolsConfigurationVaultStorageKey}",
								"No configuration found",
								MessageBoxButton.OK)
			End If
		End Sub

#End Region

#Region "UploadConfigurationToVault"

		Private _uploadConfigurationToVaultCommand As RelayCommand
		Public ReadOnly Property UploadConfigurationToVaultCommand() As RelayCommand
			Get
				Return If(_uploadConfigurationToVaultCommand, ProcessService.AssignCommand(_uploadConfigurationToVaultCommand, New RelayCommand(Sub(x) UploadConfigurationToVault())))
			End Get
		End Property

		Private Sub UploadConfigurationToVault()
			' No path is passed in; the configuration service decides what is read from disc.
			Dim configuration As ObservableCollection(Of iToolsConfiguration) = CommonConfigurationService.DeserializeJsonStringFromDisc(Of ObservableCollection(Of iToolsConfiguration))()

			' A Nothing result leaves the Vault untouched and shows no message, unlike the save
			' step.
			If configuration IsNot Nothing Then
				VaultConfigurationService.SaveVaultData(configuration, iToolsConfigurationService.iToolsConfigurationVaultStorageKey)
			End If

		End Sub

#End Region

#Region "ClearConfiguration"

		Private _clearConfigurationCommand As RelayCommand
		Public ReadOnly Property ClearConfigurationCommand() As RelayCommand
			Get
				Return If(_clearConfigurationCommand, ProcessService.AssignCommand(_clearConfigurationCommand, New RelayCommand(Sub(x) ClearConfiguration())))
			End Get
		End Property

		Private Sub ClearConfiguration()
			' The prompt shows VaultConfigurationService.Version, whereas the save message shows
			' the storage key.
			Dim result As MessageBoxResult = System.Windows.MessageBox.Show(String.Format("This will clear all iTools configurations for current release {0}", VaultConfigurationService.Version),
								   String.Format("Clear all iTools {0} configurations, proceed?", VaultConfigurationService.Version),
								   MessageBoxButton.YesNo,
								   MessageBoxImage.Exclamation)

			' Only Yes proceeds; any other answer keeps the stored option.
			If result = MessageBoxResult.Yes Then
				' This goes through the connection's web service directly rather than
				' VaultConfigurationService, and it stores an empty string under the key.
				VaultService.Connection.WebServiceManager.KnowledgeVaultService.SetVaultOption(iToolsConfigurationService.iToolsConfigurationVaultStorageKey, String.Empty)
			End If
		End Sub

#End Region

#End Region

#Region "Constructors"

		Public Sub New()
			' Assigning through the property raises PropertyChanged for both names, although no
			' handler can be attached yet during construction.
			VaultService = New VaultService(True)
		End Sub

#End Region

	End Class

End Namespace
