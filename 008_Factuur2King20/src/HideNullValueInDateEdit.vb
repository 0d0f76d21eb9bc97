' Converts a date editor's bound DateTime value so that DateTime.MinValue shows as an empty field,
' and an empty field writes back as DateTime.MinValue.
Imports System.Globalization
Imports System.Windows.Data

Public Class HideNullValueInDateEdit
    Implements IValueConverter

#Region "Properties"

    Public ReadOnly Property Null As DateTime
        Get
            Return DateTime.MinValue
        End Get
    End Property

#End Region
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The boxed value is compared with MinValue; any other value, including Nothing, passes
        ' through unchanged.
        If Null.Equals(value) Then
            Return Nothing
        Else
            Return value
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Clearing the editor stores MinValue, so the round trip is symmetric.
        If value Is Nothing Then
            Return Null
        End If
        Return value
    End Function
End Class
