' Holds the configured pre-processors in an untyped ObservableCollection, so any object can be
' added; the PropertyChanged.Fody attribute raises change notification from the property setter.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports PropertyChanged

Namespace Models
<AddINotifyPropertyChangedInterface>
Public Class JobPreProcessorConfiguration
   Implements INotifyPropertyChanged

   Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
   Public Property JobPreProcessors As New ObservableCollection(Of Object)
#End Region
End Class
End Namespace
