Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace Models
    ''' <summary>
    ''' Base of view models: change notification for their properties.
    ''' </summary>
    Public MustInherit Class ViewModelBase
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Raised only through OnPropertyChanged, because a derived class cannot raise a base class
        ''' event itself.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' From a setter, CallerMemberName supplies that property's name; passing Nothing
        ''' explicitly tells bindings that every property changed.
        ''' </summary>
        Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
