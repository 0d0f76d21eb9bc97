' Supports the invoice-check screen with three jobs: deciding whether an invoice still has
' warehouse receipts to match, telling the user once per invoice what approvers changed, and
' holding the split-row configuration that maps columns of an Excel sheet or UBL file to line
' fields. The SplitRowConfig_* properties hold that mapping for binding, and splitrowColumns is
' the list of columns they can point to. LoadExcelSheetData and LoadUBLData both clear every
' setting and the session change flag first, then fill splitrowColumns, then apply any
' configuration saved for the creditor. Four column setters and three option setters raise
' SplitRowConfigChangedCurrentSession when their value actually changes.
Imports System.Security.Permissions
Imports System.Text
Imports Factuur2King20.Messages
Imports Factuur2King20.ViewModel
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.POCO
Imports DevExpress.Mvvm.ViewModelBase
Imports DevExpress.Mvvm.Native
Imports Factuur2King20.Helpers
Imports Factuur2King20.Converters
Imports SELVINIA.Common
Imports SELVINIA.Common.Singletons
Imports Factuur2King20.Views
Imports SELVINIA.Common.Model
Imports Factuur2King20.Validations
Imports System.Windows.Threading
Imports SELVINIA.ViewModel
Imports log4net
Imports System.Linq
Imports SELVINIA.Workflow
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.AnalyzePDF
Imports System.Collections.Generic
Imports Factuur2King2.Messages
Imports Newtonsoft.Json
Imports System.Windows.Input
Imports DevExpress.Xpf.Grid
Imports SELVINIA.MatchWarehouse
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Core
Imports System.Windows

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

    ''' <summary>
    ''' Check if there are warehouse receipts to process
    ''' </summary>
    Private Sub CheckWarehouseReceipts(ByRef currentinvoice As Invoice)
        ' Reset first so that every early return below leaves the flag False.
        WarehouseReceiptsToProcess = False

        ' Matching runs only when the warehouse receipt licence is present and order matching is
        ' enabled; a missing EnableOrderMatching value counts as disabled.
        If ((SELVINIALicense.Instance.WarehouseReceiptMatchingLicense = False) OrElse (KingConfiguration.EnableOrderMatching.GetValueOrDefault() = False)) Then Return
        ' Sales invoice imports and ZENNEDEX validation are never matched against warehouse receipts,
        ' so the flag stays False for them.
        If _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice OrElse _processType = ImportProcessType.ValidateZENNEDEXInvoice Then Return

        ' A dedicated warehouse creditor number takes precedence over the invoice creditor number.
        ' When currentinvoice is Nothing both reads give Nothing, so control reaches the clearing
        ' branch at the end, where the null-conditional calls do nothing.
        Dim sendercreditornumber = ""

        If Not String.IsNullOrWhiteSpace(currentinvoice?.WarehouseCreditorNumber) Then
            sendercreditornumber = currentinvoice?.WarehouseCreditorNumber
        Else
            sendercreditornumber = currentinvoice?.CreditorNumber
        End If

        If Not String.IsNullOrWhiteSpace(sendercreditornumber) Then
            ' Any non-blank receipt ID means receipts were already assigned. A Nothing list yields
            ' Nothing from ?.Any, which If treats as False, so control goes to the Else branch.
            If currentinvoice.WarehouseReceipts?.Any(Function(x) Not String.IsNullOrWhiteSpace(x.WareHouseReceiptID)) Then
                ' "GEENMATCH" entries do not count as work. For example, receipts with IDs
                ' "GEENMATCH" and "R12" set the flag, while a list holding only "GEENMATCH" leaves
                ' it False.
                If currentinvoice.WarehouseReceipts.Any(Function(x) x.WareHouseReceiptID <> "GEENMATCH") Then WarehouseReceiptsToProcess = True
                ' Makes WPF re-query CanExecute so commands bound to WarehouseReceiptsToProcess
                ' update at once.
                CommandManager.InvalidateRequerySuggested()
            Else
                ' Entries with blank IDs are dropped before SetWarehouseReceiptsToProcess fills
                ' the list for the chosen creditor and the configured purchases ledger.
                currentinvoice?.WarehouseReceipts?.Clear()
                SetWarehouseReceiptsToProcess(currentinvoice, sendercreditornumber, KingConfigSingleton.Instance.WarehouseReceiptSettings.PurchasesLedgerNumber)
            End If
        Else
            ' Without a creditor number no receipts can belong to the invoice, so any stale
            ' entries are removed.
            currentinvoice?.WarehouseReceipts?.Clear()
        End If
    End Sub

#Region "Split rows"

    ''' <summary>
    ''' Show changes made by approver
    ''' </summary>
    Public Sub ShowChangesMadeByApprover(invoice As Invoice)
        ' The notification is shown once per invoice; the flag is set at the end whichever branch
        ' runs.
        If invoice.ShownApproverEditedNotification = False Then
            Dim sb As New StringBuilder()
            Dim invoiceChanges As New List(Of Changes)

            If Not String.IsNullOrWhiteSpace(invoice.EditedFields) Then
                ' EditedFields holds a JSON array of Changes records. The header line is added
                ' only when this field has content.
                invoiceChanges = JsonConvert.DeserializeObject(Of List(Of Changes))(invoice.EditedFields)
                sb.Append($"Eén of meer fiatteurs hebben de volgende wijzigingen doorgevoerd:{Environment.NewLine}{Environment.NewLine}")
            End If

            If invoiceChanges.Any() Then
                For Each change As Changes In invoiceChanges
                    ' Each invoice-level change becomes one bullet line, with the field name
                    ' translated through FieldName for the "invoice" context.
                    sb.Append($"- {FieldName.GetFieldName(change.PropertyName, "invoice", True)} gewijzigd van ""{change.OldValue}"" naar ""{change.NewValue}"" door {change.ApproverName}").Append(Environment.NewLine)
                Next
            End If

            Dim splitrow = New SplitInvoiceRow()
            Dim SplitInvoiceRows = splitrow.GetSplitInvoicesByInvoiceID(invoice.ID, True, False, True)

            If SplitInvoiceRows.Any(Function(x) x.ApproverEdited = True) Then
                ' rowNumber counts every split row, edited or not, so the label matches the row's
                ' position. If only the third row was edited, its fields read "Verdeelregel3".
                Dim rowNumber As Integer = 1
                For Each invrw In SplitInvoiceRows
                    If invrw.ApproverEdited Then
                        ' Only rows flagged ApproverEdited have their EditedSplitRowFields parsed
                        ' as JSON.
                        Dim changesInvrw As List(Of Changes) = JsonConvert.DeserializeObject(Of List(Of Changes))(invrw.EditedSplitRowFields)
                        For Each change As Changes In changesInvrw
                            ' The generic "Verdeelregel" label from FieldName is numbered here so
                            ' that changes on different rows can be told apart.
                            sb.Append($"- {FieldName.GetFieldName(change.PropertyName, "splitrow", True).Replace("Verdeelregel", "Verdeelregel" & rowNumber)} gewijzigd van {change.OldValue} naar {change.NewValue} door {change.ApproverName}").Append(Environment.NewLine)
                        Next
                    End If
                    rowNumber += 1
                Next
            End If

            ' Runs whenever the flag was still False, whatever sb holds at this point.
            MessageBoxService.ShowMessage(sb.ToString(), "Fiatteur heeft aanpassingen gemaakt", MessageButton.OK, MessageIcon.Information)
        End If
        ' Marks the notification as shown, so later calls for this invoice produce no dialog.
        invoice.ShownApproverEditedNotification = True
    End Sub

    Private Sub ValidateRequiredFieldsOnInvoice(CreditorNumber As String, PDFLocation As String)

    End Sub

