' Checks imported invoices in a WPF screen: it shows the current invoice's PDF in an embedded
' browser, a thumbnail list for moving between invoices, a fields panel chosen by the active
' import process type, and a DevExpress grid of split rows that spread the invoice total over cost
' lines. Almost every handler reads the CheckInvoiceViewModel from DataContext and forwards to its
' collections, properties and commands, so that view model owns the data and this control only
' reacts to grid, keyboard and layout events. Several Shared flags (CancelAddingRow, UserEdited,
' FirstLaunch, IgnoreSelectionChange, AltKeyPressed, _splitRowHeight) carry state from one event
' to the next and are common to every instance of the control. Whenever the split grid is shown or
' hidden, or the control is resized, the layout handlers recompute the browser row height from the
' active window's height. Keyboard shortcuts, grid editing and the visible panels all depend on
' Singletons.ProcessType.Instance.ImportProcessType.
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.WindowsUI
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports DevExpress.Xpf.Core
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Common.API
Imports SELVINIA.Common.API.Microsoft
Imports SELVINIA.Views
Imports SELVINIA.Common.API.CAProducts
Imports System.Data.SqlClient
Imports SELVINIA.Views.Extensions
Imports SELVINIA.Common.API.NetSuite
Imports SELVINIA.Licensing
Imports SELVINIA.Common.API.Infoplaza
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports SELVINIA.Enums
Imports Factuur2King20.Factuur2King2._0

''' <summary>
''' The only thing Dispose releases is the shared file dialog; the view model cleanup is done by
''' ApplicationClosing, and the browser is disposed in the Unloaded handler.
''' </summary>
Public Class CheckInvoice
    Inherits UserControl
    Implements IDisposable

    ''' <summary>
    ''' Nothing in this class writes this field; the Loaded handler sets the view model's
    ''' SecondScreenLoaded property instead.
    ''' </summary>
    Public SecondScreenLoaded As Boolean = False
    ''' <summary>
    ''' Assigned in the constructor from DataContext, so each new instance overwrites the value for
    ''' all instances; the handlers below cast DataContext again rather than reading this field.
    ''' </summary>
    Public Shared ViewModel As ViewModel.CheckInvoiceViewModel

    ''' <summary>
    ''' Logger voor logbestand en in geval van debuggen
    ''' </summary>
    Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(CheckInvoice).ToString)

#Region "Local variables"

    ''' <summary>
    ''' Dialog box voor het openen van Excel bestanden
    ''' </summary>
    Public Shared selectFileName As New System.Windows.Forms.OpenFileDialog


    ''' <summary>
    ''' When True, InitNewRow does not ask the view model for a new split row. The constructor sets
    ''' it for the read-only process types, and ShowingEditor recomputes it each time an editor
    ''' opens.
    ''' </summary>
    Private Shared CancelAddingRow As Boolean = False

    ''' <summary>
    ''' Workaround om te voorkomen dat er umatig meerdere keren events gefired worden. En op die manier kan worden bewaakt dat er maar 1 keer actie iets wordt geadandeerd.
    ''' In het geval: Select header column "CONTEN" stond het event van Last_Record 2 keer op alle rijen, Waardoor er Property changed events werden geraised die niet zouden moeten.
    ''' Dat laatste zorgde ervoor dat bij het selecteren van de "Subtotal row" deze als bewerkte rij werd beschouwd en dus opnieuw moest worden gesplitst voor dat de facuur werd opgeslagen.
    ''' </summary>
    Private Shared UserEdited As Boolean = False


