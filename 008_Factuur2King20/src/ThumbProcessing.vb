''' <summary>
''' Single shared instance, created thread-safely by Lazy on first Instance access, carrying one
''' settable Boolean flag; the private constructor prevents other instances.
''' </summary>
Public NotInheritable Class ThumbProcessing

    Private Shared ReadOnly lazy As Lazy(Of ThumbProcessing) = New Lazy(Of ThumbProcessing)(Function() New ThumbProcessing)

    Public Shared ReadOnly Property Instance As ThumbProcessing
        Get
            Return lazy.Value
        End Get
    End Property

    Private Sub New()

    End Sub

    Public Property StopProcessingThumbs As Boolean

End Class
