' Binds a text box to one named property of an Inventor PropertySet, through a view model that is
' also the data context. Initialize lets the view model load the property under a validation rule
' and disables the control on failure. CommitValue parses the box's trimmed text into the view
' model's data type. Several properties pass through to the inner TextBox, so callers can
' configure it without touching the XAML.
Imports System.Windows
Imports System.Windows.Controls
Imports Inventor
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Inventor.Interfaces
Imports Zalnomex.Common.Inventor.ViewModels
Imports Zalnomex.Common.Services

Namespace Views.Controls
Public Class PropertyTextbox
    Implements IInventorControlExtension2

    Public ViewModel As PropertyTextboxViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New PropertyTextboxViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Overloads Sub Initialize(ByRef propertySet As PropertySet, propertyName As String, Optional inputValidationRule As InputValidationRule = InputValidationRule.Default)
        Try
            Me.ViewModel.Initialize(Me, propertySet, propertyName, inputValidationRule)
            Me.IsEnabled = True
        Catch ex As Exception
            Me.IsEnabled = False
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the inner TextBox's text directly. Non-blank text is trimmed and converted with
    ''' StringService.TextToDataType. Blank text writes 0 for IntegerNumber or FloatNumber, and
    ''' leaves other types unchanged.
    ''' </summary>
    Public Overridable Sub CommitValue() Implements IInventorControlExtension2.CommitValue
        If Not String.IsNullOrWhiteSpace(Me.PropertyTextbox.Text) Then
            Me.ViewModel.PropertySet(Me.ViewModel.PropertyName).Value = StringService.TextToDataType(Me.PropertyTextbox.Text?.Trim, ViewModel.DataType)
        Else
            If Me.ViewModel.DataType = InputValidationRule.IntegerNumber OrElse Me.ViewModel.DataType = InputValidationRule.FloatNumber Then
                Me.ViewModel.PropertySet(Me.ViewModel.PropertyName).Value = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exposes the inner XAML TextBox for settings that have no pass-through property here.
    ''' </summary>
    Public ReadOnly Property TextBox As System.Windows.Controls.TextBox
        Get
            Return PropertyTextbox
        End Get
    End Property

    ''' <summary>
    ''' Set this together with AcceptsReturn to get a multi-line editor.
    ''' </summary>
    Public Property TextWrapping As TextWrapping
        Get
            Return PropertyTextbox.TextWrapping
        End Get
        Set(value As TextWrapping)
            PropertyTextbox.TextWrapping = value
        End Set
    End Property

    Public Property AcceptsReturn As Boolean
        Get
            Return PropertyTextbox.AcceptsReturn
        End Get
        Set(value As Boolean)
            PropertyTextbox.AcceptsReturn = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the whole text before taking focus, so the first keystroke replaces the existing
    ''' value.
    ''' </summary>
    Public Sub FocusAndSelectAll()
        Me.PropertyTextbox.SelectAll()
        Me.PropertyTextbox.Focus()
    End Sub
End Class
End Namespace