#End Region

    ''' <summary>
    ''' Set by CellValueChanged for the amount, VAT, ledger and VAT-included columns. The
    ''' CurrentItemChanged and CurrentColumnChanged handlers clear it after calling
    ''' ValueOfInterestToWorkflowChanged, so the workflow is notified once per edit, when the user
    ''' leaves the cell, and not on every keystroke.
    ''' </summary>
    Private valuechanged As Boolean = False


    Public Sub Dispose() Implements IDisposable.Dispose

        selectFileName.Dispose()


    End Sub

    Public Sub New()
        ' Deze aanroep is vereist door de Windows Form-ontwerpfunctie.
        InitializeComponent()

        ' The cast depends on InitializeComponent having set DataContext from XAML: a DataContext
        ' of Nothing gives Nothing here, and an object of another type throws.
        ViewModel = CType(Me.DataContext, ViewModel.CheckInvoiceViewModel)


        ' Resetting the shared flag here lets SizeChanged in show mode apply its fixed 700 px
        ' browser height once for each newly created control.
        FirstLaunch = True
        ' The fields panel depends on the process type. Approve, show and ZENNEDEX validation make the
        ' split grid read-only, hide the delete column and block new rows.
        If Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportInvoice OrElse
           Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLInvoice OrElse
           Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.EditWorkflowInvoice Then
            CheckInvoiceFieldsColumn.Content = New CheckInvoiceFields()
        ElseIf Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportSalesInvoice OrElse Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice Then
            CheckInvoiceFieldsColumn.Content = New CheckInvoiceFields_SalesInvoices()
        ElseIf Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ApproveInvoice Then
            CheckInvoiceFieldsColumn.Content = New CheckInvoiceFields_Approval()

            ' In approve mode the grid is only made editable again later, in the Loaded handler,
            ' when the approver field rights allow it, and even then this flag keeps InitNewRow
            ' from adding split rows.
            CancelAddingRow = True
            dgvSplitInvoiceRows.View.AllowEditing = False
            dgvSplitInvoiceRows.Columns("DeleteRow").Visible = False
        ElseIf Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ShowWorkflowInvoice Then
            CheckInvoiceFieldsColumn.Content = New CheckInvoiceFields_ShowInvoice()
            CancelAddingRow = True
            dgvSplitInvoiceRows.View.AllowEditing = False
            dgvSplitInvoiceRows.Columns("DeleteRow").Visible = False
        ElseIf Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ValidateZENNEDEXInvoice Then
            CheckInvoiceFieldsColumn.Content = New CheckInvoiceFields_ValidateZENNEDEXInvoices()
            CancelAddingRow = True
            dgvSplitInvoiceRows.View.AllowEditing = False
            dgvSplitInvoiceRows.Columns("DeleteRow").Visible = False
        End If

        ' When an existing workflow invoice is edited, the invoices pane is collapsed.
        If Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.EditWorkflowInvoice Then
            paneInvoices.Visibility = Visibility.Collapsed
        End If

        ' This hook lets the view model clean up on application shutdown even when Unloaded never
        ' runs; the Unloaded handler removes the hook again.
        AddHandler Me.Dispatcher.ShutdownStarted, AddressOf ApplicationClosing
    End Sub


    Private Sub ApplicationClosing(sender As Object, e As System.EventArgs)
        ' The visibility handler is detached first so that visibility changes during shutdown do
        ' not run its layout code, which looks up open windows. Any exception thrown by CleanUp is
        ' ignored.
        RemoveHandler Me.dgvSplitInvoiceRows.IsVisibleChanged, AddressOf Me.dgvSplitInvoiceRows_IsVisibleChanged
        Try
            CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).CleanUp(False, True)
        Catch ex As Exception

        End Try

    End Sub
    Private Sub TableView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles TableView.CellValueChanged
        ' While the header checkbox is recomputed, UserEdited is False, so the checkbox's Checked
        ' and Unchecked handlers do not push the new state back into every row.
        If e.Cell.Property = "RememberForThisCreditor" Then
            UserEdited = False
            Try
                checkallrows.IsChecked = True
                ' The loop stops one short of the last visible row, and the checkbox is left
                ' checked only if every row it inspects is True. Example: with 3 visible rows,
                ' rows 0 and 1 are read, and if row 1 reads "False" the box becomes unchecked.
                ' With a single visible row the loop never runs and the box stays checked.
                For i As Integer = 0 To dgvSplitInvoiceRows.VisibleRowCount - 2
                    If dgvSplitInvoiceRows.GetCellValue(i, "RememberForThisCreditor").ToString = "False" Then
                        checkallrows.IsChecked = False
                    End If
                Next
            Catch ex As Exception

            End Try
            UserEdited = True
        ElseIf e.Cell.Property = "LineTotal" Then
            valuechanged = True
        ElseIf e.Cell.Property = "LineVATTotal" Then
            valuechanged = True
        ElseIf e.Cell.Property = "LineLedgerNumber" Then
            valuechanged = True
        ElseIf e.Cell.Property = "VATIncluded" Then
            valuechanged = True
        End If
    End Sub

    Private Sub TableView_CellValueChanging(sender As Object, e As CellValueChangedEventArgs) Handles TableView.CellValueChanging
        ' PostEditor commits the editor's value to the row on every change, so the bound
        ' SplitInvoiceRow sees it right away instead of waiting until the cell loses focus.
        TryCast(sender, TableView).PostEditor()
    End Sub


    Private Sub TableView_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles TableView.InitNewRow
        ' The grid's new-item row is only backed by a view-model split row when adding rows is
        ' allowed at that moment.
        If Not CancelAddingRow Then
            CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).AddNewSplitRow()
        End If
    End Sub

    ''' <summary>
    ''' Methode die naar voorgaande row en kolom leest als de wijzigingsmodus start op de "new Row".
    ''' Enkel als het factuurtotaal en het splitinvoicevat zijn !"= 0.
    ''' </summary>
    Private Sub TableView_ShowingEditor(sender As Object, e As ShowingEditorEventArgs) Handles TableView.ShowingEditor
        If Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ApproveInvoice OrElse Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ShowWorkflowInvoice Then Exit Sub
        Dim View As TableView = DirectCast(sender, TableView)

        If View.DataControl.CurrentColumn.FieldName = "DeleteRow" Then
            Exit Sub
        End If

        ' Every editor opening starts with adding allowed; the flag is then set back to True only
        ' when the totals below already match.
        CancelAddingRow = False

        Dim SplitInvoiceVAT As Decimal
        ' The label text has its "€ " prefix stripped and is parsed with the current culture. If
        ' parsing fails the value stays 0, and that turns off the equality check below. Example:
        ' "€ 121,00" under a Dutch culture parses to 121.00.
        Decimal.TryParse(CStr(Me.FactuurtotaalValue.Content).Replace("€ ", ""), SplitInvoiceVAT)

        ' A missing InvoiceTotal on the current invoice counts as 0, which also turns off the
        ' equality check.
        Dim InvoiceVAT As Decimal = CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.GetValueOrDefault(0)

        'Als er (nog) geen (geldige) factuursom is ingevuld, wordt als prioriteit gesteld dat de gebruiker eerst daarmee verdergaat.
        If SplitInvoiceVAT <> 0 AndAlso InvoiceVAT <> 0 Then
            ' Example: label 121,00 and InvoiceTotal 121.00 give a difference of 0, so adding is
            ' blocked until the user confirms. Label 100,00 against 121.00 leaves adding allowed.
            If SplitInvoiceVAT - InvoiceVAT = 0 Then
                CancelAddingRow = True
            End If
        End If

        ' The row handle -2147483647 together with a Nothing row is the grid's new-item row, which
        ' has no data object yet.
        If e.RowHandle = -2147483647 AndAlso e.Row Is Nothing Then
            If Not CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).WarehouseTotalsAreEqual Then
                ' When the warehouse totals differ, no row is added, and these moves take focus
                ' away from the new-item row.
                View.MovePrevRow()
                View.MoveLastRow()
                View.MovePrevRow()
            Else
                If CancelAddingRow = True Then
                    ' The question defaults to No, so adding a zero-amount row needs an explicit
                    ' Yes.
                    Dim UserResult = MessageBoxServicePlatformExtensions.Show(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).MessageBoxService, String.Format("Het factuurtotaal en het totaal van de verdeelregels zijn gelijk aan elkaar.{0}Als u een nieuwe regel toevoegt wordt het regelbedrag van de nieuwe regel 0,00.{0}{0}Wilt u een nieuwe regel toevoegen?", vbCrLf), "Regelbedrag nieuwe regel wordt € 0,00", MessageBoxButton.YesNo, MessageBoxImage.Error, MessageBoxResult.No)
                    If UserResult = MessageBoxResult.Yes Then
                        CancelAddingRow = False
                    End If
                End If

                If CancelAddingRow = False Then
                    ' AddNewRow raises InitNewRow, and because the flag is now False, that handler
                    ' asks the view model for a new split row before the moves reposition focus.
                    View.AddNewRow()
                    View.MovePrevRow()
                    View.MoveLastRow()
                    View.MovePrevRow()
                End If
            End If
        End If
    End Sub

    Private Sub TableView_ShownEditor(sender As Object, e As EditorEventArgs) Handles TableView.ShownEditor
        Dim View As TableView = DirectCast(sender, TableView)

        If e.RowHandle = -2147483647 AndAlso e.Row Is Nothing Then
            If CancelAddingRow = False Then
                ' Once the editor is open on the new-item row and adding is allowed, focus jumps
                ' to the grid's second column.
                View.DataControl.CurrentColumn = dgvSplitInvoiceRows.Columns(1)
            End If
        End If
    End Sub

    Private Sub CheckInvoice_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim thisWindow As Window = Window.GetWindow(Me)

        ' Outside a window nothing is set up, including the CollectionChanged hook that controls
        ' the grid's visibility.
        If thisWindow Is Nothing Then
            Exit Sub
        Else
            If TypeOf thisWindow Is WorkflowInvoice Then
                ' Inside a WorkflowInvoice window the view model is marked as the second screen,
                ' and the normal layout group is hidden.
                CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SecondScreenLoaded = True

                layoutNormal.IsVisible = False
            End If
        End If

        'Add collectionchanged to draggable splitcosts variable
        AddHandler CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitInvoiceCollection.CollectionChanged, AddressOf SplitInvoiceCollection_CollectionChanged

        If Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ShowWorkflowInvoice OrElse
           Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ApproveInvoice Then
            ' Hidden, not Collapsed, so the Excel panel keeps its layout space in show and approve
            ' modes.
            ExcelPanelGroup.Visibility = Visibility.Hidden
        End If

        ' For this licence and custom-development combination in approve mode, editing is turned
        ' back on and each column listed in the approver field rights becomes read-only unless
        ' AllowedToEdit is set. Columns that are not listed keep their XAML setting, and field IDs
        ' with no matching column are skipped.
        If Singletons.SELVINIALicense.Instance.EnterpriseLicense AndAlso
            Singletons.CustomDevSingleton.Instance.IsDalvotorCustomDevActive AndAlso
           Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ApproveInvoice Then
            For Each approverFieldRight As WorkflowApproverFieldRights In CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).WorkflowApproverFieldRightsCollection
                ' AllowEditing is set inside the loop, so an empty rights collection leaves the
                ' grid read-only as the constructor left it.
                dgvSplitInvoiceRows.View.AllowEditing = True
                If Not dgvSplitInvoiceRows.Columns.Item(approverFieldRight.FieldID) Is Nothing Then dgvSplitInvoiceRows.Columns.Item(approverFieldRight.FieldID).ReadOnly = Not approverFieldRight.AllowedToEdit
            Next
        End If

    End Sub

    Private Sub CheckInvoice_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        If SELVINIA.Helpers.Logging.IsLoggingEnabled = True Then _logger.Info("DISPOSE BROWSER")

        ' The browser is disposed on every unload, and the shutdown hook is detached, so
        ' ApplicationClosing will no longer call CleanUp for this instance.
        InvoiceBrowser.Dispose()

        If SELVINIA.Helpers.Logging.IsLoggingEnabled = True Then _logger.Info("REMOVE HANDLER")

        RemoveHandler Me.Dispatcher.ShutdownStarted, AddressOf ApplicationClosing
        If SELVINIA.Helpers.Logging.IsLoggingEnabled = True Then _logger.Info("UNLOADED")
    End Sub

    '''<summary>Verander alle remember for creditor velden naar true</summary>
    Private Sub checkallrows_Checked(sender As Object, e As RoutedEventArgs) Handles checkallrows.Checked
        ' This only acts on real user clicks: the code that sets IsChecked itself clears
        ' UserEdited first. Unlike the check loops, this loop covers every visible row, including
        ' the last one.
        If UserEdited = True Then
            For i As Integer = 0 To dgvSplitInvoiceRows.VisibleRowCount - 1

                dgvSplitInvoiceRows.SetCellValue(i, "RememberForThisCreditor", 1)
            Next
        End If
    End Sub

    '''<summary>Verander alle remember for creditor velden naar false</summary>
    Private Sub checkallrows_Unchecked(sender As Object, e As RoutedEventArgs) Handles checkallrows.Unchecked
        If UserEdited = True Then
            ' Same guard as the Checked handler; it writes 0 into every visible row.
            For i As Integer = 0 To dgvSplitInvoiceRows.VisibleRowCount - 1
                dgvSplitInvoiceRows.SetCellValue(i, "RememberForThisCreditor", 0)
            Next
        End If
    End Sub

    Private Sub dgvSplitInvoiceRows_CurrentItemChanged(sender As Object, e As CurrentItemChangedEventArgs) Handles dgvSplitInvoiceRows.CurrentItemChanged
        ' Fires when focus moves to another split row, so a pending amount, VAT or ledger edit
        ' reaches the workflow once.
        If valuechanged = True Then
            CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).ValueOfInterestToWorkflowChanged()
            valuechanged = False
        End If
    End Sub

    Private Sub dgvSplitInvoiceRows_CurrentColumnChanged(sender As Object, e As CurrentColumnChangedEventArgs) Handles dgvSplitInvoiceRows.CurrentColumnChanged
        ' Same as the row handler, for moving to another column within the same row.
        If valuechanged = True Then
            CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).ValueOfInterestToWorkflowChanged()
            valuechanged = False
        End If
    End Sub

    ''' <summary>
    ''' Prefers an open ApproveInvoice window, then a WorkflowInvoice window, then MainWindow. It
    ''' returns Nothing when none of these is open, and the layout code sizes the browser against
    ''' the window it returns.
    ''' </summary>
    Private Function ActiveWindow() As Window
        If Application.Current.Windows.OfType(Of ApproveInvoice)().Count > 0 Then
            Return Application.Current.Windows.OfType(Of ApproveInvoice)().FirstOrDefault()
        Else
            If Application.Current.Windows.OfType(Of WorkflowInvoice)().Count > 0 Then
                Return Application.Current.Windows.OfType(Of WorkflowInvoice)().FirstOrDefault()
            Else
                Return Application.Current.Windows.OfType(Of MainWindow)().FirstOrDefault()
            End If
        End If
    End Function

    ''' <summary>
    ''' Shared: SizeChanged in show mode applies the fixed 700 px only while this is True, and
    ''' IsVisibleChanged clears it once the grid has become visible in show mode.
    ''' </summary>
    Private Shared FirstLaunch As Boolean = True


    '''<summary>Routine that checks if the "rememberforthiscreditor" field is checked in the grid. This field is especially used when splitting a costline accros multiple other costlines.</summary>
    Private Sub dgvSplitInvoiceRows_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles dgvSplitInvoiceRows.IsVisibleChanged

        ' The same header-checkbox recomputation as in CellValueChanged, done whenever the grid
        ' appears or disappears; UserEdited is turned back on at the end of the handler.
        UserEdited = False
        Try
            checkallrows.IsChecked = True
            For i As Integer = 0 To dgvSplitInvoiceRows.VisibleRowCount - 2
                If dgvSplitInvoiceRows.GetCellValue(i, "RememberForThisCreditor").ToString = "False" Then
                    checkallrows.IsChecked = False
                End If
            Next
        Catch ex As Exception

        End Try


        If Not CBool(e.NewValue) Then
            ' Before the split row collapses, its minimum height is remembered for the next time
            ' it shows, with a floor of 110. Example: MinHeight 150 stores 150, and MinHeight 100
            ' stores 110.
            _splitRowHeight = If(RowHeight.MinHeight > 110, RowHeight.MinHeight, 110)

            BrowserHeight.Height = New GridLength(1, GridUnitType.Star)
            RowHeight.Height = New GridLength(0, GridUnitType.Pixel)

            If Not ActiveWindow() Is Nothing Then
                'Als het window maximale grootte is, grotere statusbalk zodat minimale schaling nodig is.
                If ActiveWindow.WindowState = WindowState.Maximized Then
                    ' A maximized window leaves 71 px for its chrome, a normal window 55 px, and
                    ' the result is clamped at 0. Example: a maximized window with ActualHeight
                    ' 900 gives the browser 829 px.
                    BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 71 >= 0, ActiveWindow.ActualHeight - 71, 0), GridUnitType.Pixel)
                Else
                    BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 55 >= 0, ActiveWindow.ActualHeight - 55, 0), GridUnitType.Pixel)
                End If
            End If
        ElseIf CBool(e.NewValue) Then
            ' Keeps the remembered grid height at 110 or more before it is used in the height
            ' formula.
            If Not _splitRowHeight >= 110 Then _splitRowHeight = 110

            RowHeight.Height = New GridLength(1, GridUnitType.Star)
            RowHeight.MinHeight = 110

            If Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ShowWorkflowInvoice Then
                'For LiveApproval User Control size must be set to a fixed number, to prevent scroll overflow.
                BrowserHeight.Height = New GridLength(580, GridUnitType.Pixel)
                FirstLaunch = False
            Else
                If ActiveWindow.WindowState = WindowState.Maximized Then
                    ' The browser gets the window height minus the chrome and the split grid
                    ' height, clamped at 0. Example: maximized, 1000 px high, with _splitRowHeight
                    ' 150, gives 1000 - 81 - 150 = 769 px. A normal 800 px window gives 800 - 68 -
                    ' 150 = 582 px.
                    BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 81 - _splitRowHeight >= 0, ActiveWindow.ActualHeight - 81 - _splitRowHeight, 0), GridUnitType.Pixel)
                Else
                    BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 68 - _splitRowHeight >= 0, ActiveWindow.ActualHeight - 68 - _splitRowHeight, 0), GridUnitType.Pixel)
                End If
            End If

            ' The grid's MinHeight follows the remembered height, so the split row cannot shrink
            ' below what the user last had.
            dgvSplitInvoiceRows.MinHeight = _splitRowHeight
        End If

        UserEdited = True


    End Sub

    ''' <summary>
    ''' Shared across instances and only ever raised above its default of 110: by the grid's
    ''' SizeChanged and when the grid is hidden.
    ''' </summary>
    Private Shared _splitRowHeight As Double = 110

    '''<summary>Aanroep om size van declaraties te veranderen, schaalt mee.</summary>
    Private Sub CheckInvoice_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

        ' Any exception during resizing is caught and ignored, so the current heights simply stay
        ' in place.
        Try
            ' The grid-hidden branch repeats the sizing rules from IsVisibleChanged, except that
            ' in show mode the first resize uses a fixed 700 px browser height.
            If dgvSplitInvoiceRows.IsVisible = False Then
                BrowserHeight.Height = New GridLength(1, GridUnitType.Star)
                RowHeight.Height = New GridLength(0, GridUnitType.Pixel)
                If Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ShowWorkflowInvoice Then
                    If FirstLaunch Then
                        'For LiveApproval User Control size must be set to a fixed number, to prevent scroll overflow.
                        BrowserHeight.Height = New GridLength(700, GridUnitType.Pixel)
                        FirstLaunch = False
                    Else
                        If Not ActiveWindow() Is Nothing Then
                            'Als het window maximale grootte is, grotere statusbalk zodat minimale schaling nodig is.
                            If ActiveWindow.WindowState = WindowState.Maximized Then
                                BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 71 >= 0, ActiveWindow.ActualHeight - 71, 0), GridUnitType.Pixel)
                            Else
                                BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 55 >= 0, ActiveWindow.ActualHeight - 55, 0), GridUnitType.Pixel)
                            End If
                        End If
                    End If
                Else
                    If Not ActiveWindow() Is Nothing Then
                        'Als het window maximale grootte is, grotere statusbalk zodat minimale schaling nodig is.
                        If ActiveWindow.WindowState = WindowState.Maximized Then
                            BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 71 >= 0, ActiveWindow.ActualHeight - 71, 0), GridUnitType.Pixel)
                        Else
                            BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 55 >= 0, ActiveWindow.ActualHeight - 55, 0), GridUnitType.Pixel)
                        End If
                    End If
                End If

            ElseIf dgvSplitInvoiceRows.IsVisible = True Then
                ' The grid-visible branch uses the same formula as IsVisibleChanged: window height
                ' minus 81 or 68 minus _splitRowHeight, clamped at 0.
                If Not ActiveWindow() Is Nothing Then
                    'Als het window maximale grootte is, grotere statusbalk zodat minimale schaling nodig is.
                    If ActiveWindow.WindowState = WindowState.Maximized Then
                        BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 81 - _splitRowHeight >= 0, ActiveWindow.ActualHeight - 81 - _splitRowHeight, 0), GridUnitType.Pixel)
                    Else
                        BrowserHeight.Height = New GridLength(If(ActiveWindow.ActualHeight - 68 - _splitRowHeight >= 0, ActiveWindow.ActualHeight - 68 - _splitRowHeight, 0), GridUnitType.Pixel)
                    End If
                End If

                dgvSplitInvoiceRows.MinHeight = _splitRowHeight
            End If
        Catch ex As Exception

        End Try
    End Sub

    '''<summary>Wat gebeurt er wanneer de rijhoogte wordt aangepast...</summary>
    Private Sub dgvSplitInvoiceRows_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles dgvSplitInvoiceRows.SizeChanged
        ' The value recorded is RowHeight.MinHeight, not the grid's new size, and only when it
        ' exceeds the 110 floor.
        If RowHeight.MinHeight > 110 Then
            _splitRowHeight = RowHeight.MinHeight
        End If
    End Sub

