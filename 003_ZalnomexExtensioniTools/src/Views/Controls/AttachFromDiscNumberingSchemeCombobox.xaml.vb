' The code-behind creates its view model, passing itself in, and makes it the DataContext for
' bindings.
Namespace Views.Controls
Public Class AttachFromDiscNumberingSchemeCombobox
    Public Property ViewModel As ViewModels.AttachFromDiscNumberingSchemeComboboxViewModel

    Public Sub New()
        InitializeComponent()
        ViewModel = New iTools.ViewModels.AttachFromDiscNumberingSchemeComboboxViewModel(Me)
        DataContext = ViewModel
    End Sub

End Class
End Namespace
