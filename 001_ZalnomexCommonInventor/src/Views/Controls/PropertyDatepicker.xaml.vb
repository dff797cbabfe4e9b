' Binds a date picker to one named property of an Inventor PropertySet, with a view model as the
' data context. Initialize lets the view model load the property and disables the control if that
' throws. CommitValue writes the selected date back only when a real date is chosen.
Imports System.Windows
Imports System.Windows.Controls
Imports Inventor
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Inventor.Interfaces
Imports Zalnomex.Common.Inventor.ViewModels
Imports Zalnomex.Common.Services

Namespace Views.Controls
Public Class PropertyDatepicker
    Implements IInventorControlExtension2

    Public ViewModel As PropertyDatepickerViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New PropertyDatepickerViewModel
        Me.DataContext = ViewModel
    End Sub

    ''' <summary>
    ''' Takes no validation rule, unlike the other property controls, because the value is always a
    ''' date.
    ''' </summary>
    Public Overloads Sub Initialize(propertySet As PropertySet, propertyName As String)
        Try
            ViewModel.Initialize(Me, propertySet, propertyName)
            Me.IsEnabled = True
        Catch ex As Exception
            Me.IsEnabled = False
            Throw
        End Try
    End Sub

    Public Overridable Sub CommitValue() Implements IInventorControlExtension2.CommitValue
        ' Without a date, or when the date is Date.MinValue, nothing is written and the property
        ' keeps its old value.
        If ViewModel.SelectedDate.HasValue Then
            If ViewModel.SelectedDate.Value <> Date.MinValue Then
                Me.ViewModel.PropertySet(Me.ViewModel.PropertyName).Value = ViewModel.SelectedDate
            End If
        End If
    End Sub
End Class
End Namespace
