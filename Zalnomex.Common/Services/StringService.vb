Imports System.Globalization
Imports System.Windows
Imports System.Windows.Input
Imports Zalnomex.Common.Enums

Namespace Services
    ''' <summary>
    ''' Text of property controls: conversion to the property's type and the input rule of the
    ''' control.
    ''' </summary>
    Public Class StringService

        ''' <summary>
        ''' The text as the type of the rule: Double for numbers, Integer for whole numbers, Date,
        ''' Boolean for yes/no, otherwise the text itself. Empty text gives 0, False, Nothing (no
        ''' date) or the empty text.
        ''' </summary>
        Public Shared Function TextToDataType(text As String, dataType As InputValidationRule) As Object
            Dim isEmpty = String.IsNullOrWhiteSpace(text)
            Select Case dataType
                Case InputValidationRule.Number
                    Return If(isEmpty, 0.0, Double.Parse(text, CultureInfo.CurrentCulture))
                Case InputValidationRule.WholeNumber
                    Return If(isEmpty, 0, Integer.Parse(text, CultureInfo.CurrentCulture))
                Case InputValidationRule.Date
                    If isEmpty Then Return Nothing
                    Return Date.Parse(text, CultureInfo.CurrentCulture)
                Case InputValidationRule.YesNo
                    If isEmpty Then Return False
                    Dim value As Boolean
                    If Boolean.TryParse(text, value) Then Return value
                    Return text.Equals("Yes", StringComparison.OrdinalIgnoreCase) OrElse text = "1"
                Case Else
                    Return If(text, String.Empty)
            End Select
        End Function

        ''' <summary>
        ''' Lets the text box or editable combo box take only characters that fit the rule:
        ''' digits and a minus sign for whole numbers, also the decimal separator for numbers.
        ''' Other rules take any text.
        ''' </summary>
        Public Shared Sub SetInputValidationRule(control As UIElement, inputValidationRule As InputValidationRule)
            Dim allowed As String
            Select Case inputValidationRule
                Case InputValidationRule.Number
                    allowed = "0123456789-" & CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                Case InputValidationRule.WholeNumber
                    allowed = "0123456789-"
                Case Else
                    Return
            End Select
            AddHandler control.PreviewTextInput, Sub(sender As Object, e As TextCompositionEventArgs)
                                                     e.Handled = e.Text.Any(Function(c) Not allowed.Contains(c))
                                                 End Sub
        End Sub

    End Class
End Namespace
