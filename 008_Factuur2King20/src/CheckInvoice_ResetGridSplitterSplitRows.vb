' A one-way WPF value converter that maps a nullable byte code to a string: null or 2 gives "0",
' any other code gives "7". ConvertBack returns DependencyProperty.UnsetValue, so nothing is
' written back to the source.
Imports System.Windows
Imports System.Windows.Data
Public Class CheckInvoice_ResetGridSplitterSplitRows
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return "0"
        Else
            ' CByte fails on values outside 0 to 255 or on text that isn't a number, for example
            ' 300.
            If CByte(value) = 2 Then
                Return "0"
            Else
                Return "7"
            End If
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return DependencyProperty.UnsetValue
    End Function
End Class
