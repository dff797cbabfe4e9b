' Bindable model that holds the quick-process menu containers; the PropertyChanged library's
' attribute makes reassigning the collection property raise the declared PropertyChanged event.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Models

Namespace Models
    <AddINotifyPropertyChangedInterface>
    Public Class QuickProcessConfiguration
        Implements INotifyPropertyChanged

        Public Sub New()
            ' Created empty up front, so adding containers never needs a Nothing check first.
            QuickProcessMenuContainers = New ObservableCollection(Of QuickProcessMenuContainer)
        End Sub

        Public Property QuickProcessMenuContainers As ObservableCollection(Of QuickProcessMenuContainer)

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class
End Namespace
