Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits one <see cref="JobQueuerBase"/>.
	''' </summary>
	Public Class JobQueuerBaseConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' The queuer being edited, assigned from outside. Replacing it raises no PropertyChanged
		''' notice.
		''' </summary>
		Public Property Configuration As JobQueuerBase

	End Class
End Namespace
