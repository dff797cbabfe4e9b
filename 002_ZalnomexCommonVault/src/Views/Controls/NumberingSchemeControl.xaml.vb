Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

	''' <summary>
	''' Picks a numbering scheme and its field inputs, and draws numbers from it: a host for the
	''' numbering scheme combo box, whose view model it hands out.
	''' </summary>
	Partial Public Class NumberingSchemeControl

		Public Sub New()
			InitializeComponent()
		End Sub

		''' <summary>
		''' The view model of the inner numbering scheme combo box (LoadSchemes, SelectedScheme,
		''' GenerateNumber).
		''' </summary>
		Public ReadOnly Property ViewModel As NumberingSchemeComboboxViewModel
			Get
				Return NumberingSchemeCombobox.ViewModel
			End Get
		End Property

	End Class

End Namespace
