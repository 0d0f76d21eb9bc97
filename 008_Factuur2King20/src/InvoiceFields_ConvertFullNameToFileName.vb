Imports System.IO
Public Class InvoiceFields_ConvertFullNameToFileName
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value IsNot Nothing Then
            If CStr(value) <> "" Then
                Dim _FileInfo As New FileInfo(CStr(value))
                ' Names over 50 characters keep their first and last 25 characters around an
                ' ellipsis, so a 60-character name loses its middle 10.
                If _FileInfo.Name.Length > 50 Then
                    Return String.Format("Factuur {0}...{1}", Left(_FileInfo.Name, 25), Right(_FileInfo.Name, 25))
                Else
                    Return "Factuur " & _FileInfo.Name
                End If
            End If
        End If
        ' Null or empty input gives an empty string, not a bare prefix.
        Return ""
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return System.Windows.DependencyProperty.UnsetValue
    End Function
End Class
