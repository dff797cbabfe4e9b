' Bindable model that holds the quick-new menu containers; the PropertyChanged library's attribute
' raises the declared event whenever the collection property is reassigned.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Models


Namespace Models
    <AddINotifyPropertyChangedInterface>
    Public Class QuickNewConfiguration
        Implements INotifyPropertyChanged

        Public Sub New()
            ' Starts empty rather than Nothing, so bindings and callers can add containers
            ' directly.
            QuickNewMenuContainers = New ObservableCollection(Of QuickNewMenuContainer)
        End Sub

        Public Property QuickNewMenuContainers As ObservableCollection(Of QuickNewMenuContainer)

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class
End Namespace
