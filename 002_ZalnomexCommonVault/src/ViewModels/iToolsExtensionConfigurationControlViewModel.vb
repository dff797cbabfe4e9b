Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Holds the configured iTools extensions shown by <see cref="iToolsExtensionConfigurationControl"/>.
	''' </summary>
	Public Class iToolsExtensionConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As iToolsExtensionConfigurationControl

		''' <summary>
		''' Entries are typed as Object, so any kind of extension can be listed, and the
		''' ObservableCollection notifies a bound list when entries are added or removed.
		''' </summary>
		Public Property Extensions As New ObservableCollection(Of Object)

		''' <summary>
		''' The control passes itself in, so the view model can reach the control it backs.
		''' </summary>
		Public Sub New(mainControl As iToolsExtensionConfigurationControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
