Imports System.Windows
Imports DevExpress.Xpf.LayoutControl

Namespace Classes
    ''' <summary>
    ''' Attached property IsSelected for the tiles of a TileLayoutControl: a click on a tile marks
    ''' that tile as selected and every other tile of the control as not selected. Views style a
    ''' selected tile by this property.
    ''' </summary>
    Public Class TileSelectionHelper

        Public Shared ReadOnly IsSelectedProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsSelected", GetType(Boolean), GetType(TileSelectionHelper), New PropertyMetadata(False))

        Public Shared Function GetIsSelected(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(IsSelectedProperty))
        End Function

        Public Shared Sub SetIsSelected(element As DependencyObject, value As Boolean)
            element.SetValue(IsSelectedProperty, value)
        End Sub

        Public Sub New(tiles As TileLayoutControl)
            AddHandler tiles.TileClick, Sub(sender, e)
                                            For Each tile In tiles.Children.OfType(Of Tile)()
                                                tile.SetValue(IsSelectedProperty, tile Is e.Tile)
                                            Next
                                        End Sub
        End Sub

    End Class
End Namespace
