Namespace Views.Controls
Public Class UsesFilterTabFolderControl

    Public Property ViewModel As ViewModels.UsesFilterTabFolderControlViewModel

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ViewModel = New ViewModels.UsesFilterTabFolderControlViewModel(Me)
        ' Set after the view model exists, so the DataContext is never Nothing.
        Me.DataContext = ViewModel

    End Sub

End Class
End Namespace
