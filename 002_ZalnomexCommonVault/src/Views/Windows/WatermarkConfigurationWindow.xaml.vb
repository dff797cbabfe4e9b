Imports System.Windows
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Windows
''' <summary>
''' Only hosts WatermarkConfigurationControl, which the XAML exposes publicly under the same name.
''' </summary>
Public Class WatermarkConfigurationWindow
	''' <summary>
	''' Erstellt eine neue Instanz der <see cref="WatermarkConfigurationWindow"/>-Klasse.
	''' </summary>
	Public Sub New()
		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

		' Fügen Sie nach dem Aufruf von InitializeComponent() Initialisierungen hinzu.
	End Sub

End Class
End Namespace
