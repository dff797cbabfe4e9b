' Gives this user control its own view model, created in the constructor and set as the data
' context that the XAML bindings read from.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class LifeCycleDefinitionCombobox
    Inherits UserControl

    Public Property ViewModel As LifeCycleDefinitionComboboxViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New LifeCycleDefinitionComboboxViewModel
        Me.DataContext = Me.ViewModel

    End Sub


End Class
End Namespace