#Region "Attach File / PDF Browser"

    Private Sub AttachFileButton_Click(sender As Object, e As RoutedEventArgs)
        ' The shared dialog is reused for every attach action and is disposed when the Using block
        ' ends.
        Using selectFileName

            selectFileName.FileName = ""
            selectFileName.Filter = "PDF Facturen (*.pdf)|*.pdf|Alle Bestanden (*.*)|*.*"

            ' The dialog opens in the folder of the current PDF when a location is already known.
            If Not String.IsNullOrWhiteSpace(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation) Then
                selectFileName.InitialDirectory = System.IO.Path.GetDirectoryName(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation)
            End If

            Dim DialogResult As System.Windows.Forms.DialogResult = selectFileName.ShowDialog
            If DialogResult = System.Windows.Forms.DialogResult.OK Then
                ' A chosen path that no longer exists leaves the file picker visible instead of
                ' the browser.
                If System.IO.File.Exists(selectFileName.FileName) Then
                    'Daartoe moet je eerst de InvoiceCollectionView.View.CurrentItem updaten?! Dit is werken in disconnected mode. Als je eerst alleen de pdflocation bijwerkt in de DB, dan hoef je de currentitem niet te updaten, omdat 
                    'de datacontext nog steeds connected is. En dan mis je het openen van de pdf file?
                    CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation = selectFileName.FileName
                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).WebbrowserVisible = Visibility.Visible
                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SelectInvoiceFileVisible = Visibility.Hidden
                    ' CheckPDFMatch decides which path is finally shown; an empty result means no
                    ' match.
                    Dim PDFLoc = CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).CheckPDFMatch(selectFileName.FileName)
                    If Not PDFLoc = "" Then
                        CType(Me.WaitIndicator.LoadingChild, WebBrowser).Source = New Uri(PDFLoc)
                        CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation = PDFLoc
                        CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).WebbrowserVisible = Visibility.Visible
                        CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SelectInvoiceFileVisible = Visibility.Hidden
                    Else
                        CType(Me.WaitIndicator.LoadingChild, WebBrowser).Source = New Uri("about:blank")
                        ' "Onbekend" is the same marker that LoadPDFInBrowser treats as having no
                        ' PDF, so a later load also shows the picker.
                        CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation = "Onbekend"
                        CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).WebbrowserVisible = Visibility.Hidden
                        CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SelectInvoiceFileVisible = Visibility.Visible
                    End If
                Else
                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).WebbrowserVisible = Visibility.Hidden
                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SelectInvoiceFileVisible = Visibility.Visible
                End If
            Else
                CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).WebbrowserVisible = Visibility.Hidden
                CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SelectInvoiceFileVisible = Visibility.Visible
            End If
        End Using
    End Sub

