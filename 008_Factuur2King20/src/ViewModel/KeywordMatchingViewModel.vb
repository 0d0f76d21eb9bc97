' Backs a window for editing the invoice keyword rules of one administration. The constructor
' copies the administration code, creditor number and name, and process type from
' Singletons.SetupKeyword into shared fields. LoadedCommand then uses them to fill the debtor,
' creditor, ledger and VAT-code lookup lists from KingDatabase and to load the matching keywords
' into KeywordCollection. Because those fields are Shared, constructing a second instance
' overwrites the values the first one reads. SaveKeywordsListCommand writes every row back, and
' both it and StopEditCommand set CloseWindow, which the view watches.
Imports System.ComponentModel
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Helpers
Imports log4net
Imports SELVINIA.Enums.Enums


Namespace ViewModel
    Public Class KeywordMatchingViewModel
        Inherits NavigationViewModelBase
        ''' <summary>
        ''' Only the debtor loads go through this shared instance; creditors, ledgers and VAT codes
        ''' are loaded through shared calls on the KingDatabase class.
        ''' </summary>
        Shared _kingdatabase As New KingDatabase()
#Region "services"
        Friend ReadOnly Property MessageBoxService() As IMessageBoxService
            Get
                Return GetService(Of IMessageBoxService)()
            End Get
        End Property
