' Finds the grid's scroll content presenter by its template part name; TryCast gives Nothing when
' that element is not a ScrollViewer.
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid

Namespace Global.SELVINIA.Helpers
    Public Class GridControlHelper
        Public Shared Function GetScrollViewerGrid(ByVal gridControl As GridControl) As ScrollViewer
            Return TryCast(VisualHelper.FindElementByName(gridControl, "PART_ScrollContentPresenter"), ScrollViewer)
        End Function
    End Class
End Namespace
