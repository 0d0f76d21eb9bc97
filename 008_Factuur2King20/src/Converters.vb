' Three one-way WPF value converters format bound values for display. Two of them turn a number
' into a two-decimal string, one plain and one with a currency symbol. The third maps a flag to
' element visibility. Each ConvertBack returns DependencyProperty.UnsetValue, so the binding never
' writes an edit back through these converters.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows

Public Class CheckInvoice_DecimalConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value IsNot Nothing Then
            ' VB's Format follows the thread's current culture, not the culture argument. With
            ' nl-NL set at startup, 1234.5 becomes "1.234,50". A null value shows as an empty
            ' string.
            Return Format(value, "N2")
        Else
            Return ""
        End If
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return DependencyProperty.UnsetValue
    End Function

End Class

Public Class CheckInvoice_DecimalToCurrencyConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value IsNot Nothing Then
            ' "C2" adds the current culture's currency symbol and keeps two decimals, with the
            ' same null-to-empty rule.
            Return Format(value, "C2")
        Else
            Return ""
        End If
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return DependencyProperty.UnsetValue
    End Function
End Class

Public Class CheckInvoice_BooleanToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value IsNot Nothing Then
            ' Only a value that converts to False collapses the element. Null and True both leave
            ' it Visible, and a value CBool cannot convert throws.
            If Not CBool(value) Then
                Return Visibility.Collapsed
            End If
        End If
        Return Visibility.Visible
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return DependencyProperty.UnsetValue
    End Function
End Class
