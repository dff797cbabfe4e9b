' Code-behind that builds the control's view model, handing it the control itself, and makes that
' view model the binding source.
Imports System.Windows.Controls

Namespace Views.Controls
Partial Public Class QuickNewFolderNumberingSchemeCombobox

#Region " Properties "
  Public Property ViewModel As ViewModels.QuickNewFolderNumberingSchemeComboboxViewModel
#End Region

#Region " Constructor "
  Public Sub New()
    Me.InitializeComponent()
    ' Created after InitializeComponent, so the XAML-defined elements already exist when the view
    ' model receives the control.
    Me.ViewModel = New ViewModels.QuickNewFolderNumberingSchemeComboboxViewModel(Me)
    Me.DataContext = Me.ViewModel
  End Sub
#End Region

End Class
End Namespace
