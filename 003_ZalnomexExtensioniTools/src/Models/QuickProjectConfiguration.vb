' Bindable model that holds the quick-project menu containers; the PropertyChanged library's
' attribute raises the declared event when the collection property is set to a new instance.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Models

Namespace Models
    <AddINotifyPropertyChangedInterface>
    Public Class QuickProjectConfiguration
        Implements INotifyPropertyChanged

        Public Sub New()
            ' Begins as an empty collection so callers can add containers without creating one.
            QuickProjectMenuContainers = New ObservableCollection(Of QuickProjectMenuContainer)
        End Sub
        Public Property QuickProjectMenuContainers As ObservableCollection(Of QuickProjectMenuContainer)

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class
End Namespace
