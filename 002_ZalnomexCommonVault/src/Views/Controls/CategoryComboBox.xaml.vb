#Region "Imports"

Imports System.Windows
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Logic.Vault
#End Region

Namespace Views.Controls
Partial Public Class CategoryCombobox

    Public Property ViewModel As CategoryComboboxViewModel


#Region "Constructor"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Set as DataContext only after InitializeComponent, so the XAML bindings resolve against
        ' this view model.
        ViewModel = New CategoryComboboxViewModel()
        Me.DataContext = ViewModel
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

End Class
End Namespace
