' Keeps the invoice check screen's matching state in step with the current invoice. It swaps the
' warehouse-receipt split rows for a newly matched set and sets the invoice's matched flags. It
' opens the project and keyword windows: project results come back through the ProcessProject
' singleton when its window closes, and keyword settings go out through the SetupKeyword singleton
' before its window opens. It also loads the keyword filter lists, opens a single second screen,
' and sets BlockInKing from the invoice's approval collection. Most members read the invoice that
' is current in InvoiceCollectionView and the rows in SplitInvoiceCollection.
Imports System.ServiceModel
Imports System.Windows
Imports DevExpress.Data.Filtering
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.DataAnnotations
Imports DevExpress.Mvvm.POCO
Imports DevExpress.Mvvm.UI
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpo
Imports SELVINIA.AnalyzePDF
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.MatchWarehouse
Imports Factuur2King20.Factuur2King2._0
Imports SELVINIA.Workflow
Imports System.ComponentModel
Imports System.Data.Entity
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region "Variables"
#Region "PrivateVariables"

#End Region 'PrivateVariables

#End Region 'Variables

#Region "Methods"
#Region "ProcessWarehouseReceiptMatch"

    ''' <summary>
    ''' Wanneer de factuur gematched is met een magazijnontvangst, dan zal deze gekoppeld worden aan de factuur
    ''' </summary>
    Private Sub ProcessWarehouseReceiptMatch(splitcollection As FullyObservableCollection(Of SplitInvoiceRow))
        ' Nothing runs in design mode, so the designer never deletes rows or shows message boxes.
        If Not IsInDesignMode Then
            If Logging.IsLoggingEnabled Then
                _logger.Info("    PROCESS WAREHOUSERECEIPT ROWS")
            End If

            Try
                ' The warehouse rows (MAGFAC, MAGTUS, MAGGRP) are copied to a separate list first,
                ' because removing items from SplitInvoiceCollection while its own Where query is
                ' being enumerated would break that enumeration.
                Dim deleteinvoicerows = New List(Of SplitInvoiceRow)
                For Each invoicerow In SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP")
                    deleteinvoicerows.Add(invoicerow)
                Next

                For Each invoicerow In deleteinvoicerows
                    ' Each old warehouse row is passed to DeleteSplitInvoiceRow with its own ID
                    ' and only then removed from the on-screen collection, so rows of other line
                    ' types stay untouched.
                    invoicerow.DeleteSplitInvoiceRow(invoicerow.ID)
                    SplitInvoiceCollection.Remove(invoicerow)
                Next

                ' Incoming rows are not added as they are: each is completed with invoice data and
                ' then replaced by the result of CreateSplitInvoiceRow. An empty splitcollection
                ' therefore only removes the old warehouse rows and leads to
                ' WarehouseReceiptMatched = False below.
                For Each row In splitcollection
                    If Logging.IsLoggingEnabled Then
                        _logger.Info("    Add " & row.LineType & " row")
                    End If
                    Dim invoice = New Invoice
                    If row.LineType = "MAGFAC" Then
                        row.RowBookingDate = _matchingWarehouseReceiptInvoice.InvoiceBookingDate
                        row.LineInvoiceReference = _matchingWarehouseReceiptInvoice.ExternalInvoiceID
                        If KingConfigSingleton.Instance.WarehouseReceiptNumberInDescription = True Then
                            ' The MAGTUS description is looked up in the incoming collection
                            ' rather than the loop, so it is found even when the MAGFAC row comes
                            ' first; with no MAGTUS row the ?. yields Nothing and the description
                            ' becomes Nothing.
                            row.RowDescription = splitcollection.Where(Function(x) x.LineType = "MAGTUS").FirstOrDefault?.RowDescription
                        Else
                            row.RowDescription = _matchingWarehouseReceiptInvoice.JournalRowDescription
                        End If
                    End If
                    If row.LineType = "MAGTUS" OrElse row.LineType = "MAGGRP" Then
                        ' With UseWarehouseReceiptDate on, MAGTUS and MAGGRP rows keep the booking
                        ' date they arrived with; otherwise they take the invoice booking date,
                        ' like the MAGFAC row.
                        If Not KingConfigSingleton.Instance.UseWarehouseReceiptDate Then
                            row.RowBookingDate = _matchingWarehouseReceiptInvoice.InvoiceBookingDate
                        End If
                    End If
                    If row.LineType = "MAGTUS" Then
                        If KingConfigSingleton.Instance.WarehouseReceiptNumberInDescription = True Then
                            ' With the receipt number in the description, the MAGTUS description
                            ' is also written back to the invoice's JournalRowDescription, so
                            ' invoice and rows share one text.
                            _matchingWarehouseReceiptInvoice.JournalRowDescription = row.RowDescription
                        End If
                    End If

                    ' The row is linked to the invoice ID before CreateSplitInvoiceRow is called,
                    ' so the created row carries that link.
                    row.ScannedInvoiceID = _matchingWarehouseReceiptInvoice.ID
                    SplitInvoiceCollection.Add(row.CreateSplitInvoiceRow(row))

                    ' The MAGGRP row has already been added when this check runs; the error does
                    ' not stop the loop, so the message can appear once for each MAGGRP row
                    ' without a price difference ledger.
                    If row.LineType = "MAGGRP" AndAlso String.IsNullOrWhiteSpace(row.LineLedgerNumber) Then
                        MessageBoxService.ShowMessage(String.Format("Er is geen prijsverschillen rekening gekoppeld aan de opbrengstgroep van één of meer artikelen{0}in de magazijnontvangst. " &
                                                                   "Koppel een prijsverschillen rekening aan elke opbrengstgroep (uit deze{1}magazijnontvangst) en koppel de " &
                                                                   "magazijnontvangst opnieuw aan de factuur.", Environment.NewLine, Environment.NewLine), "Geen prijsverschillen rekening gekoppeld",
                                              MessageButton.OK, MessageIcon.Error)
                        If Logging.IsLoggingEnabled Then
                            _logger.Info("    " & row.LineType & " row missing buyingledger")
                        End If
                    End If
                    If Logging.IsLoggingEnabled Then
                        _logger.Info("    Finished adding " & row.LineType & " row")
                    End If
                Next

                ' The count covers all rows, not just warehouse rows: any remaining row hides the
                ' right-side controls and clears NotSureAboutVATCode, while an empty collection
                ' shows them and, with ledger matching enabled, the journal row dropdown.
                If SplitInvoiceCollection.Count > 0 Then
                    If Logging.IsLoggingEnabled Then
                        _logger.Info("    Hide controls right side")
                    End If
                    ShowControls = False
                    _matchingWarehouseReceiptInvoice.NotSureAboutVATCode = False
                Else
                    If Logging.IsLoggingEnabled Then
                        _logger.Info("    Show controls right side")
                    End If
                    ShowControls = True
                    If KingConfiguration.EnableLedgerMatching = True Then
                        MatchJournalRowDropdownVisible = Visibility.Visible
                    End If
                End If

                ' The matched flag follows the rebuilt collection: it is True only when at least
                ' one MAGFAC, MAGTUS or MAGGRP row remains after the adds above.
                If SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP").Count > 0 Then
                    If Logging.IsLoggingEnabled Then
                        _logger.Info("    Set WarehouseReceiptMatched = True")
                    End If
                    ' UserIsEditing is switched off while these fields are set and is afterwards
                    ' set to True whatever its earlier value was; the journal row reference is
                    ' cleared only when a receipt is matched.
                    _matchingWarehouseReceiptInvoice.UserIsEditing = False
                    _matchingWarehouseReceiptInvoice.WarehouseReceiptMatched = True
                    _matchingWarehouseReceiptInvoice.JournalrowReferenceNumber = ""
                    _matchingWarehouseReceiptInvoice.UserIsEditing = True
                Else
                    If Logging.IsLoggingEnabled Then
                        _logger.Info("    Set WarehouseReceiptMatched = False")
                    End If
                    _matchingWarehouseReceiptInvoice.UserIsEditing = False
                    _matchingWarehouseReceiptInvoice.WarehouseReceiptMatched = False
                    _matchingWarehouseReceiptInvoice.UserIsEditing = True
                End If

            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled Then
                    _logger.Error("ProcessWarehouseReceiptMatch", ex)
                End If
                ' The full exception text is shown to the user, and execution continues past the
                ' Try, so the total and workflow checks below still run after a failure.
                System.Windows.MessageBox.Show(ex.ToString())
            End Try
            If Logging.IsLoggingEnabled Then
                _logger.Info("    Recalculate invoice total")
            End If
            ' The invoice total is recalculated after every attempt because rows may have been
            ' deleted or added, even if the rebuild stopped partway.
            RecalculateInvoiceTotal()
            If Logging.IsLoggingEnabled Then
                _logger.Info("    Check values of interest to workflow")
            End If
            ValueOfInterestToWorkflowChanged()
            If Logging.IsLoggingEnabled Then
                _logger.Info("    FINISHED PROCESSING WAREHOUSERECEIPT ROWS")
            End If
        End If
    End Sub
#End Region 'ProcessWarehouseReceiptMatch

#Region "ProjectMatch"

    Public ReadOnly Property ProjectMatchCommand As Factuur2King20.Commands.DelegateCommand(Of Object)
        Get
            Return _ProjectMatchCommand
        End Get
    End Property

    Public Function ProjectMatchCommand_CanExecute(arg As Object) As Boolean
        Return True
    End Function

    Private Sub ProjectMatchCommand_Execute(arg As Object)
        ' Only one project window is kept; if one is already open it is brought to the front and
        ' no new one is made.
        Dim projectScreen As CreateNewProjectScreen =
            Application.Current.Windows.OfType(Of CreateNewProjectScreen)() _
               .FirstOrDefault
        If projectScreen IsNot Nothing Then
            Try
                projectScreen.Activate()
                ' If Activate throws, the exception is swallowed and execution falls through to
                ' create a new window.
                Return
            Catch ex As Exception
            End Try
        End If
        ' The wait cursor is set before the window is built and is not reset in this method.
        SetMouseWaitCursor()
        Dim newProjectScreen As CreateNewProjectScreen = New CreateNewProjectScreen
        ' The closed handler is the only path by which the window's choice reaches this view
        ' model, via the ProcessProject singleton.
        AddHandler newProjectScreen.Closed, New EventHandler(AddressOf MatchProject_WindowClosed)
        newProjectScreen.Show()
    End Sub

    Private Sub MatchProject_WindowClosed(ByVal sender As Object, ByVal e As EventArgs)
        ' Comparing with Nothing tests against the type's default value, so an unset
        ' SplitInvoiceID leaves every row unchanged.
        If ProcessProject.Instance.SplitInvoiceID <> Nothing Then
            Dim invoiceRow = SplitInvoiceCollection.FirstOrDefault(Function(x) x.ID = ProcessProject.Instance.SplitInvoiceID)
            If invoiceRow IsNot Nothing Then
                invoiceRow.ProjectCode = ProcessProject.Instance.ProjectCode
                invoiceRow.SubProjectCode = ProcessProject.Instance.SubProjectCode
                invoiceRow.ProjectTariffCode = ProcessProject.Instance.ProjectTariffCode
                invoiceRow.ProjectDescription = ProcessProject.Instance.ProjectDescription
                invoiceRow.ProjectCategories = ProcessProject.Instance.ProjectCategories
                ' After the project fields are copied, the row's ledger number is set from the
                ' project together with the invoice that is current in the view.
                SetProjectLedgerNumber(invoiceRow, CType(InvoiceCollectionView.View.CurrentItem, Invoice))
            End If
        End If
    End Sub

    Public ReadOnly Property KeywordMatchingCommand As Factuur2King20.Commands.DelegateCommand(Of Object)
        Get
            Return _KeywordMatchingCommand
        End Get
    End Property

    Public Function KeywordMatchingCommand_CanExecute(arg As Object) As Boolean
        ' The command is enabled only while no keyword window is open and an invoice is current;
        ' any exception during the check, for example a missing view, disables it.
        Try
            Dim userScreen As CreateNewKeywordScreen =
                Application.Current.Windows.OfType(Of CreateNewKeywordScreen)() _
                   .FirstOrDefault
            If userScreen Is Nothing Then
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice) IsNot Nothing Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    Private Sub KeywordMatchingCommand_Execute(arg As Object)
        ' All keyword settings are placed on the SetupKeyword singleton before the window is
        ' created, and PredefinedFilter is cleared on each opening so no earlier filter remains.
        SetupKeyword.Instance.AdministratieCode = KingConfiguration.AdministratieCode
        SetupKeyword.Instance.CreditorNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber
        SetupKeyword.Instance.CreditorName = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CustomerName
        SetupKeyword.Instance.ProcessType = _processType
        SetupKeyword.Instance.PredefinedFilter = ""

        Dim keywordsScreen As CreateNewKeywordScreen = New CreateNewKeywordScreen
        AddHandler keywordsScreen.Closed, New EventHandler(AddressOf KeywordMatchingCommand_WindowClosed)
        keywordsScreen.Show()

    End Sub

    ''' <summary>
    ''' The handler is attached on every opening but does nothing on close.
    ''' </summary>
    Private Sub KeywordMatchingCommand_WindowClosed(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Public Property FilterString As String
        Get
            Return _filterString
        End Get
        Set(value As String)
            ' SetProperty stores the value and raises the change notification for FilterString.
            SetProperty(_filterString, value, Function() FilterString)
        End Set
    End Property

    Private Sub ReloadKeyWordMatchingForRows()
        ' The lists are cleared and refilled on each call, so repeated calls do not duplicate
        ' entries.
        FilterTypeCollection.Clear()
        FilterTypeCollection.Add(New FilterType With {.TypeCode = "EXACT", .Description = "Exacte zin"})
        FilterTypeCollection.Add(New FilterType With {.TypeCode = "BEVAT", .Description = "Eén van deze woorden (gescheiden door komma)"})

        KeywordCreditorCollection.Clear()
        ' The "all" entry depends on the process type: purchase imports get ALLCREDITORS, sales
        ' imports get ALLDEBTORS, and the current invoice's own relation is always added after it.
        If _processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.ImportUBLInvoice Then KeywordCreditorCollection.Add(New Creditor With {.companyid = "ALLCREDITORS", .companyname = "Alle crediteuren"})
        If _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice Then KeywordCreditorCollection.Add(New Creditor With {.companyid = "ALLDEBTORS", .companyname = "Alle debiteuren"})
        KeywordCreditorCollection.Add(New Creditor With {.companyid = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, .companyname = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CustomerName})
        ' The filter keeps keywords for the current relation or either "all" marker; for creditor
        ' number 1001 it reads [CreditorNumber] = '1001' OR [CreditorNumber] = 'ALLCREDITORS' OR
        ' [CreditorNumber] = 'ALLDEBTORS'.
        FilterString = "[CreditorNumber] = '" & CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber & "' OR [CreditorNumber] = 'ALLCREDITORS' OR [CreditorNumber] = 'ALLDEBTORS'"

        KeywordCollection.Clear()
        ' The list starts empty, so a process type that is neither purchase nor sales leaves
        ' KeywordCollection empty.
        Dim keywords As New List(Of Keyword)
        If _processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.ImportUBLInvoice Then
            ' Purchase imports fetch CRED keywords and sales imports DEB keywords, both at ROW
            ' level, for the current administration and relation number.
            keywords = _Keyword.GetKeywordsByAdministratieCodeAndCreditorNumber(KingAdministratieCode, CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, "CRED", "ROW")
        ElseIf _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice Then
            keywords = _Keyword.GetKeywordsByAdministratieCodeAndCreditorNumber(KingAdministratieCode, CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, "DEB", "ROW")
        End If
        For Each keywordItem In keywords
            KeywordCollection.Add(keywordItem)
        Next

    End Sub
    Public ReadOnly Property DeleteKeywordRowCommand As Factuur2King20.Commands.DelegateCommand(Of Object)
        Get
            Return _DeleteKeywordRowCommand
        End Get
    End Property

    Public Sub DeleteKeywordRowCommand_Execute(arg As Object)
        ' A null argument, such as an empty grid row, is rejected with a message instead of a
        ' delete.
        Dim selectedKeyword = CType(arg, Keyword)
        If selectedKeyword IsNot Nothing Then
            ' The keyword is first deleted through Keyword.DeleteKeyword and then removed from the
            ' visible collection.
            Keyword.DeleteKeyword(selectedKeyword)
            KeywordCollection.Remove(selectedKeyword)
        Else
            MessageBoxService.ShowMessage("Het verwijderen van een lege sleutelwoord regel is niet mogelijk", "Lege regel verwijderen niet mogelijk",
                                      MessageButton.OK, MessageIcon.Error)
        End If

    End Sub
#End Region 'ProjectMatch

#Region "ShowCheckInvoiceSecondScreen"

    Property ShowCheckInvoiceSecondScreenCommand As Factuur2King20.Commands.DelegateCommand(Of Object)

    Public Sub ShowCheckInvoiceSecondScreenCommand_Execute(arg As Object)
        ' SecondScreenLoaded allows only one second screen; it is not reset here, so the check
        ' fields column stays hidden after the window opens.
        If SecondScreenLoaded = False Then
            HideCheckInvoiceFieldsColumn = True
            newSecondScreenWindow = New SecondScreen
            newSecondScreenWindow.Show()
            SecondScreenLoaded = True
        End If
    End Sub

#End Region 'ShowCheckInvoiceSecondScreen

#Region "BlockInKing"
    Public Sub SetBlockInKingValuesWhenApproveInvoiceCollectionChanged(IgnoreUserEditing As Boolean)
        ' BlockInKing is only recalculated when the current invoice is in user editing or the
        ' caller forces it with IgnoreUserEditing.
        If CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Or IgnoreUserEditing = True Then
            If CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection.Any(Function(x) x.ActiveForThisWorkflow = True) = True Then
                ' Blocking is needed when at least one active approval lacks DoNotBlockInvoice;
                ' with two active approvals, one with DoNotBlockInvoice True and one with False,
                ' the invoice is blocked, while no active approvals or only exempt ones leave it
                ' unblocked.
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection.Any(Function(x) x.ActiveForThisWorkflow = True AndAlso x.DoNotBlockInvoice = False) = True Then
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).BlockInKing = True
                Else
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).BlockInKing = False
                End If
            Else
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).BlockInKing = False
            End If
            ' The button state is refreshed after every recalculation so it matches the approval
            ' collection.
            SetBlockInKingButtonEnabled()
        End If
    End Sub

    Public Sub SetBlockInKingButtonEnabled()
        ' While any approval is active for this workflow, BlockInKing is set from the approvals
        ' and the user cannot toggle it; with none active, the button is enabled.
        If CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection.Any(Function(x) x.ActiveForThisWorkflow = True) = True Then
            BlockInKingButtonEnabled = False
        Else
            BlockInKingButtonEnabled = True
        End If
    End Sub
#End Region 'BlockInKing

#End Region 'Methods
End Class
End Namespace
