' Binds a combo box to one named property of an Inventor PropertySet, through a view model that is
' also the data context. Initialize lets the view model load the property and disables the control
' on failure. CommitValue reads the combo box's current text, not a view model value, and converts
' it to the view model's data type before writing it back.
Imports System.Windows
Imports System.Windows.Controls
Imports Inventor
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Inventor.Interfaces
Imports Zalnomex.Common.Inventor.ViewModels
Imports Zalnomex.Common.Services

Namespace Views.Controls
Public Class PropertyCombobox
    Implements IInventorControlExtension2

    Public ViewModel As PropertyComboboxViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New PropertyComboboxViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Overloads Sub Initialize(propertySet As PropertySet, propertyName As String, Optional inputValidationRule As InputValidationRule = InputValidationRule.Default)
        Try
            ViewModel.Initialize(Me, propertySet, propertyName, inputValidationRule)
            IsEnabled = True
        Catch ex As Exception
            IsEnabled = False
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to the inner XAML element named PropertyCombobox, so callers can allow free typing
    ''' without reaching into the template.
    ''' </summary>
    Public Property IsEditable As Boolean
        Get
            Return Me.PropertyCombobox.IsEditable
        End Get
        Set(value As Boolean)
            Me.PropertyCombobox.IsEditable = value
        End Set
    End Property

    Public Overridable Sub CommitValue() Implements IInventorControlExtension2.CommitValue
        ' Blank or whitespace-only text is never converted, because there is nothing to parse.
        If Not String.IsNullOrWhiteSpace(Me.PropertyCombobox.Text) Then
            ' Trims the text, then lets StringService.TextToDataType turn it into the type given
            ' by ViewModel.DataType.
            Me.ViewModel.PropertySet(Me.ViewModel.PropertyName).Value = StringService.TextToDataType(Me.PropertyCombobox.Text?.Trim, ViewModel.DataType)
        Else
            ' A blank entry writes 0 for IntegerNumber and FloatNumber. For any other data type
            ' the property keeps its previous value.
            If Me.ViewModel.DataType = InputValidationRule.IntegerNumber OrElse Me.ViewModel.DataType = InputValidationRule.FloatNumber Then
                Me.ViewModel.PropertySet(Me.ViewModel.PropertyName).Value = 0
            End If
        End If
    End Sub
End Class
End Namespace
