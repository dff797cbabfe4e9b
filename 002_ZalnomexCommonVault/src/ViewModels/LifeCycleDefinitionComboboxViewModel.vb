' Supplies a bindable list of lifecycle definitions, filled from the shared VaultService instance
' on first read, together with a slot for the definition the user picks.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Services

Namespace ViewModels
Public Class LifeCycleDefinitionComboboxViewModel : Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Private Property _lifeCycleDefinitions As ObservableCollection(Of LfCycDef)
	Public Property LifeCycleDefinitions As ObservableCollection(Of LfCycDef)
		Get
			' The list is copied from the service only once, so later changes in the service are
			' not seen unless the setter replaces the collection.
			If _lifeCycleDefinitions Is Nothing Then
				_lifeCycleDefinitions = New ObservableCollection(Of LfCycDef)()
				For Each lifeCycleDefinition In VaultService.Instance.LifeCycleDefinitions
					_lifeCycleDefinitions.Add(lifeCycleDefinition)
				Next
			End If
			Return _lifeCycleDefinitions
		End Get
		Set
			If Equals(LifeCycleDefinitions, value) Then Return
			_lifeCycleDefinitions = value
		End Set
	End Property

	Public Property SelectedLifeCycleDefinition As LfCycDef

End Class
End Namespace