#Region "General splitrow config"

    ''' <summary>
    ''' The creditor number and the Enabled switch do not set SplitRowConfigChangedCurrentSession.
    ''' The column and option setters below set it only when the new value differs.
    ''' </summary>
    Public Property SplitRowConfig_CreditorNumber As String
        Get
            Return _SplitRowConfig_CreditorNumber
        End Get
        Set(value As String)
            SetProperty(_SplitRowConfig_CreditorNumber, value, Function() SplitRowConfig_CreditorNumber)
        End Set
    End Property

    Public Property SplitRowConfig_LineDescription As String
        Get
            Return _SplitRowConfig_LineDescription
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so replacing Nothing with ""
            ' does not mark the session as changed.
            If _SplitRowConfig_LineDescription <> value Then SplitRowConfigChangedCurrentSession = True
            SetProperty(_SplitRowConfig_LineDescription, value, Function() SplitRowConfig_LineDescription)
        End Set
    End Property

    Public Property SplitRowConfig_LineTotal As String
        Get
            Return _SplitRowConfig_LineTotal
        End Get
        Set(value As String)
            If _SplitRowConfig_LineTotal <> value Then SplitRowConfigChangedCurrentSession = True
            SetProperty(_SplitRowConfig_LineTotal, value, Function() SplitRowConfig_LineTotal)
        End Set
    End Property

    Public Property SplitRowConfig_VATTotal As String
        Get
            Return _SplitRowConfig_VATTotal
        End Get
        Set(value As String)
            If _SplitRowConfig_VATTotal <> value Then SplitRowConfigChangedCurrentSession = True
            SetProperty(_SplitRowConfig_VATTotal, value, Function() SplitRowConfig_VATTotal)
        End Set
    End Property

    Public Property SplitRowConfig_VATPercentage As String
        Get
            Return _SplitRowConfig_VATPercentage
        End Get
        Set(value As String)
            If _SplitRowConfig_VATPercentage <> value Then SplitRowConfigChangedCurrentSession = True
            SetProperty(_SplitRowConfig_VATPercentage, value, Function() SplitRowConfig_VATPercentage)
        End Set
    End Property

    ''' <summary>
    ''' Turning the configuration on or off is not counted as a session change.
    ''' </summary>
    Public Property SplitRowConfig_Enabled As Boolean
        Get
            Return _SplitRowConfig_Enabled
        End Get
        Set(value As Boolean)
            SetProperty(_SplitRowConfig_Enabled, value, Function() SplitRowConfig_Enabled)
        End Set
    End Property

    Public Property SplitRowConfig_LineIncludesVAT As Boolean
        Get
            Return _SplitRowConfig_LineIncludesVAT
        End Get
        Set(value As Boolean)
            If Not _SplitRowConfig_LineIncludesVAT = value Then SplitRowConfigChangedCurrentSession = True
            SetProperty(_SplitRowConfig_LineIncludesVAT, value, Function() SplitRowConfig_LineIncludesVAT)
        End Set
    End Property

    Public Property SplitRowConfig_FirstLineAreValues As Boolean
        Get
            Return _SplitRowConfig_FirstLineAreValues
        End Get
        Set(value As Boolean)
            If Not _SplitRowConfig_FirstLineAreValues = value Then SplitRowConfigChangedCurrentSession = True
            SetProperty(_SplitRowConfig_FirstLineAreValues, value, Function() SplitRowConfig_FirstLineAreValues)
        End Set
    End Property

    Public Property SplitRowConfig_TrimDescription As Boolean
        Get
            Return _SplitRowConfig_TrimDescription
        End Get
        Set(value As Boolean)
            If Not _SplitRowConfig_TrimDescription = value Then SplitRowConfigChangedCurrentSession = True
            SetProperty(_SplitRowConfig_TrimDescription, value, Function() SplitRowConfig_TrimDescription)
        End Set
    End Property

    ''' <summary>
    ''' Reset to False by both load methods after they clear the settings, so it reflects edits made
    ''' to the loaded configuration.
    ''' </summary>
    Public Property SplitRowConfigChangedCurrentSession As Boolean
        Get
            Return _SplitRowConfig_ValuesChangedCurrentSession
        End Get
        Set(value As Boolean)
            SetProperty(_SplitRowConfig_ValuesChangedCurrentSession, value, Function() SplitRowConfigChangedCurrentSession)
        End Set
    End Property


    ''' <summary>
    ''' Choices for the column comboboxes: a placeholder at index 0 followed by the available
    ''' columns. The setter raises no change notification, so the load methods clear and refill this
    ''' same instance.
    ''' </summary>
    Private _splitrowColumns As New FullyObservableCollection(Of SplitRowColumn)
    Public Property splitrowColumns As FullyObservableCollection(Of SplitRowColumn)
        Get
            Return _splitrowColumns
        End Get
        Set(value As FullyObservableCollection(Of SplitRowColumn))
            _splitrowColumns = value
        End Set
    End Property

    Public Sub LoadExcelSheetData(ExcelLocation As String, CreditorNumber As String)
        ' Every setting is cleared first, so the previous invoice's mapping never carries over,
        ' even when no file is given.
        SplitRowConfig_Enabled = False

        'Clear Column combobox lists
        SplitRowConfig_CreditorNumber = ""
        SplitRowConfig_LineDescription = ""
        SplitRowConfig_LineTotal = ""
        SplitRowConfig_VATPercentage = ""
        SplitRowConfig_VATTotal = ""

        SplitRowConfig_LineIncludesVAT = False
        SplitRowConfig_FirstLineAreValues = False
        SplitRowConfig_TrimDescription = False

        SplitRowConfigChangedCurrentSession = False

        ' With no file the settings stay cleared, splitrowColumns keeps its old entries and
        ' ReloadKeyWordMatchingForRows is not called.
        If String.IsNullOrWhiteSpace(ExcelLocation) Then Return

        SplitRowConfig_CreditorNumber = CreditorNumber

        Dim splitRowXLSSettings As New SplitRowConfigSettings
        Try
            ' Reads the column list from the sheet. If this fails, splitRowXLSSettings keeps the
            ' instance created above, and only columns it already holds are added below.
            splitRowXLSSettings = MatchExcelTableData.GetColumnNamesfromExcel(ExcelLocation)
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("LoadExcelSheetData - GetColumnNamesfromExcel ", ex)

            'Let de gebruiker weten dat er een probleem is opgetreden bij het uitlezen van de tabel met regels
            SplashScreenService.HideSplashScreen()
            ' The splash screen is hidden and the cursor reset so the error dialog can be used;
            ' the wait cursor is restored afterwards because loading continues.
            SetMouseNormalCursor()

            MessageBoxService.ShowMessage($"Er was een probleem bij het uitlezen van het Excel bestand{Environment.NewLine}{ExcelLocation}{Environment.NewLine}{Environment.NewLine}Foutmelding: {ex.Message}{Environment.NewLine}{Environment.NewLine}Regelherkenning is niet mogelijk.", "Uitlezen Excel bestand mistlukt", MessageButton.OK, MessageIcon.Error)

            SetMouseWaitCursor()

            Dim invoicerow As Invoice = InvoiceCollectionView.View.CurrentItem

            ' The current invoice in the collection view loses its Excel location after a failed
            ' read.
            invoicerow.ExcelLocation = ""
        End Try

        splitrowColumns.Clear()
        ' An entry with Id "-1" and an empty value lets a column combobox show "no column".
        splitrowColumns.Insert(0, New SplitRowColumn With {.Id = "-1", .Type = ColumnType.Unknown, .Value = ""})

        If splitRowXLSSettings.Columns IsNot Nothing Then
            For Each col In splitRowXLSSettings.Columns
                splitrowColumns.Add(col)
            Next

            'Load saved info if there is any
            Try
                ' Saved configurations are looked up by administration code, creditor and the
                ' fixed keys "INV" and "EXL"; the UBL loader uses "UBL" instead.
                Dim savedConfig As SplitRowConfig = SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode(KingConfigSingleton.Instance.AdministratieCode, CreditorNumber, "INV", "EXL")
                If savedConfig IsNot Nothing Then
                    SplitRowConfig_Enabled = savedConfig.Enabled
                    SplitRowConfig_LineIncludesVAT = savedConfig.LineIncludesVAT
                    SplitRowConfig_FirstLineAreValues = savedConfig.FirstLineAreValues
                    SplitRowConfig_TrimDescription = savedConfig.TrimDescription
                    ' With UseColumnId the saved values are column ids and are used directly.
                    ' Otherwise they are column header texts and are mapped to ids by Value. For
                    ' example, a saved LineAmount of "Bedrag" and a column {Id "3", Value
                    ' "Bedrag"} give SplitRowConfig_LineTotal "3". A header that is missing from
                    ' the sheet gives Nothing.
                    If savedConfig.UseColumnId Then
                        SplitRowConfig_LineDescription = savedConfig.LineDescription
                        SplitRowConfig_LineTotal = savedConfig.LineAmount
                        SplitRowConfig_VATTotal = savedConfig.VATTotal
                        SplitRowConfig_VATPercentage = savedConfig.VATPercentage
                    Else
                        SplitRowConfig_LineDescription = splitrowColumns.FirstOrDefault(Function(x) x.Value = savedConfig.LineDescription)?.Id
                        SplitRowConfig_LineTotal = splitrowColumns.FirstOrDefault(Function(x) x.Value = savedConfig.LineAmount)?.Id
                        SplitRowConfig_VATTotal = splitrowColumns.FirstOrDefault(Function(x) x.Value = savedConfig.VATTotal)?.Id
                        SplitRowConfig_VATPercentage = splitrowColumns.FirstOrDefault(Function(x) x.Value = savedConfig.VATPercentage)?.Id
                    End If
                End If
            Catch ex As Exception
                ' A failed lookup is only logged; the cleared settings remain.
                If Logging.IsErrorLoggingEnabled Then _logger.Error("LoadExcelSheetData - Check if there is already a saved list", ex)
            End Try
        End If

        ' Runs only when an Excel location was given.
        ReloadKeyWordMatchingForRows()
    End Sub

    Public Sub LoadUBLData(UBLLocation As String, CreditorNumber As String)
        ' Same reset as the Excel loader, so a missing UBL location leaves every setting cleared.
        SplitRowConfig_Enabled = False

        'Clear Column combobox lists
        SplitRowConfig_CreditorNumber = ""
        SplitRowConfig_LineDescription = ""
        SplitRowConfig_LineTotal = ""
        SplitRowConfig_VATPercentage = ""
        SplitRowConfig_VATTotal = ""

        SplitRowConfig_LineIncludesVAT = False
        SplitRowConfig_FirstLineAreValues = False
        SplitRowConfig_TrimDescription = False

        SplitRowConfigChangedCurrentSession = False

        If String.IsNullOrWhiteSpace(UBLLocation) Then Return

        SplitRowConfig_CreditorNumber = CreditorNumber

        Dim splitRowXmlSettings As New SplitRowConfigSettings

        Dim columns As New FullyObservableCollection(Of SplitRowColumn)
        ' UBL line columns are fixed rather than read from the file. Each Id is the UBL element
        ' name, and Value is the Dutch label shown to the user.
        columns.Add(New SplitRowColumn With {.Id = "LineExtensionAmount", .Type = ColumnType.LineExtensionAmount, .Value = "Regeltotaal"})
        columns.Add(New SplitRowColumn With {.Id = "BuyersItemIdentification", .Type = ColumnType.BuyersItemIdentification, .Value = "Ons artikelnummer"})
        columns.Add(New SplitRowColumn With {.Id = "InvoicedQuantity", .Type = ColumnType.InvoicedQuantity, .Value = "Aantal"})
        columns.Add(New SplitRowColumn With {.Id = "ItemTaxPercentage", .Type = ColumnType.ItemTaxPercentage, .Value = "Btw-percentage"})
        columns.Add(New SplitRowColumn With {.Id = "PriceAmount", .Type = ColumnType.PriceAmount, .Value = "Prijs"})
        columns.Add(New SplitRowColumn With {.Id = "SellersItemDescription", .Type = ColumnType.SellersItemDescription, .Value = "Regelomschrijving"})
        ' SellersItemName shares the SellersItemDescription type but keeps its own Id, so each can
        ' be chosen separately.
        columns.Add(New SplitRowColumn With {.Id = "SellersItemName", .Type = ColumnType.SellersItemDescription, .Value = "Regelnaam"})
        columns.Add(New SplitRowColumn With {.Id = "SellersItemIdentification", .Type = ColumnType.SellersItemIdentification, .Value = "Artikelnummer leverancier"})
        columns.Add(New SplitRowColumn With {.Id = "TaxableAmount", .Type = ColumnType.TaxableAmount, .Value = "Btw over bedrag"})
        columns.Add(New SplitRowColumn With {.Id = "TaxAmount", .Type = ColumnType.TaxAmount, .Value = "Btw-totaal"})
        splitRowXmlSettings.Columns = columns

        splitrowColumns.Clear()
        splitrowColumns.Insert(0, New SplitRowColumn With {.Id = "-1", .Type = ColumnType.Unknown, .Value = ""})

        ' Columns are sorted by label. The placeholder was inserted before this loop, so it stays
        ' first.
        For Each col In splitRowXmlSettings.Columns.OrderBy(Function(x) x.Value)
            splitrowColumns.Add(col)
        Next

        'Load saved info if there is any
        Try
            Dim savedConfig As SplitRowConfig = SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode(KingConfigSingleton.Instance.AdministratieCode, CreditorNumber, "INV", "UBL")
            If savedConfig IsNot Nothing Then
                SplitRowConfig_Enabled = savedConfig.Enabled
                SplitRowConfig_LineIncludesVAT = savedConfig.LineIncludesVAT
                SplitRowConfig_FirstLineAreValues = savedConfig.FirstLineAreValues
                SplitRowConfig_TrimDescription = savedConfig.TrimDescription
                ' UBL configurations always store column ids, so no header-to-id mapping is
                ' needed.
                SplitRowConfig_LineDescription = savedConfig.LineDescription
                SplitRowConfig_LineTotal = savedConfig.LineAmount
                SplitRowConfig_VATTotal = savedConfig.VATTotal
                SplitRowConfig_VATPercentage = savedConfig.VATPercentage
            Else
                ' With nothing saved, the standard UBL description, line total, tax amount and tax
                ' percentage elements are preselected, but splitting stays disabled.
                SplitRowConfig_Enabled = False
                SplitRowConfig_LineDescription = "SellersItemDescription"
                SplitRowConfig_LineTotal = "LineExtensionAmount"
                SplitRowConfig_VATTotal = "TaxAmount"
                SplitRowConfig_VATPercentage = "ItemTaxPercentage"
            End If
        Catch ex As Exception
            ' If the lookup throws, neither saved values nor defaults are applied and the cleared
            ' settings remain.
            If Logging.IsErrorLoggingEnabled Then _logger.Error("LoadUBLData - Check if there is already a saved list", ex)
        End Try

        ' Runs only when a UBL location was given.
        ReloadKeyWordMatchingForRows()
    End Sub

#End Region

#End Region

End Class
End Namespace
