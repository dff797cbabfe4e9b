Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

	Public Class NamingSchemeItemVariableConfigurationControlViewModel
		Implements INotifyPropertyChanged

#Region " Declarations "

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As NamingSchemeItemVariable

		''' <summary>
		''' Backing store for VariableTypes; Nothing means the list has not been built yet, so the
		''' next read builds it.
		''' </summary>
		Private Property _variableTypes As ObservableCollection(Of NamingSchemeItemVariableType)

		''' <summary>
		''' Lazily filled with every NamingSchemeItemVariableType value in ascending value order; a
		''' new enum member appears here without further changes.
		''' </summary>
		Public Property VariableTypes As ObservableCollection(Of NamingSchemeItemVariableType)
			Get
				If _variableTypes Is Nothing Then
					_variableTypes = New ObservableCollection(Of NamingSchemeItemVariableType)
					' GetValues returns the values boxed in an untyped Array, so each item is
					' converted back to the enum type as it is added.
					Dim _variables As Array = [Enum].GetValues(GetType(NamingSchemeItemVariableType))
					For Each v In _variables
						_variableTypes.Add(v)
					Next
				End If
				Return _variableTypes
			End Get
			Set(value As ObservableCollection(Of NamingSchemeItemVariableType))
				' Assigning the current instance again does nothing.
				If Object.Equals(Me.VariableTypes, value) Then Return

				' The comparison above reads VariableTypes, which first builds the default list if
				' it is empty; assigning Nothing therefore clears the store, and the next read
				' rebuilds the full list.
				_variableTypes = value
			End Set
		End Property

#End Region

#Region " Constructors "

		''' <summary>
		''' Leaves Configuration as Nothing until a model is assigned.
		''' </summary>
		Public Sub New()

		End Sub

		Public Sub New(model As NamingSchemeItemVariable)
			' The model passed in becomes Configuration as given.
			Configuration = model
		End Sub

#End Region


	End Class

End Namespace
