' Adds an attached Html property to a WPF WebBrowser, though the value is treated as a file path
' rather than markup. Each change navigates the browser to that file when it exists, and to a
' blank page otherwise.
Imports System.IO
Imports System.Windows

Public Class WebBrowserExtensions
    Public Shared ReadOnly HtmlProperty As DependencyProperty = DependencyProperty.RegisterAttached("Html", GetType(String), GetType(WebBrowserExtensions), New FrameworkPropertyMetadata(AddressOf OnHtmlChanged))

    <AttachedPropertyBrowsableForType(GetType(System.Windows.Controls.WebBrowser))>
    Public Shared Function GetHtml(d As System.Windows.Controls.WebBrowser) As String
        Return DirectCast(d.GetValue(HtmlProperty), String)
    End Function

    Public Shared Sub SetHtml(d As System.Windows.Controls.WebBrowser, ByVal value As String)
        d.SetValue(HtmlProperty, value)
    End Sub

    Private Shared Sub OnHtmlChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim WebBrowser = TryCast(d, System.Windows.Controls.WebBrowser)

        If WebBrowser IsNot Nothing Then
            ' A Nothing value leaves the current page as it is; only non-null values navigate.
            If e.NewValue IsNot Nothing Then
                Dim fileName = e.NewValue.ToString()
                ' VB's And evaluates both sides, so File.Exists also runs for the "Onbekend"
                ' marker. That marker or a path with no file leads to about:blank.
                If fileName <> "Onbekend" And File.Exists(fileName) Then
                    Try
                        WebBrowser.Source = New Uri(fileName)
                    Catch ex As ObjectDisposedException
                        ' Bug in webbrowser control on close of mainwindow.
                    End Try
                Else
                    Try
                        WebBrowser.Source = New Uri("about:blank")
                    Catch ex As ObjectDisposedException
                        ' Bug in webbrowser control on close of mainwindow.
                    End Try
                End If
            End If
        End If
    End Sub
End Class
