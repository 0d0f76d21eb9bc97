Partial Public Class StartScreen
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''LoginDialog Name Field
    '''</summary>
    Friend WithEvents LoginDialog As DevExpress.Xpf.WindowsUI.WinUIDialogService
    
    '''<summary>
    '''EditPassword Name Field
    '''</summary>
    Friend WithEvents EditPassword As DevExpress.Xpf.WindowsUI.WinUIDialogService
    
    '''<summary>
    '''SetSQLDialog Name Field
    '''</summary>
    Friend WithEvents SetSQLDialog As DevExpress.Xpf.WindowsUI.WinUIDialogService
    
    '''<summary>
    '''SetLicenseServerDialog Name Field
    '''</summary>
    Friend WithEvents SetLicenseServerDialog As DevExpress.Xpf.WindowsUI.WinUIDialogService
    
    '''<summary>
    '''ToProcessList Name Field
    '''</summary>
    Friend WithEvents ToProcessList As Global.System.Windows.Controls.ListBox
    
    '''<summary>
    '''ToApproveList Name Field
    '''</summary>
    Friend WithEvents ToApproveList As Global.System.Windows.Controls.ListBox
    
    '''<summary>
    '''ConfigTileLayoutControl2 Name Field
    '''</summary>
    Friend WithEvents ConfigTileLayoutControl2 As DevExpress.Xpf.LayoutControl.TileLayoutControl
    
    '''<summary>
    '''tileUser Name Field
    '''</summary>
    Friend WithEvents tileUser As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''ConfigTileLayoutControl Name Field
    '''</summary>
    Friend WithEvents ConfigTileLayoutControl As DevExpress.Xpf.LayoutControl.TileLayoutControl
    
    '''<summary>
    '''tileConfig Name Field
    '''</summary>
    Friend WithEvents tileConfig As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''tileWorkflow Name Field
    '''</summary>
    Friend WithEvents tileWorkflow As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''lblNewPDF8 Name Field
    '''</summary>
    Friend WithEvents lblNewPDF8 As Global.System.Windows.Controls.Label
    
    '''<summary>
    '''lblNewPDF9 Name Field
    '''</summary>
    Friend WithEvents lblNewPDF9 As Global.System.Windows.Controls.Label
    
    '''<summary>
    '''tileWorkflowApprover Name Field
    '''</summary>
    Friend WithEvents tileWorkflowApprover As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''tilePortalSync Name Field
    '''</summary>
    Friend WithEvents tilePortalSync As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''tileUBLSync Name Field
    '''</summary>
    Friend WithEvents tileUBLSync As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''cmbSelectKingconfig Name Field
    '''</summary>
    Friend WithEvents cmbSelectKingconfig As SELVINIA.Views.Extensions.MyComboBox
    
    '''<summary>
    '''refresh_creditors Name Field
    '''</summary>
    Friend WithEvents refresh_creditors As DevExpress.Xpf.Editors.ButtonEdit
    
    '''<summary>
    '''refresh_creditors2 Name Field
    '''</summary>
    Friend WithEvents refresh_creditors2 As DevExpress.Xpf.Editors.ButtonInfo
    
    '''<summary>
    '''tileLayoutControl1 Name Field
    '''</summary>
    Friend WithEvents tileLayoutControl1 As DevExpress.Xpf.LayoutControl.TileLayoutControl
    
    '''<summary>
    '''tile1 Name Field
    '''</summary>
    Friend WithEvents tile1 As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''lblNewPDF Name Field
    '''</summary>
    Friend WithEvents lblNewPDF As Global.System.Windows.Controls.Label
    
    '''<summary>
    '''tile2 Name Field
    '''</summary>
    Friend WithEvents tile2 As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''lblNewPDF1 Name Field
    '''</summary>
    Friend WithEvents lblNewPDF1 As Global.System.Windows.Controls.Label
    
    '''<summary>
    '''tile3 Name Field
    '''</summary>
    Friend WithEvents tile3 As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''tile5 Name Field
    '''</summary>
    Friend WithEvents tile5 As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''tile6 Name Field
    '''</summary>
    Friend WithEvents tile6 As DevExpress.Xpf.LayoutControl.Tile
    
    '''<summary>
    '''tile4 Name Field
    '''</summary>
    Friend WithEvents tile4 As DevExpress.Xpf.LayoutControl.Tile
    
End Class
