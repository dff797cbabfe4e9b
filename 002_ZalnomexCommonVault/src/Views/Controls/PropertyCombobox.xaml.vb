Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Interfaces
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

	''' <summary>
	''' Combo box for a vault property whose values come from the property's list values; the
	''' entity's current value is always offered.
	''' </summary>
	Partial Public Class PropertyCombobox
		Implements IVaultControlExtension2

		Friend DataType As InputValidationRule

		Public Property PropertyName As String Implements IVaultControlExtension2.PropertyName

		Public Property Entity As IEntity Implements IVaultControlExtension2.Entity

		Public Property ViewModel As PropertyComboboxViewModel

		Public Sub New()
			InitializeComponent()
			' Created here because Initialize and Reload call into it without a check.
			ViewModel = New PropertyComboboxViewModel()
			Me.DataContext = ViewModel
		End Sub

		''' <summary>
		''' The arguments are kept first, so the view model and a later Reload find them.
		''' </summary>
		Public Sub Initialize(ent As IEntity, propertyName As String, Optional inputValidationRule As InputValidationRule = InputValidationRule.None, Optional propinst As PropInst = Nothing)
			Entity = ent
			Me.PropertyName = propertyName
			DataType = inputValidationRule
			ViewModel.Initialize(Me, ent, propertyName, inputValidationRule, propinst)
		End Sub

		''' <summary>
		''' Loads the list values and the entity's current value again, for the entity and property
		''' of the last Initialize.
		''' </summary>
		Public Sub Reload()
			ViewModel.Initialize(Me, Entity, PropertyName, DataType)
		End Sub

		''' <summary>
		''' The selected item's value; with no selection, the typed text converted by DataType.
		''' </summary>
		Public ReadOnly Property Value As Object Implements IVaultControlExtension.Value
			Get
				If ViewModel.SelectedItem IsNot Nothing Then Return ViewModel.SelectedItem.Value
				Return StringService.TextToDataType(If(PropertyCombobox.Text, String.Empty).Trim(), DataType)
			End Get
		End Property

		''' <summary>
		''' Empty: the value is read through Value by whoever saves the properties.
		''' </summary>
		Public Sub CommitValue() Implements IVaultControlExtension.CommitValue
		End Sub

	End Class

End Namespace
