' Holds a display name and numeric ID for one approval status.
Namespace ViewModel
    Public Class ApprovalStatus
        Public Property Name As String
        Public Property ID As Integer
    End Class
End Namespace
