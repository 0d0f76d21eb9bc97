''' <summary>
''' Layout only: filter editor above a debtor-name grid, no code-behind logic.
''' </summary>
Public Class FilterControlDialog

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
