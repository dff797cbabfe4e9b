' Holds the choices for a property search box. The constructor loads the active property
' definitions for an entity class into VaultProperties, sorted by display name.
' SelectedVaultPropertyName lets a view bind by name, mapping to and from the selected item.
Imports System.ComponentModel
Imports INS = System.ComponentModel.INotifyPropertyChanged
Imports PCF = System.ComponentModel.PropertyChangedEventArgs
Imports System.Collections.ObjectModel
Imports VT = Zalnomex.Common.Vault

Namespace ViewModels

Public Class VaultPropertyForSearchControlViewModel : Implements INS

	Public Event PropertyChanged(obj As Object, e As PCF) _
		Implements INS.PropertyChanged

	Public Property VaultProperties As New ObservableCollection(Of Models.Controls.ComboBoxItems.PropertyDefinition)
	Public Property SelectedVaultProperty As Models.Controls.ComboBoxItems.PropertyDefinition
	Public Property SearchText As String = String.Empty
	Public Property HasSublist As Boolean = False

	Public Sub New(ByVal entityClassId As String)


		VT.Services.VaultService.Instance(entityClassId) _
			.Where(Function(pd) pd.IsAct) _
			.OrderBy(Function(pd) pd.DispName) _
			.Select(Function(pd) New Models.Controls.ComboBoxItems.PropertyDefinition(pd)) _
			.ToList _
			.ForEach(Sub(x) VaultProperties.Add(x))
	End Sub

	Property SelectedVaultPropertyName As String
		Get
			Return SelectedVaultProperty?.DisplayName
		End Get
		Set(ByVal value As String)
			' A name that matches nothing sets the selection to Nothing; if two items share a
			' display name, the first in sorted order is chosen.
			SelectedVaultProperty = VaultProperties _
				.FirstOrDefault(Function(x) x.DisplayName = value)
		End Set
	End Property

End Class
End Namespace
