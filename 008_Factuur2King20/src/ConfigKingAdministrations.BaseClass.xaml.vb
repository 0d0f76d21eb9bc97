Partial Public Class ConfigKingAdministrations
    Inherits System.Windows.Controls.UserControl

End Class
