Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

	''' <summary>
	''' View model for the control that edits the text a string replacer item looks for, its
	''' replacement and how the two are compared.
	''' </summary>
	Public Class PathSchemeItemStringReplacerConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property Configuration As PathSchemeItemStringReplacer

		Private Property _compareMethods As ObservableCollection(Of CompareMethod)

		''' <summary>
		''' Both ways of comparing: Binary is case-sensitive, Text is not.
		''' </summary>
		Public ReadOnly Property CompareMethods As ObservableCollection(Of CompareMethod)
			Get
				If _compareMethods Is Nothing Then
					_compareMethods = New ObservableCollection(Of CompareMethod)
					For Each value As CompareMethod In [Enum].GetValues(GetType(CompareMethod))
						_compareMethods.Add(value)
					Next
				End If
				Return _compareMethods
			End Get
		End Property

		Public Sub New()
		End Sub

	End Class

End Namespace
