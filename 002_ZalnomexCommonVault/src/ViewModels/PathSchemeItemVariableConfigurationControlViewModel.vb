Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

	''' <summary>
	''' View model for the control that picks which variable a path scheme item inserts.
	''' </summary>
	Public Class PathSchemeItemVariableConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As PathSchemeItemVariable

		Private Property _variableTypes As ObservableCollection(Of PathSchemeItemVariableType)

		''' <summary>
		''' Every value of PathSchemeItemVariableType, in value order.
		''' </summary>
		Public ReadOnly Property VariableTypes As ObservableCollection(Of PathSchemeItemVariableType)
			Get
				If _variableTypes Is Nothing Then
					_variableTypes = New ObservableCollection(Of PathSchemeItemVariableType)
					For Each value As PathSchemeItemVariableType In [Enum].GetValues(GetType(PathSchemeItemVariableType))
						_variableTypes.Add(value)
					Next
				End If
				Return _variableTypes
			End Get
		End Property

		Public Sub New()
		End Sub

	End Class

End Namespace