#End Region


    ''' <summary>
    ''' Raised while the thumbnail selection is being reset from code, so the nested
    ''' SelectionChanged does not call GoToInvoice again.
    ''' </summary>
    Private Shared IgnoreSelectionChange As Boolean = False

    Private Sub InvoiceThumbs_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles InvoiceThumbs.SelectionChanged
        Try
            If InvoiceThumbs.SelectedItem Is Nothing = False Then
                If CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).LoadingFinished AndAlso Not IgnoreSelectionChange Then
                    ' When GoToInvoice refuses the move, the thumbnail selection is put back on
                    ' the invoice that is still current. Example: the user clicks thumbnail 3,
                    ' GoToInvoice returns False, and the current invoice sits at index 1 of
                    ' InvoiceCollection, so SelectedIndex becomes 1.
                    If Not CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).GoToInvoice(CType(InvoiceThumbs.SelectedItem, Invoice)) Then
                        Dim CopyTargetCheck As Integer = 0
                        IgnoreSelectionChange = True

                        CopyTargetCheck = CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollection.IndexOf(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice))
                        InvoiceThumbs.SelectedIndex = CopyTargetCheck
                        IgnoreSelectionChange = False
                    End If

                    ' The PDF of whatever invoice is now current is reloaded, whether or not the
                    ' navigation succeeded.
                    LoadPDFInBrowser()
                End If
            Else
                ' With no thumbnail selected, the browser is blanked. Exceptions in this handler
                ' are ignored.
                CType(Me.WaitIndicator.LoadingChild, WebBrowser).Source = New Uri("about:blank")
            End If
        Catch
        End Try
    End Sub

    Private Sub InvoiceBulkActions_Click(sender As Object, e As RoutedEventArgs)

        ' With no action chosen, nothing happens. The selected thumbnails are copied into a new
        ' list before being attached to the action, and the view model is only called when at
        ' least one invoice is selected.
        If Not BulkActionDropdown.SelectedItem Is Nothing Then
            Dim AddedInvoices As New List(Of Invoice)
            For Each item As Invoice In InvoiceThumbs.SelectedItems
                AddedInvoices.Add(item)
            Next

            Dim SelectedAction As InvoiceBulkAction = CType(BulkActionDropdown.SelectedItem, InvoiceBulkAction)
            SelectedAction.InvoicesCollection = AddedInvoices

            If SelectedAction.InvoicesCollection.Count > 0 Then CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).DeleteInvoicesInBulk(SelectedAction)
        End If

    End Sub

    ''' <summary>
    ''' Loads the current invoice's PDFLocation first and falls back to KingPDFLocation. Each path
    ''' must not be "Onbekend", must not be empty and must exist; VB treats Nothing as equal to "".
    ''' When neither path qualifies, the view model shows the file picker instead of the browser.
    ''' </summary>
    Private Sub LoadPDFInBrowser()
        If Not CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice) Is Nothing Then
            If SELVINIA.Helpers.Logging.IsLoggingEnabled = True Then _logger.Info("START LOADING INVOICE " & CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID & " FROM " & CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)

            CType(Me.WaitIndicator.LoadingChild, WebBrowser).Focusable = False

            Dim PDFLocation = CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation
            Dim KingPDFLocation = CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).KingPDFLocation
            ' File.Exists returns False for a Nothing or empty path, so this logging cannot throw
            ' on a missing location.
            If SELVINIA.Helpers.Logging.IsLoggingEnabled = True Then _logger.Info("Found pdflocation: " & PDFLocation & ", File exists for user: " & System.IO.File.Exists(PDFLocation))
            If SELVINIA.Helpers.Logging.IsLoggingEnabled = True Then _logger.Info("Found kingpdflocation: " & KingPDFLocation & ", File exists for user: " & System.IO.File.Exists(KingPDFLocation))
            If Not PDFLocation = "Onbekend" AndAlso Not PDFLocation = "" AndAlso IO.File.Exists(PDFLocation) Then
                If SELVINIA.Helpers.Logging.IsLoggingEnabled = True Then _logger.Info("Opening pdflocation: " & PDFLocation)
                CType(Me.WaitIndicator.LoadingChild, WebBrowser).Source = New Uri(PDFLocation)
                CType(Me.WaitIndicator.LoadingChild, WebBrowser).Visibility = Visibility.Visible
            ElseIf Not KingPDFLocation = "Onbekend" AndAlso Not KingPDFLocation = "" AndAlso IO.File.Exists(KingPDFLocation) Then
                If SELVINIA.Helpers.Logging.IsLoggingEnabled = True Then _logger.Info("Opening kingpdflocation: " & KingPDFLocation)
                CType(Me.WaitIndicator.LoadingChild, WebBrowser).Source = New Uri(KingPDFLocation)
                CType(Me.WaitIndicator.LoadingChild, WebBrowser).Visibility = Visibility.Visible
            Else
                If SELVINIA.Helpers.Logging.IsLoggingEnabled = True Then _logger.Info("Nothing found/accessible, hide viewer")
                CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SelectInvoiceFileVisible = Visibility.Visible
                CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).WebbrowserVisible = Visibility.Hidden
            End If
        End If

        ' Runs even when there is no current invoice; ShowSplitRowConfigFieldsYesNo then does
        ' nothing.
        ShowSplitRowConfigFieldsYesNo(True)
    End Sub

#Region "ALT+G/ALT+V/ALT+DEL Routine"

    'altgrPressed is a variable to catch "alt gr" keycode when pressed in combination with alt+F4 to catch the seperate key events
    Private Shared AltKeyPressed As Boolean = False

    ''' <summary>
    ''' Shortcuts depend on the process type. Import types get Alt+G (ready for export), Alt+V
    ''' (split costs, if allowed), Alt+D (delete invoice), and Ctrl with plus or minus for the next
    ''' or previous invoice. Approve mode toggles the approval status with Alt+G and Alt+A.
    ''' </summary>
    Private Sub CheckInvoice_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown


        If Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportInvoice Or
            Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportSalesInvoice Or
            Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLInvoice Or
            Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice Then
            ' The Alt flag only survives until the next KeyDown and is cleared whatever that key
            ' is. Example: LeftAlt down sets the flag, then G down clears it and runs
            ' ReadyForExportCommand; any other second key just clears it.
            If AltKeyPressed Then
                AltKeyPressed = False

                If e.SystemKey = System.Windows.Input.Key.G Then
                    'ALT+G

                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).ReadyForExportCommand.Execute(Nothing)
                    e.Handled = True
                ElseIf e.SystemKey = System.Windows.Input.Key.V Then
                    'ALT+V

                    If CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitCostsCommand.CanExecute(Nothing) Then CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitCostsCommand.Execute(Nothing)
                    e.Handled = True
                ElseIf e.SystemKey = System.Windows.Input.Key.D Then
                    'ALT+D

                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).DeleteInvoiceCommand.Execute(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel))
                    e.Handled = True
                End If
            End If

            ' The modifiers must be exactly Control, so Ctrl+Shift with plus or minus does not
            ' navigate.
            If e.Key = Key.OemPlus AndAlso System.Windows.Input.Keyboard.Modifiers = ModifierKeys.Control Then
                '[Ctrl + +]
                If CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).NextInvoiceCommand.CanExecute(Nothing) Then CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).NextInvoiceCommand.Execute(Nothing)
                e.Handled = True
            ElseIf e.Key = Key.OemMinus AndAlso System.Windows.Input.Keyboard.Modifiers = ModifierKeys.Control Then
                '[Ctrl + -]

                If CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).PreviousInvoiceCommand.CanExecute(Nothing) Then CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).PreviousInvoiceCommand.Execute(Nothing)
                e.Handled = True
            End If

            'ALT KEY HAS BEEN PRESSED
            If e.SystemKey = System.Windows.Input.Key.LeftAlt Then
                ' The Alt keystroke itself is marked handled, so only this handler reacts to it
                ' while the shortcuts are armed.
                AltKeyPressed = True
                e.Handled = True
            End If
        ElseIf Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ApproveInvoice Then
            If AltKeyPressed Then
                AltKeyPressed = False
                If e.SystemKey = Key.G Then
                    ' A toggle: Alt+G sets Goedgekeurd, or returns to Nieuw when the status is
                    ' already Goedgekeurd. Example: Afgekeurd, then Alt+G gives Goedgekeurd, and
                    ' Alt+G again gives Nieuw.
                    If CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Goedgekeurd Then CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Nieuw Else CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Goedgekeurd
                    e.Handled = True

                ElseIf e.SystemKey = Key.A Then
                    ' Alt+A toggles the same way between Afgekeurd and Nieuw.
                    If CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Afgekeurd Then CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Nieuw Else CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Afgekeurd
                    e.Handled = True

                End If
            End If

            'ALT KEY HAS BEEN PRESSED
            If e.SystemKey = System.Windows.Input.Key.LeftAlt Then
                AltKeyPressed = True
                e.Handled = True
            End If
        End If
    End Sub

