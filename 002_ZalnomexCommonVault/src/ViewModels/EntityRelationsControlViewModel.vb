' Holds the visibility flags for the where-used, uses and properties parts of an entity relations
' control, all of which start visible. It also holds a reference to a tree view model.
Imports System.ComponentModel

Namespace ViewModels
	Public Class EntityRelationsControlViewModel
		Implements INotifyPropertyChanged

		'*************************************************************************************
		'**** PropertyChanged
		'*************************************************************************************

#Region "-- PropertyChanged --"

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

		'*************************************************************************************
		'**** Properties
		'*************************************************************************************

#Region "-- Properties --"
		Public Property WhereUsedVisible As Boolean = True

		Public Property UsesVisible As Boolean = True

		Public Property PropertiesVisible As Boolean = True

		''' <summary>
		''' Has no initializer, so it stays Nothing until a caller assigns one.
		''' </summary>
		Public Property EntityTreeviewViewModel As EntityTreeViewViewModel
#End Region
	End Class
End Namespace
