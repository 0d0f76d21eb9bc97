''' <summary>
''' One line of the start screen's lists: an administration and how many invoices wait in it
''' (to process or to approve).
''' </summary>
Public Class AdmiFileCount
    Public Property KingAdministratiecode As String
    Public Property TotalToProcess As Integer
End Class