#End Region

    Private Sub dgvSplitInvoiceRows_SelectedItemChanged(sender As Object, e As SelectedItemChangedEventArgs) Handles dgvSplitInvoiceRows.SelectedItemChanged
        ' Fills in the remaining amount on the last split row when the user selects it while
        ' editing it, the collection has more than one row, the row's line type is not excluded,
        ' and both its LineTotal and LineVATTotal are still 0.
        If Not e.NewItem Is Nothing AndAlso CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitInvoiceCollection.Count > 1 Then

            Dim CurrentRow As SplitInvoiceRow = CType(e.NewItem, SplitInvoiceRow)

            If CurrentRow.UserIsEditing = True AndAlso CurrentRow.ID = CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitInvoiceCollection.Last.ID Then

                'VAT INCLUDED 
                If (CurrentRow.LineType <> "KOR" AndAlso CurrentRow.LineType <> "GREK" AndAlso CurrentRow.LineType <> "MAGTUS" AndAlso CurrentRow.LineType <> "MAGGRP" AndAlso CurrentRow.LineType <> "MAGFAC") Then
                    ' Gross total of all rows outside the GREK, MAGTUS and MAGGRP types: LineTotal
                    ' plus LineVATTotal when VAT is not included, otherwise LineTotal alone. KOR
                    ' and MAGFAC rows count in this sum even though they are never filled in
                    ' themselves, and the zero current row adds nothing.
                    Dim SplitinvoiceTotal As Decimal? = CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitInvoiceCollection.Where(Function(x) x.LineType <> "GREK" AndAlso x.LineType <> "MAGTUS" AndAlso x.LineType <> "MAGGRP").Sum(Function(splitinvoice) If(Not splitinvoice.VATIncluded, splitinvoice.LineTotal + splitinvoice.LineVATTotal, splitinvoice.LineTotal))

                    'VAT EXCLUDED
                    Dim SplitinvoiceVATTotal As Decimal? = CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitInvoiceCollection.Where(Function(x) x.LineType <> "GREK" AndAlso x.LineType <> "MAGTUS" AndAlso x.LineType <> "MAGGRP").Sum(Function(splitinvoice) splitinvoice.LineVATTotal)

                    If CurrentRow.LineTotal = 0 AndAlso CurrentRow.LineVATTotal = 0 Then
                        If CurrentRow.VATIncluded Then
                            ' VAT-included rows get the plain remainder, rounded to 2 decimals.
                            ' Example: InvoiceTotal 121.00 with other rows summing to 100.00 gives
                            ' 21.00.
                            CurrentRow.LineTotal = Decimal.Round(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.GetValueOrDefault(0) - SplitinvoiceTotal.GetValueOrDefault(0), 2)
                        Else
                            ' VAT-excluded rows get the remainder with its VAT part taken out: VAT
                            ' = remainder / (100 + rate) * rate, rounded. Example: InvoiceTotal
                            ' 242.00, other rows 121.00, rate 21 gives VAT 21.00 and LineTotal
                            ' 100.00. A missing InvoiceTotal makes the result 0, and a missing
                            ' rate means no VAT is removed. Decimal.Round rounds midpoints to
                            ' even.
                            Dim CalculatedTotal As Decimal? = CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal - SplitinvoiceTotal
                            Dim CalculatedBtwTarifief As Decimal = Decimal.Round(((CalculatedTotal.GetValueOrDefault(0) / (100 + CurrentRow.LineVATTarriff.GetValueOrDefault(0)))) * CurrentRow.LineVATTarriff.GetValueOrDefault(0), 2)
                            CalculatedTotal -= CalculatedBtwTarifief

                            CurrentRow.LineTotal = Decimal.Round(CalculatedTotal.GetValueOrDefault(0), 2)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid is only visible while its ItemsSource holds rows, and collapsing it triggers the
    ''' IsVisibleChanged layout logic. The count comes from the grid's ItemsSource, not from the
    ''' sender.
    ''' </summary>
    Private Sub SplitInvoiceCollection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        If CType(dgvSplitInvoiceRows.ItemsSource, SELVINIA.Helpers.FullyObservableCollection(Of SplitInvoiceRow)).Count > 0 Then
            dgvSplitInvoiceRows.Visibility = Visibility.Visible
        Else
            dgvSplitInvoiceRows.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub ExcelColumnsPanel_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles ExcelColumnsPanel.IsVisibleChanged
        ' When the Excel column panel opens, the creditor number of the current invoice is copied
        ' into its text box.
        If CBool(e.NewValue) Then
            txtCreditorNumber.Text = CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber
        End If

        ShowSplitRowConfigFieldsYesNo(CBool(e.NewValue))
    End Sub

    ''' <summary>
    ''' True enters configuration: it resets the session-changed flag and shows either the "no file"
    ''' panel, when both the Excel and UBL paths are empty, or the header matcher. False leaves
    ''' configuration: when either path is set, it saves the config and offers to rebuild the split
    ''' rows. Without a current invoice it does nothing.
    ''' </summary>
    Private Sub ShowSplitRowConfigFieldsYesNo(NewValue As Boolean)
        If Not CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem Is Nothing Then

            If NewValue = True Then
                CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitRowConfigChangedCurrentSession = False
                If String.IsNullOrWhiteSpace(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice)?.ExcelLocation) AndAlso
                    String.IsNullOrWhiteSpace(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice)?.UBLLocation) Then
                    SetNoSplitRowConfigFileFound()
                Else
                    ShowSplitRowConfigHeaders()
                End If
            Else
                If Not String.IsNullOrWhiteSpace(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice)?.ExcelLocation) OrElse
                   Not String.IsNullOrWhiteSpace(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice)?.UBLLocation) Then
                    SaveSplitRowSettings()
                    ReloadSplitCostsList()
                End If
            End If
        End If
    End Sub

    Private Sub ReloadSplitCostsList()

        ' Acts only when split rows exist and the column configuration changed in this session;
        ' the question defaults to Yes.
        If CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitInvoiceCollection.Any Then

            If CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitRowConfigChangedCurrentSession Then
                If MessageBoxServiceExtensions.ShowMessage(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).MessageBoxService, String.Format("De configuratie van de kolommen is gewijzigd, wilt u de regelherkenning regels opnieuw laten aanmaken?{0}Alle verdeelregels worden dan verwijderd en opnieuw aangemaakt.", System.Environment.NewLine), "Verdeelregels opnieuw aanmaken?", MessageButton.YesNo, MessageIcon.Question, MessageResult.Yes) = MessageResult.Yes Then
                    SplashScreenServiceExtensions.ShowSplashScreen(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplashScreenService)
                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplashScreenService.SetSplashScreenState("Opnieuw aanmaken verdeelregels...")

                    ' The deletes run over a snapshot, so DeleteSplitRowCommand can remove rows
                    ' from the live collection without changing the sequence being enumerated.
                    Dim SplitinvoiceCopy As New SELVINIA.Helpers.FullyObservableCollection(Of SplitInvoiceRow)
                    For Each Splititem As SplitInvoiceRow In CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitInvoiceCollection
                        SplitinvoiceCopy.Add(Splititem)
                    Next

                    ' IgnoreWorkflowOnDelete is True only for the length of this bulk delete and
                    ' is cleared before the rows are rebuilt.
                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).IgnoreWorkflowOnDelete = True
                    For Each Splitinvoiceitem As SplitInvoiceRow In SplitinvoiceCopy
                        CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).DeleteSplitRowCommand.Execute(Splitinvoiceitem)
                    Next
                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).IgnoreWorkflowOnDelete = False

                    ' SplitCostsCommand rebuilds the split rows under the new configuration, and
                    ' the splash screen is hidden afterwards. Answering No keeps the existing
                    ' rows.
                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplitCostsCommand.Execute(Nothing)
                    CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SplashScreenService.HideSplashScreen()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The "no file" message and the header matcher are shown one at a time.
    ''' </summary>
    Private Sub SetNoSplitRowConfigFileFound()
        Me.NoExcelFound.Visibility = Visibility.Visible
        Me.MatchExcelHeaders.Visibility = Visibility.Collapsed
    End Sub

    Private Sub ShowSplitRowConfigHeaders()
        Me.NoExcelFound.Visibility = Visibility.Collapsed
        Me.MatchExcelHeaders.Visibility = Visibility.Visible
    End Sub

    Private Sub SaveSplitRowSettings()
        ' A UBL location takes priority over an Excel one; the config is saved under the creditor
        ' number with "UBL" or "EXL".
        If Not String.IsNullOrWhiteSpace(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).UBLLocation) Then
            CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SaveSplitRowConfig(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, "UBL")
        ElseIf Not String.IsNullOrWhiteSpace(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).ExcelLocation) Then
            CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).SaveSplitRowConfig(CType(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, "EXL")
        End If
    End Sub

#Region "Regelherkenning via Keywordfilter toevoegen: Magic"

    Private Sub TableViewKeywords_ShownEditor(sender As Object, e As EditorEventArgs)
        ' On the keyword grid's new-item row, the editor raises EditValueChanged with its current
        ' value and then loads what the grid cell already holds, such as the FilterType written by
        ' InitNewRow.
        If DirectCast(sender, TableView).FocusedRowHandle = -2147483647 Then
            e.Editor.RaiseEvent(New EditValueChangedEventArgs(e.Editor.EditValue, e.Editor.EditValue))

            e.Editor.EditValue = KeywordListGrid.GetCellValue(e.RowHandle, e.Column)
        End If
    End Sub

    Private Sub TableViewKeywords_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs)
        ' New keyword rows start with FilterType "EXACT".
        KeywordListGrid.SetCellValue(e.RowHandle, "FilterType", "EXACT")
    End Sub

    Private Sub TableViewKeywords_CellValueChanging(sender As Object, e As CellValueChangedEventArgs)
        ' Commits each change straight to the row, as the split grid's CellValueChanging handler
        ' does.
        TryCast(sender, TableView).PostEditor()
    End Sub

