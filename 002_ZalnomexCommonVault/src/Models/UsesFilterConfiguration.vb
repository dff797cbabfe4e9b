' Top-level holder of uses filter menu containers; the collection starts empty, and
' PropertyChanged is declared to satisfy INotifyPropertyChanged.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Models
Public Class UsesFilterConfiguration
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property UsesFilterMenuContainers As ObservableCollection(Of UsesFilterMenuContainer) = New ObservableCollection(Of UsesFilterMenuContainer)

#Region "Constructors"
    Public Sub New()

    End Sub
#End Region
End Class
End Namespace
