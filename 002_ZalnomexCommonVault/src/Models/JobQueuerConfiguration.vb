' Top-level settings holding an observable list of menu containers, with change notification added
' by the PropertyChanged weaver.
Imports System.Collections.ObjectModel
Imports PropertyChanged

Namespace Models
<AddINotifyPropertyChangedInterface>
Public Class JobQueuerConfiguration

    Property JobQueuerMenuContainers As New ObservableCollection(Of JobQueuerMenuContainer)
End Class
End Namespace
