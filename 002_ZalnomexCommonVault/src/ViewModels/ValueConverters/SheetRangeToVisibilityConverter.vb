' Shows a bound element only when an Inventor print range is the sheet range. A null value, and
' every other range, collapse the element.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace ViewModels.ValueConverters
    Public Class SheetRangeToVisibilityConverter
        Implements IValueConverter

        Private Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' A null binding value is caught here, before the cast below, and collapses the
            ' element.
            If value Is Nothing Then
                Return Visibility.Collapsed
            End If

            Dim range As Inventor.PrintRangeEnum = CType(value, Inventor.PrintRangeEnum)

            If range = Inventor.PrintRangeEnum.kPrintSheetRange Then
                Return Visibility.Visible
            End If

            Return Visibility.Collapsed
        End Function

        Private Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        End Function

    End Class
End Namespace
