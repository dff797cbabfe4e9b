Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace ViewModels

	''' <summary>
	''' View model for the control that picks the vault property a path scheme item reads.
	''' </summary>
	Public Class PathSchemeItemPropertyVaultConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Private Property _configuration As PathSchemeItemPropertyVault

		Public Property Configuration As PathSchemeItemPropertyVault
			Get
				Return _configuration
			End Get
			Set(value As PathSchemeItemPropertyVault)
				If Object.Equals(_configuration, value) Then Return

				_configuration = value
				If _configuration IsNot Nothing Then
					' A loaded item holds its own copy of the definition. It is swapped for the entry
					' of PropertyDefinitions with the same display name, so the selector shows it; no
					' match leaves Nothing.
					_configuration.PropertyDefinition = PropertyDefinitions.FirstOrDefault(Function(x As PropDef) x.DispName = _configuration.PropertyDefinition?.DispName)
				End If
			End Set
		End Property

		Private Property _propertyDefinitions As ObservableCollection(Of PropDef)

		''' <summary>
		''' The vault's property definitions by display name, read once on first use.
		''' </summary>
		Public ReadOnly Property PropertyDefinitions As ObservableCollection(Of PropDef)
			Get
				If _propertyDefinitions Is Nothing Then
					_propertyDefinitions = New ObservableCollection(Of PropDef)
					For Each propertyDefinition In VaultService.Instance.AllPropertyDefinitions.OrderBy(Function(x) x.DispName)
						_propertyDefinitions.Add(propertyDefinition)
					Next
				End If
				Return _propertyDefinitions
			End Get
		End Property

		Public Sub New()
		End Sub

	End Class

End Namespace