#End Region

    Private Sub LineLedgerTextBoxAddValue_Click(sender As Object, e As RoutedEventArgs)
        ' The view model creates a ledger for the selected split row, its result is written as
        ' text into LineLedgerNumber, and the editor is closed so the grid shows the new value.
        CType(dgvSplitInvoiceRows.SelectedItem, SplitInvoiceRow).LineLedgerNumber = CStr(CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).AddNewKingLineLedger(CType(dgvSplitInvoiceRows.SelectedItem, SplitInvoiceRow)))

        dgvSplitInvoiceRows.View.CloseEditor()
    End Sub

    Private Sub PART_Editor_ProcessNewValue(sender As DependencyObject, e As ProcessNewValueEventArgs)
        Dim PART_Editor As MyComboBox = CType(e.Source, MyComboBox)

        If Not PART_Editor Is Nothing Then
            ' A Ledger highlighted in the popup wins. Otherwise the typed display text is matched
            ' against rksnummer in LedgerCollection, and with no match or no collection the
            ' selection becomes Nothing.
            Dim currentPopupValue = PART_Editor.GetPopupBoxSelectedItem()
            If Not currentPopupValue Is Nothing Then
                If currentPopupValue.GetType Is GetType(Ledger) Then
                    PART_Editor.SelectedItem = currentPopupValue
                Else
                    PART_Editor.SelectedItem = CType(Me.DataContext, ViewModel.CheckInvoiceViewModel).LedgerCollection?.Where(Function(x) (x.rksnummer) = PART_Editor.DisplayText.ToString).FirstOrDefault
                End If
            End If
        End If

        ' The editor is closed even when the source is not usable, so the grid leaves edit mode
        ' after every new value.
        dgvSplitInvoiceRows.View.CloseEditor()

    End Sub
End Class
