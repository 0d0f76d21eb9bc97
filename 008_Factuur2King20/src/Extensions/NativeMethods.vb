Imports System.Runtime.InteropServices

Namespace Extensions
    ''' <summary>
    ''' The Win32 window-placement calls of user32 that WindowExtensions uses to save and restore a
    ''' window's position. The structures are public so the placement can be stored as XML.
    ''' </summary>
    Friend NotInheritable Class NativeMethods

        Public Enum ShowWindowCommands As Integer
            Hide = 0
            Normal = 1
            ShowMinimized = 2
            Maximize = 3
        End Enum

        <StructLayout(LayoutKind.Sequential)>
        Public Structure POINT
            Public X As Integer
            Public Y As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

        <Serializable, StructLayout(LayoutKind.Sequential)>
        Public Structure WINDOWPLACEMENT
            Public length As Integer
            Public flags As Integer
            Public showCmd As ShowWindowCommands
            Public minPosition As POINT
            Public maxPosition As POINT
            Public normalPosition As RECT
        End Structure

        <DllImport("user32.dll")>
        Public Shared Function SetWindowPlacement(hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
        End Function

        <DllImport("user32.dll")>
        Public Shared Function GetWindowPlacement(hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
        End Function
    End Class
End Namespace
