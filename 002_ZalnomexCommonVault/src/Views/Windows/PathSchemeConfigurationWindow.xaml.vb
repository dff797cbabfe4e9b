' Code-behind class that adds no members or logic to the window.
Namespace Views.Windows
Public Class PathSchemeConfigurationWindow

End Class
End Namespace
