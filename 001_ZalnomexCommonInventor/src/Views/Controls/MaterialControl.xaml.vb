' Code-behind for a XAML control; it adds no members or behavior.
Namespace Views.Controls
Public Class MaterialControl
End Class
End Namespace
