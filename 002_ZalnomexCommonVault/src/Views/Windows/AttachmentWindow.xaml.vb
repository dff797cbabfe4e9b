Imports System.Windows
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Windows
''' <summary>
''' Only hosts AttachmentCollectControl, which the XAML exposes publicly as AttachmentsControl.
''' </summary>
Public Class AttachmentWindow
	''' <summary>
	''' Erstellt eine neue Instanz der <see cref="AttachmentWindow"/>-Klasse.
	''' </summary>
	Public Sub New()
		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()
		' Fügen Sie nach dem Aufruf von InitializeComponent() Initialisierungen hinzu.
	End Sub

End Class
End Namespace
