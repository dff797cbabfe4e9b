#Region "Imports"

Imports System.Windows
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Logic.Vault
#End Region

Namespace Views.Controls
Partial Public Class NumberingSchemeCombobox

    Public Property ViewModel As NumberingSchemeComboboxViewModel


#Region "Constructor"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Created after InitializeComponent, so the combobox and wrap panel already exist when the
        ' view model receives this control.
        ViewModel = New NumberingSchemeComboboxViewModel(Me)
        Me.DataContext = ViewModel
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

End Class
End Namespace
