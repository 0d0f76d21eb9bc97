''' <summary>
''' A lazily created single instance that holds only a database location string for other code to
''' set and read.
''' </summary>
Public NotInheritable Class SetDatabaseLocationDialog
    Shared lazy As New System.Lazy(Of SetDatabaseLocationDialog)(Function() New SetDatabaseLocationDialog)

    Public Shared ReadOnly Property GetInstance() As SetDatabaseLocationDialog
        Get
            Return lazy.Value
        End Get
    End Property
    Private Sub New()

    End Sub
    Public Property DatabaseLocation As String

End Class
