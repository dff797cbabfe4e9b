' Configuration for a naming scheme made of an ordered list of scheme items. Assigned collections
' are passed through ConfigurationService.ToCommonConfigurations before being stored. Clone builds
' a new scheme with the same display name and clones each item into it.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services

Namespace Models
Public Class NamingSchemeBase
	Inherits ConfigurationBase

	Public Sub New(displayName As String)
		MyBase.New("NamingSchemeBase")

		Me.DisplayName = displayName

	End Sub

	Public Property SchemeItems As ObservableCollection(Of Object)
		Get

			' Lazily created, so reading SchemeItems never returns Nothing.
			If _schemeItems Is Nothing Then
				_schemeItems = New ObservableCollection(Of Object)

			End If
			Return _schemeItems

		End Get
		Set(value As ObservableCollection(Of Object))
			' Comparing against the getter means assigning Nothing when the field is unset still
			' stores Nothing. The next read then creates a fresh empty collection.
			If Object.Equals(SchemeItems, value) Then Return
			_schemeItems = value

			If _schemeItems IsNot Nothing Then
				_schemeItems = ConfigurationService.ToCommonConfigurations(_schemeItems)

			End If
			NotifyPropertyChanged

		End Set
	End Property
	Private WithEvents _schemeItems As ObservableCollection(Of Object)

	Public Function Clone() As NamingSchemeBase

		Dim existingItem = New NamingSchemeBase(DisplayName)
		For Each item In SchemeItems
			' The call is late-bound on Object, so it reaches the Clone of each item's runtime
			' type.
			existingItem.SchemeItems.Add(item.clone)

		Next
		Return existingItem

	End Function

End Class
End Namespace
