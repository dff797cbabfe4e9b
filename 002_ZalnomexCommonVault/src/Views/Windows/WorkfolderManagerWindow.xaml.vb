Imports System.Windows
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Windows
''' <summary>
''' Interaktionslogik für WorkfolderManagerWindow.xaml
''' </summary>
Public Class WorkfolderManagerWindow
	''' <summary>
	''' Erstellt eine neue Instanz der <see cref="WorkfolderManagerWindow"/>-Klasse.
	''' </summary>
	''' <param name="selectedRootFolder">Der ausgewählte <see cref="Folder"/>, der als Root angenommen wird.</param>
	Public Sub New(selectedRootFolder As Folder)
		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

		' Fügen Sie nach dem Aufruf von InitializeComponent() Initialisierungen hinzu.
		WorkfolderManagerControl.ViewModel.RootFolder = selectedRootFolder

		' Makes the host application's main window the owner; in WPF an owned window stays above
		' its owner and is minimized and closed with it.
		ProcessService.SetCurrentProcessAsWindowOwner(Me)
	End Sub

End Class
End Namespace
