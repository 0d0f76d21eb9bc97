Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Interop
Imports System.Xml
Imports System.Xml.Serialization

Namespace Extensions
''' <summary>
''' Stores a window's position as XML and restores it, for both WPF windows and Windows Forms forms.
''' </summary>
Public Module WindowExtensions
    #Region "Private::Properties"
    ''' <summary>
    ''' Serialization encoding
    ''' </summary>
    Private Property Encoding As System.Text.Encoding = New UTF8Encoding()

    ''' <summary>
    ''' Serializer
    ''' </summary>
    Private Property Serializer As XmlSerializer = New XmlSerializer(GetType(NativeMethods.WINDOWPLACEMENT))
    #End Region

    #Region "Public::Methods"
    ''' <summary>
    ''' Sets encapsulated <see cref="Window" /> placement to <param name="placementXml" />.
    ''' </summary>
    ''' <param name="window">Instance of <see cref="Window" />.</param>
    ''' <param name="placementXml"><see cref="Window" /> placement.</param>
    <Extension>
    Public Sub SetPlacement(window As Window, placementXml As String)
        ' An empty or null string leaves the window where it is.
        If Not String.IsNullOrEmpty(placementXml) Then
            ' The handle is zero until the WPF window's native window exists, so call this once
            ' the source is initialized.
            SetPlacement(New WindowInteropHelper(window).Handle, placementXml)
        End If
    End Sub

    ''' <summary>
    ''' Sets encapsulated <see cref="Form" /> placement to <param name="placementXml" />.
    ''' </summary>
    ''' <param name="form">Instance of <see cref="Form" />.</param>
    ''' <param name="placementXml"><see cref="Form" /> placement.</param>
    <Extension>
    Public Sub SetPlacement(form As Form, placementXml As String)
        If Not String.IsNullOrEmpty(placementXml) Then
            SetPlacement(form.Handle, placementXml)
        End If
    End Sub

    ''' <summary>
    ''' Gets encapsulated <see cref="Window" /> placement.
    ''' </summary>
    ''' <param name="window">Instance of <see cref="Window" />.</param>
    ''' <returns>
    ''' <see cref="Window" /> placement XML.
    ''' </returns>
    <Extension>
    Public Function GetPlacement(window As Window) As String
        Return GetPlacement(New WindowInteropHelper(window).Handle)
    End Function

    ''' <summary>
    ''' Gets encapsulated <see cref="Form" /> placement.
    ''' </summary>
    ''' <param name="form">Instance of <see cref="Form" />.</param>
    ''' <returns>
    ''' <see cref="Form" /> placement XML.
    ''' </returns>
    <Extension>
    Public Function GetPlacement(form As Form) As String
        Return GetPlacement(form.Handle)
    End Function
    #End Region

    #Region "Private::Methods"
    ''' <summary>
    ''' Sets <see cref="Window" /> placement to <param name="placementXml" />.
    ''' </summary>
    ''' <param name="windowHandle"><see cref="Window" /> handle.</param>
    ''' <param name="placementXml"><see cref="Window" /> placement XML.</param>
    Private Sub SetPlacement(windowHandle As IntPtr, placementXml As String)
        If String.IsNullOrEmpty(placementXml) Then
            Return
        End If

        Dim w As NativeMethods.WINDOWPLACEMENT
        Dim bytes = Encoding.GetBytes(placementXml)

        Try

            Using memoryStream = New MemoryStream(bytes)
                ' XmlSerializer reports malformed XML as InvalidOperationException, which is
                ' swallowed below; any other exception still propagates.
                w = DirectCast(Serializer.Deserialize(memoryStream), NativeMethods.WINDOWPLACEMENT)
            End Using

            ' SetWindowPlacement requires length to equal the struct size, so it is set here
            ' rather than taken from the XML.
            w.length = Marshal.SizeOf(GetType(NativeMethods.WINDOWPLACEMENT))
            ' Flags read from the XML are discarded; the placement is applied with none set.
            w.flags = 0
            ' A window saved while minimized comes back in the normal state instead of opening
            ' minimized.
            w.showCmd = If(w.showCmd = NativeMethods.ShowWindowCommands.ShowMinimized, NativeMethods.ShowWindowCommands.Normal, w.showCmd)
            NativeMethods.SetWindowPlacement(windowHandle, w)
        Catch e As InvalidOperationException
            'Parsing placement XML failed. Fail silently.
        End Try
    End Sub

    ''' <summary>
    ''' Gets <see cref="Window" /> placement.
    ''' </summary>
    ''' <param name="windowHandle"><see cref="Window" /> handle.</param>
    ''' <returns>
    ''' <see cref="Window" /> placement XML.
    ''' </returns>
    Private Function GetPlacement(windowHandle As IntPtr) As String
        Dim w As NativeMethods.WINDOWPLACEMENT
        w = New NativeMethods.WINDOWPLACEMENT
        NativeMethods.GetWindowPlacement(windowHandle, w)

        Using memoryStream = New MemoryStream()
            Using xmlTextWriter = New XmlTextWriter(memoryStream, System.Text.Encoding.UTF8)
                Serializer.Serialize(xmlTextWriter, w)

                Dim xmlBytes = memoryStream.ToArray()
                ' Decoded with the same UTF-8 encoding that SetPlacement uses to turn the string
                ' back into bytes.
                Dim placementXml = Encoding.GetString(xmlBytes)

                Return placementXml
            End Using
        End Using
    End Function
    #End Region
End Module
End Namespace
