' Root of the job processor settings: one observable collection of JobProcessorContainer entries,
' created empty, with change notification woven in by the PropertyChanged.Fody attribute.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports PropertyChanged

Namespace Models

<AddINotifyPropertyChangedInterface>
Public Class JobProcessorConfiguration
   Implements INotifyPropertyChanged

   Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

   Public Property JobProcessorContainers As New ObservableCollection(Of JobProcessorContainer)

End Class
End Namespace
