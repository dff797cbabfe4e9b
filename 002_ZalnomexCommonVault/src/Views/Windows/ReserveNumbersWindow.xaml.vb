Imports Zalnomex.Common.Services

Namespace Views.Windows
Public Class ReserveNumbersWindow

    ''' <summary>
    ''' Sets no DataContext, so ReserveNumbersControl inherits none from this window.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        ProcessService.SetCurrentProcessAsWindowOwner(Me)

    End Sub

End Class
End Namespace