#End Region

        Public WithEvents KeywordCollection As FullyObservableCollection(Of Keyword)
        Public Property CreditorCollection() As FullyObservableCollection(Of Creditor)
        Public Property DebtorCollection() As FullyObservableCollection(Of Debtor)
        Public Property ExtraCreditorCollection() As FullyObservableCollection(Of Creditor)
        Public Property ExtraDebtorCollection() As FullyObservableCollection(Of Debtor)
        Public Property LedgerCollection() As FullyObservableCollection(Of Ledger)
        Public Property KingVATCodeCollection() As FullyObservableCollection(Of KingVATCode)
        Public WithEvents FilterTypeCollection As FullyObservableCollection(Of FilterType)

        Private Sub SetMouseWaitCursor()
            Mouse.OverrideCursor = Cursors.Wait
        End Sub

        Private Sub SetMouseNormalCursor()
            Mouse.OverrideCursor = Nothing
        End Sub
        Private Shared Administratiecode As String
        Private Shared CreditorNumber As String
        Private Shared CreditorCustomerName As String
        Private _creditorName As String
        Private _filterString As String
        Private _closeWindow As Boolean
        Public Property CreditorName() As String
            Get
                Return _creditorName
            End Get
            Set(value As String)
                SetProperty(_creditorName, value, Function() CreditorName)
            End Set
        End Property
        Public Property FilterString() As String
            Get
                Return _filterString
            End Get
            Set(value As String)
                SetProperty(_filterString, value, Function() FilterString)
            End Set
        End Property
        ''' <summary>
        ''' The setter raises PropertyChanged on every assignment, even when the value is unchanged,
        ''' unlike the SetProperty-based properties above.
        ''' </summary>
        <DefaultValue(False)>
        Public Property CloseWindow() As Boolean
            Get
                Return _closeWindow
            End Get
            Set(value As Boolean)
                _closeWindow = value
                RaisePropertyChanged("CloseWindow")
            End Set
        End Property
        Private Shared _processtype As ImportProcessType
        Public Sub New()
            KeywordCollection = New FullyObservableCollection(Of Keyword)
            CreditorCollection = New FullyObservableCollection(Of Creditor)
            DebtorCollection = New FullyObservableCollection(Of Debtor)
            ExtraCreditorCollection = New FullyObservableCollection(Of Creditor)
            ExtraDebtorCollection = New FullyObservableCollection(Of Debtor)
            LedgerCollection = New FullyObservableCollection(Of Ledger)
            KingVATCodeCollection = New FullyObservableCollection(Of KingVATCode)
            FilterTypeCollection = New FullyObservableCollection(Of FilterType)
            ' This command is created eagerly here, unlike the other commands, which are created
            ' lazily in their getters. Its typed parameter delivers the selected grid row to
            ' DeleteKeywordCommand_Execute.
            _DeleteKeywordCommand = New Commands.DelegateCommand(Of Object)(AddressOf DeleteKeywordCommand_Execute)
            Administratiecode = Singletons.SetupKeyword.Instance.AdministratieCode
            CreditorNumber = Singletons.SetupKeyword.Instance.CreditorNumber
            CreditorCustomerName = Singletons.SetupKeyword.Instance.CreditorName
            _processtype = Singletons.SetupKeyword.Instance.ProcessType
        End Sub

        Private _LoadedCommand As ICommand
        Public ReadOnly Property LoadedCommand() As ICommand
            Get
                If _LoadedCommand Is Nothing Then
                    _LoadedCommand = New DelegateCommand(AddressOf LoadedCommand_Execute)
                End If
                Return _LoadedCommand
            End Get
        End Property
        Private Sub LoadedCommand_Execute()
            ' "ALL" removes filtering. Otherwise the grid shows this creditor's keywords plus rows
            ' tied to the ALLCREDITORS or ALLDEBTORS wildcard codes. For creditor number 1001 the
            ' filter becomes "[CreditorNumber] = '1001' OR [CreditorNumber] = 'ALLCREDITORS' OR
            ' [CreditorNumber] = 'ALLDEBTORS'".
            If Singletons.SetupKeyword.Instance.PredefinedFilter = "ALL" Then
                FilterString = ""
            Else
                FilterString = "[CreditorNumber] = '" & CreditorNumber & "' OR [CreditorNumber] = 'ALLCREDITORS' OR [CreditorNumber] = 'ALLDEBTORS'"
            End If
            ' Clearing first keeps the two filter types from being added twice if the Loaded
            ' command runs again.
            FilterTypeCollection.Clear()
            FilterTypeCollection.Add(New FilterType With {.TypeCode = "EXACT",
                .Description = "Exacte zin"})
            FilterTypeCollection.Add(New FilterType With {.TypeCode = "BEVAT",
                .Description = "Eén van deze woorden (gescheiden door komma)"})

            ReloadDebtorCollection()
            ReloadCreditorCollection()
            ReloadExtraDebtorCollection()
            ReloadExtraCreditorCollection()
            ReloadLedgerCollection()
            ReloadKingVATCodeCollection(_processtype)
            ' Builds the header text, for example "1001 - name", from the values copied in the
            ' constructor.
            CreditorName = CreditorNumber & " - " & CreditorCustomerName
            KeywordCollection.Clear()
            Dim keywordlist As New List(Of Keyword)
            ' Both sales-invoice process types load "DEB" keywords, and every other process type
            ' loads "CRED". Both cases use the keyword type "INV", the same type the save command
            ' stamps on each row.
            If _processtype = ImportProcessType.ImportSalesInvoice OrElse _processtype = ImportProcessType.ImportUBLSalesInvoice Then
                keywordlist =
                Keyword.GetKeywordsByAdministratieCode(Administratiecode, "DEB", "INV")
            Else
                keywordlist =
                Keyword.GetKeywordsByAdministratieCode(Administratiecode, "CRED", "INV")
            End If
            For Each k As Keyword In keywordlist
                KeywordCollection.Add(k)

            Next
        End Sub
        Public Sub ReloadCreditorCollection()
            CreditorCollection.Clear()
            Dim c As List(Of Creditor) = KingDatabase.LoadCreditors
            For Each cr As Creditor In c
                CreditorCollection.Add(cr)
            Next
            ' The first loaded creditor is turned into the "all creditors" choice, whose companyid
            ' ALLCREDITORS matches the wildcard in the filter string. The loaded list must hold at
            ' least one entry, or this index fails.
            CreditorCollection(0).combined = "Alle crediteuren"
            CreditorCollection(0).companyid = "ALLCREDITORS"
        End Sub

        Public Sub ReloadDebtorCollection()
            DebtorCollection.Clear()
            Dim d As List(Of Debtor) = _kingdatabase.LoadDebtors
            For Each db As Debtor In d
                DebtorCollection.Add(db)
            Next
            ' Same wildcard treatment as the creditor list, using ALLDEBTORS. An empty debtor list
            ' makes this index fail.
            DebtorCollection(0).combined = "Alle debiteuren"
            DebtorCollection(0).companyid = "ALLDEBTORS"
        End Sub
        ''' <summary>
        ''' The Extra lists hold the same records without the wildcard relabelling of the first
        ''' entry.
        ''' </summary>
        Public Sub ReloadExtraCreditorCollection()
            ExtraCreditorCollection.Clear()
            Dim c As List(Of Creditor) = KingDatabase.LoadCreditors
            For Each cr As Creditor In c
                ExtraCreditorCollection.Add(cr)
            Next
        End Sub

        Public Sub ReloadExtraDebtorCollection()
            ExtraDebtorCollection.Clear()
            Dim d As List(Of Debtor) = _kingdatabase.LoadDebtors
            For Each db As Debtor In d
                ExtraDebtorCollection.Add(db)
            Next
        End Sub
        Public Sub ReloadLedgerCollection()
            LedgerCollection.Clear()
            Dim l As List(Of Ledger) = KingDatabase.LoadLedgerNumbers("FAC")
            For Each fl As Ledger In l
                LedgerCollection.Add(fl)
            Next
        End Sub

        ''' <summary>
        ''' The VAT codes offered depend on the process type passed in. LoadedCommand passes the
        ''' type read from the setup singleton.
        ''' </summary>
        Public Sub ReloadKingVATCodeCollection(process As ImportProcessType)
            KingVATCodeCollection.Clear()
            Dim l As List(Of KingVATCode) = KingDatabase.LoadKingVATCodes(process)
            For Each vat As KingVATCode In l
                KingVATCodeCollection.Add(vat)
            Next
        End Sub
        Private Sub KeywordCollection_ItemPropertyChanged(sender As Object, e As ItemPropertyChangedEventArgs) Handles KeywordCollection.ItemPropertyChanged
            ' Replaces sender with the edited Keyword itself, located through e.CollectionIndex
            ' within the collection that raised the event.
            sender = DirectCast(sender, FullyObservableCollection(Of Keyword))(e.CollectionIndex)
            ' When a row's CreditorNumber is set to anything other than the current creditor, the
            ' filter is cleared so the edited row stays visible. This also happens for the
            ' wildcard codes the filter already matches.
            If e.PropertyName = "CreditorNumber" Then
                If DirectCast(sender, Keyword).CreditorNumber <> CreditorNumber Then
                    FilterString = ""
                End If
            End If
        End Sub
        Private _SaveKeywordsListCommand As ICommand
        Public ReadOnly Property SaveKeywordsListCommand() As ICommand
            Get
                If _SaveKeywordsListCommand Is Nothing Then
                    _SaveKeywordsListCommand = New DelegateCommand(AddressOf SaveKeywordsListCommand_Execute, AddressOf SaveKeywordsListCommand_CanExecute)
                End If
                Return _SaveKeywordsListCommand
            End Get
        End Property
        Private Function SaveKeywordsListCommand_CanExecute() As Boolean
            ' Saving is disabled while any row reports IsKeywordValid as False. An empty
            ' collection leaves saving enabled.
            Dim k = From o In KeywordCollection Where o.IsKeywordValid = False
            If k.Count > 0 Then
                Return False
            Else
                Return True
            End If
        End Function
        Private Sub SaveKeywordsListCommand_Execute()

            ' Every row is written whether or not it changed. AdministratieCode is read again from
            ' the singleton rather than from the shared field.
            For Each r In KeywordCollection
                r.AdministratieCode = Singletons.SetupKeyword.Instance.AdministratieCode
                r.KeywordType = "INV"
                ' A positive ID marks a row already stored, which is updated. Rows with ID 0 or
                ' below are inserted as new.
                If r.ID > 0 Then
                    Keyword.UpdateKeyword(r)
                Else
                    Keyword.SaveKeyword(r)
                End If
            Next
            ' The window is signalled to close only after every row has been written.
            CloseWindow = True
        End Sub


        Private _DeleteKeywordCommand As Commands.DelegateCommand(Of Object)
        Public ReadOnly Property DeleteKeywordCommand() As Commands.DelegateCommand(Of Object)
            Get
                Return _DeleteKeywordCommand
            End Get
        End Property
        Public Sub DeleteKeywordCommand_Execute(arg As Object)
            ' DirectCast fails if the argument is something other than a Keyword. Nothing passes
            ' the cast and leads to the error message instead.
            Dim selectedItem As Keyword = DirectCast(arg, Keyword)
            If selectedItem IsNot Nothing Then
                ' The keyword is deleted in the database before it leaves the grid. A new row that
                ' was never saved is still passed to DeleteKeyword.
                Keyword.DeleteKeyword(selectedItem)
                KeywordCollection.Remove(selectedItem)
            Else
                MessageBoxService.ShowMessage("Het verwijderen van een lege sleutelwoord regel is niet mogelijk", "Lege regel verwijderen niet mogelijk", DevExpress.Mvvm.MessageButton.OK, DevExpress.Mvvm.MessageIcon.Error)
            End If

        End Sub

        Private _StopEditCommand As ICommand
        Public ReadOnly Property StopEditCommand() As ICommand
            Get
                If _StopEditCommand Is Nothing Then
                    _StopEditCommand = New DelegateCommand(AddressOf StopEditCommand_Execute)
                End If
                Return _StopEditCommand
            End Get
        End Property
        ''' <summary>
        ''' Closes without saving, so edits not yet written by the save command are not stored.
        ''' </summary>
        Private Sub StopEditCommand_Execute()
            CloseWindow = True
        End Sub
    End Class
End Namespace
