#Region "Imports"
#End Region

Namespace Factuur2King2._0
Partial Public Class MainWindow
End Class
End Namespace
