' Binds a checkbox to one named property of an Inventor PropertySet, through a view model that is
' also the control's data context. Initialize hands the set, the name and a validation rule to the
' view model and disables the control if that fails. CommitValue later writes the view model's
' checked state back into the same property.
Imports System.Windows
Imports System.Windows.Controls
Imports Inventor
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Inventor.Interfaces
Imports Zalnomex.Common.Inventor.ViewModels
Imports Zalnomex.Common.Services

Namespace Views.Controls
Public Class PropertyCheckbox
    Implements IInventorControlExtension2

    Public ViewModel As PropertyCheckboxViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New PropertyCheckboxViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Overloads Sub Initialize(propertySet As PropertySet, propertyName As String, Optional inputValidationRule As InputValidationRule = InputValidationRule.Default)
        Try
            ViewModel.Initialize(Me, propertySet, propertyName, inputValidationRule)
            IsEnabled = True
        Catch ex As Exception
            IsEnabled = False
            ' Rethrows after disabling, so the caller still sees the failure while the control
            ' stays unusable.
            Throw
        End Try
    End Sub

    Public Overridable Sub CommitValue() Implements IInventorControlExtension2.CommitValue
        ' The Boolean IsChecked is assigned directly, with no text conversion.
        Me.ViewModel.PropertySet(Me.ViewModel.PropertyName).Value = Me.ViewModel.IsChecked
    End Sub
End Class
End Namespace
