' Backs a property text box: Initialize fills Text with a Vault property's value, then applies an
' input validation rule to the box's inner control. The value comes from the PropInst that is
' passed in, or is fetched through VaultService by entity and property name when none is given.
Imports INS = System.ComponentModel.INotifyPropertyChanged
Imports PCF = System.ComponentModel.PropertyChangedEventArgs
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Services.StringService
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Services

Namespace ViewModels
Public Class PropertyTextboxViewModel : Implements INS

	Public Property Text As String
	Public Property IsReadOnly As Boolean = False

	Public Event PropertyChanged(obj As Object, e As PCF) Implements INS.PropertyChanged

	Public Sub Initialize(ByVal VaultPropertyTextbox As PropertyTextbox,
	 ByVal ent As IEntity, ByVal propertyName As String,
	 ByVal inputValidationRule As InputValidationRule,
	 ByVal propinst As PropInst)

		If ent IsNot Nothing Then
			If propinst Is Nothing Then
				propinst = VaultService.Instance.GetPropertyValue(ent, propertyName)
			End If
			' A missing entity, a failed lookup or a null value all leave Text as an empty string.
			If propinst IsNot Nothing AndAlso propinst.Val IsNot Nothing Then
				Text = CStr(propinst.Val)
			Else
				Text = String.Empty
			End If
		Else
			Text = String.Empty
		End If
		SetInputValidationRule(VaultPropertyTextbox.PropertyTextbox, inputValidationRule)
	End Sub
End Class
End Namespace
