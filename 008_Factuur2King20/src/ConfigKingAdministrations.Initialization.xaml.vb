' Loads the control's compiled XAML resource into this instance at most once.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports Factuur2King.Objects
Imports SELVINIA.ViewModel.Interfaces
Imports SELVINIA.ViewModel.ViewModels

Partial Public Class ConfigKingAdministrations
    Inherits System.Windows.Controls.UserControl

#Region " Controls"

    ''' <summary>
    ''' Set before LoadComponent runs, so any later InitializeComponent call returns early, even if
    ''' the first load threw.
    ''' </summary>
    Private _contentLoaded As Boolean

    Public Sub InitializeComponent()
        If _contentLoaded Then Return
        _contentLoaded = True
        Dim resourceLocater As New System.Uri("/Factuur2King2.0;component/view/configkingadministrations.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

#Region "Accesrights"
#Region "Properties"

#End Region
#Region "Functions"

#End Region
#Region "Events"

#End Region
#End Region


#Region "Pridevik"
#Region "Properties"

#End Region
#Region "Functions"


#End Region
#Region "Events"

#End Region
#End Region

#End Region

End Class
