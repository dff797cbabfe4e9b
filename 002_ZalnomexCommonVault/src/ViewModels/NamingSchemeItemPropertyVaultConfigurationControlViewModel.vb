' Holds a NamingSchemeItemPropertyVault model for a configuration control, along with a list of
' Vault property definitions sorted by display name to choose from. Assigning Configuration
' rebinds the model's PropertyDefinition to the list entry with the same DispName, so the selected
' value is an object the list actually contains.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace ViewModels

	Public Class NamingSchemeItemPropertyVaultConfigurationControlViewModel
		Implements INotifyPropertyChanged

#Region " Declarations "

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Private Property _configuration As NamingSchemeItemPropertyVault

		Public Property Configuration As NamingSchemeItemPropertyVault
			Get
				Return _configuration
			End Get
			Set(value As NamingSchemeItemPropertyVault)
				If Object.Equals(Me.Configuration, value) Then Return

				_configuration = value
				If _configuration IsNot Nothing Then
					' If the model has no definition, or none in the list shares its DispName,
					' PropertyDefinition becomes Nothing.
					_configuration.PropertyDefinition = Me.PropertyDefinitions.FirstOrDefault(Function(x As PropDef) x.DispName = _configuration.PropertyDefinition?.DispName)
				End If
			End Set
		End Property

		Private Property _propertyDefinitions As ObservableCollection(Of PropDef)

		Public ReadOnly Property PropertyDefinitions As ObservableCollection(Of PropDef)
			Get
				' The list is filled once, on first read, from VaultService. Definitions the
				' service gains later do not appear here.
				If _propertyDefinitions Is Nothing Then
					_propertyDefinitions = New ObservableCollection(Of PropDef)

					For Each propertyDefinition In VaultService.Instance.AllPropertyDefinitions.OrderBy(Function(x) x.DispName)
						_propertyDefinitions.Add(propertyDefinition)
					Next
				End If

				Return _propertyDefinitions
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New()

		End Sub

		Public Sub New(model As NamingSchemeItemPropertyVault)
			Configuration = model
		End Sub

#End Region

	End Class

End Namespace
