Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' View model of <see cref="EntityLinkedToControl"/>; it holds the control it belongs to.
	''' </summary>
	Public Class EntityLinkedToControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As EntityLinkedToControl

		Public Sub New(mainControl As EntityLinkedToControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
