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
	''' Edits the rules that copy one property's value into another, like
	''' <see cref="SetPropertiesConfigurationControlViewModel"/> does for fixed values.
	''' </summary>
	Public Class CopyPropertiesConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The control that this view model was constructed with.
		''' </summary>
		Public Property MainControl As CopyPropertiesConfigurationControl

		''' <summary>
		''' Backing field; it stays Nothing until the first read, which then asks
		''' VaultService.Instance once. Later changes in the vault are not picked up.
		''' </summary>
		Private _propertyDefinitions As ObservableCollection(Of PropDef)
		''' <summary>
		''' Every property definition of the vault, sorted by display name, built on first read.
		''' </summary>
		Public ReadOnly Property PropertyDefinitions As ObservableCollection(Of PropDef)
			Get
				If _propertyDefinitions Is Nothing Then
					' Ordered by DispName, so the comboboxes list definitions alphabetically.
					_propertyDefinitions = New ObservableCollection(Of PropDef)(VaultService.Instance.AllPropertyDefinitions.OrderBy(Function(x) x.DispName))
				End If
				Return _propertyDefinitions
			End Get
		End Property

		Private _copyProperties As New ObservableCollection(Of CopyProperty)
		''' <summary>
		''' The edited rules. Stored definitions are swapped for the listed ones of the same
		''' display name, so the comboboxes show them as selected.
		''' </summary>
		Public Property CopyProperties As ObservableCollection(Of CopyProperty)
			Get
				Return _copyProperties
			End Get
			Set(value As ObservableCollection(Of CopyProperty))
				' Handing in the same collection again skips the remapping.
				If Equals(_copyProperties, value) Then Return

				_copyProperties = value
				' A Nothing collection is stored as it is; AddCopyProperty and RemoveCopyProperty
				' then do nothing.
				If _copyProperties Is Nothing Then Return
				' Reading PropertyDefinitions here loads the list if it is not built yet.
				For Each copyProperty In _copyProperties
					Dim fromName = copyProperty.FromPropertyDefinition?.DispName
					Dim toName = copyProperty.ToPropertyDefinition?.DispName
					' Each definition is replaced by the listed one with the same display name; if
					' none matches, the rule's definition becomes Nothing, and if several match,
					' the first in sorted order wins.
					copyProperty.FromPropertyDefinition = PropertyDefinitions.FirstOrDefault(Function(x) x.DispName = fromName)
					copyProperty.ToPropertyDefinition = PropertyDefinitions.FirstOrDefault(Function(x) x.DispName = toName)
				Next
			End Set
		End Property

		Public Property SelectedCopyProperty As CopyProperty

		Public Sub New(mainControl As CopyPropertiesConfigurationControl)
			Me.MainControl = mainControl
		End Sub

		Private _addCopyPropertyCommand As RelayCommand
		Public ReadOnly Property AddCopyPropertyCommand As RelayCommand
			Get
				Return If(_addCopyPropertyCommand, ProcessService.AssignCommand(_addCopyPropertyCommand, New RelayCommand(AddressOf AddCopyProperty)))
			End Get
		End Property

		Private Sub AddCopyProperty()
			If CopyProperties Is Nothing Then Return

			' Adds a rule made by the default constructor and selects it, so its definitions are
			' picked afterwards in the comboboxes.
			CopyProperties.Add(New CopyProperty())
			SelectedCopyProperty = CopyProperties.Last()
		End Sub

		Private _removeCopyPropertyCommand As RelayCommand
		Public ReadOnly Property RemoveCopyPropertyCommand As RelayCommand
			Get
				Return If(_removeCopyPropertyCommand, ProcessService.AssignCommand(_removeCopyPropertyCommand, New RelayCommand(AddressOf RemoveCopyProperty)))
			End Get
		End Property

		Private Sub RemoveCopyProperty()
			If CopyProperties Is Nothing OrElse SelectedCopyProperty Is Nothing Then Return

			CopyProperties.Remove(SelectedCopyProperty)
			' The selection moves to the first remaining rule, or to Nothing when none are left.
			SelectedCopyProperty = CopyProperties.FirstOrDefault()
		End Sub

	End Class
End Namespace
