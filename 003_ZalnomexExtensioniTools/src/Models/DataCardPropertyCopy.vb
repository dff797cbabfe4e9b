' Captures a Vault property definition and the current control value from a property view model,
' plus a Copy flag. The constructor casts the view model's property to DataCardPropertyVaultBase,
' so any other non-Nothing type throws InvalidCastException.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.ViewModels
Imports System.ComponentModel

Namespace Models
	Public Class DataCardPropertyCopy
		Implements INotifyPropertyChanged

#Region "Properties"
		Public Property Copy As Boolean
		Public Property Value As Object
		Public Property PropertyDefinition As PropDef
#End Region

#Region "Constructors"
		Public Sub New(dataCardPropertyViewModel As DataCardPropertyViewModel)
			Me.PropertyDefinition = CType(dataCardPropertyViewModel.DataCardProperty, DataCardPropertyVaultBase).PropertyDefinition
			Me.Value = dataCardPropertyViewModel.Control.Value
		End Sub
#End Region
		Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
	End Class
End Namespace
