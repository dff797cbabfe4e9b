' Holds the state an entity list view binds to: the entities to show, the one currently selected,
' and flags for the checkbox and the category, type and state icons. Every member is an
' auto-property with an initial value, so a bound view reads these defaults until something
' assigns new ones.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	Public Class EntityListViewViewModel
		Implements INotifyPropertyChanged


		'*************************************************************************************
		'**** default
		'*************************************************************************************

#Region "default"
		Public Sub New()
		End Sub

		Public Sub New(ByVal mainControl As EntityListView)
		End Sub
#End Region

#Region "-- INotifyPropertyChanged --"
		'###########################################################################################
		' INotifyPropertyChanged
		'###########################################################################################

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

		'*************************************************************************************
		'**** Properties
		'*************************************************************************************

#Region "Properties"
		'###########################################################################################
		' Properties
		'###########################################################################################

		Public Property Entities As ObservableCollection(Of Entity) = New ObservableCollection(Of Entity)
		''' <summary>
		''' Starts as Nothing, so nothing is selected until a caller or binding assigns an entity
		''' from Entities.
		''' </summary>
		Public Property SelectedEntity As Entity
		''' <summary>
		''' Of the four display flags, only TypeIconVisible starts True; the checkbox and the
		''' category and state icons stay hidden unless a caller switches them on.
		''' </summary>
		Public Property EntityCheckboxVisible As Boolean = False
		Public Property CategoryIconVisible As Boolean = False

		Public Property TypeIconVisible As Boolean = True
		Public Property StateIconVisible As Boolean = False
#End Region

	End Class
End Namespace
