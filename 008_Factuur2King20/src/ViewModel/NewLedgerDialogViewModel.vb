' Backs a dialog that creates a new general-ledger account in the accounting database over ODBC,
' optionally extended with a cost-place (KP) and cost-carrier (KD) suffix. The constructor sets
' default type and side codes from the current import process type and fills three lookup
' collections, which the KP and KD setters use to build Description. Validation through
' IDataErrorInfo checks required fields and lengths, and it queries the database for duplicates.
' That duplicate lookup also overwrites Type, BookingSide and PrintingSide from the matching rows.
' The export command passes a Ledger to ExportToKingService, then looks the account up by number
' and name: on success it publishes the new key through CreateNewRelation and closes, otherwise it
' appends the import job's log to LedgerImportResult.
Imports System.ComponentModel
Imports System.Data.Odbc
Imports System.IO
Imports System.Text
Imports DevExpress.Mvvm
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.King

Namespace ViewModel
Public Class NewLedgerDialogViewModel
    Inherits ViewModelBase
    Implements IDataErrorInfo

    ''' <summary>
    ''' Shared, so it is read once from ODBCSingleton when the type is first used. Every query in
    ''' this class opens its own connection with this string, so a later change to the singleton is
    ''' not seen here.
    ''' </summary>
    Public Shared connectionString As String = ODBCSingleton.Instance.ConnectionString

    ''' <summary>
    ''' Filled in the constructor. The KPNumber and KDNumber setters match LedgerNumber against
    ''' rksnummer here to build Description, so an entry must be loaded for that to happen.
    ''' </summary>
    Property LedgerCollection As FullyObservableCollection(Of Model.Ledger)

    Public Sub New()

        ' The collections are created before the field defaults are set, because the KPNumber and
        ' KDNumber setters query them. At that point they are still empty, so no Description is
        ' built.
        Me.LedgerCollection = New FullyObservableCollection(Of Ledger)
        Me.CostPlaceCollection = New FullyObservableCollection(Of CostPlace)
        Me.CostCarrierCollection = New FullyObservableCollection(Of CostCarrier)

        ' ImportInvoice and ImportUBLInvoice get one set of codes, and ImportSalesInvoice and
        ' ImportUBLSalesInvoice get another. For any other process type the three fields stay
        ' unset, and validation then reports them as required.
        If ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportInvoice Or ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLInvoice Then
            PrintingSide = "SALDO"
            BookingSide = "DEB"
            Type = "KOS"
        ElseIf ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportSalesInvoice Or ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice Then
            PrintingSide = "SALDO"
            BookingSide = "CRED"
            Type = "OPB"
        End If
        ' These assignments go through the setters and raise change notifications. With KP and KD
        ' both blank, those setters leave FieldEnabled True, which is then also set explicitly.
        KDNumber = ""
        KingZoekCode = ""
        KPNumber = ""
        LedgerNumber = ""
        FieldEnabled = True

        Me.LedgerCollection.Clear()
        ' Each loaded list is copied item by item into its observable collection. Clear has
        ' nothing to remove on a fresh instance.
        Dim ledgerList As List(Of Ledger) = KingDatabase.LoadLedgerNumbers("FAC", Nothing, Nothing)
        For Each ledgerItem In ledgerList
            Me.LedgerCollection.Add(ledgerItem)
        Next

        Me.CostPlaceCollection.Clear()
        Dim costPlaces As List(Of CostPlace) = KingDatabase.LoadCostPlaces()
        For Each costPlaceItem In costPlaces
            Me.CostPlaceCollection.Add(costPlaceItem)
        Next

        Me.CostCarrierCollection.Clear()
        Dim costCarriers As List(Of CostCarrier) = KingDatabase.LoadCostCarriers()
        For Each costCarrierItem In costCarriers
            Me.CostCarrierCollection.Add(costCarrierItem)
        Next

        ' Header text that GetKingFoutLog appends to; ExportToKingCommand_Execute resets it to the
        ' same header before each attempt.
        LedgerImportResult = "KING GROOTBOEKREKENING IMPORT JOB TERUGKOPPELING:"

    End Sub

    Property CostPlaceCollection As FullyObservableCollection(Of CostPlace)

    Property CostCarrierCollection As FullyObservableCollection(Of CostCarrier)

    ''' <summary>
    ''' True only when the whole-form validation returned by Error is Nothing or whitespace.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return String.IsNullOrWhiteSpace([Error])
        End Get

    End Property

    ''' <summary>
    ''' DefaultValue is metadata only; the Boolean field starts False anyway. Export sets this True
    ''' on success and False on a failed lookup, and StopEditCommand sets it True.
    ''' </summary>
    <System.ComponentModel.DefaultValue(False)>
    Property CloseWindow As Boolean
        Get
            Return m_closeWindow
        End Get
        Set(value As Boolean)
            m_closeWindow = value
            RaisePropertyChanged("CloseWindow")
        End Set
    End Property
    Private m_closeWindow As Boolean

    ''' <summary>
    ''' Passing Nothing as the column name makes the indexer run every field section and return all
    ''' messages together.
    ''' </summary>
    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.[Error]
        Get
            Return Me(Nothing)
        End Get

    End Property

    ''' <summary>
    ''' Bindings call this per property name, and Error calls it with Nothing for the whole form.
    ''' Each broken rule appends one line. The database-backed duplicate checks run on every call,
    ''' so one pass can open several ODBC connections, and those checks can also change Type,
    ''' BookingSide and PrintingSide.
    ''' </summary>
    Default Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            Dim result = New StringBuilder()

            If String.IsNullOrWhiteSpace(columnName) Or columnName = "LedgerNumber" Then
                If (String.IsNullOrWhiteSpace(LedgerNumber)) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbCrLf)
                End If
                If (Not String.IsNullOrWhiteSpace(LedgerNumber)) Then
                    If LedgerNumber.Length > 10 Then
                        result.Append("De waarde mag niet langer dan 10 tekens zijn" & vbCrLf)
                    End If
                End If
                If LedgerNumber = "" Then
                Else
                    ' Passing the bare number twice returns True when a row's RksInvoer equals it.
                    ' A match counts as an error only when neither KP nor KD is filled, so an
                    ' existing account may be extended with a suffix but not created again.
                    ' Example: with "4000" present and KP "12", no message is added here.
                    If LedgerNumberAlreadyExists(LedgerNumber, LedgerNumber) Then
                        If String.IsNullOrWhiteSpace(KPNumber) AndAlso String.IsNullOrWhiteSpace(KDNumber) Then
                            result.Append("Dit rekeningnummer komt al voor in de King administratie" & vbCrLf)
                        End If
                    End If
                End If

            End If

            If String.IsNullOrWhiteSpace(columnName) Or columnName = "KPNumber" Then
                'It is a Optional field
                If (Not String.IsNullOrWhiteSpace(KPNumber)) Then
                    If KPNumber.Length > 8 Then
                        result.Append("De waarde mag niet langer dan 8 tekens zijn" & vbCrLf)
                    End If
                End If
                ' Builds the full extended key to look for an exact duplicate. For LedgerNumber
                ' "4000", KP "12" and KD "7" the key is "4000.12.7"; without KD it is "4000.12".
                ' VB's string <> treats Nothing as equal to "", so unset fields count as empty.
                If LedgerNumber <> "" And KPNumber <> "" And KDNumber <> "" Then
                    If LedgerNumberAlreadyExists(String.Format("{0}.{1}.{2}", LedgerNumber, KPNumber, KDNumber), LedgerNumber) Then
                        result.Append("Deze kostenplaats komt al voor in de King administratie voor dit rekeningnummer" & vbCrLf)
                    End If
                ElseIf LedgerNumber <> "" And KPNumber <> "" Then
                    If LedgerNumberAlreadyExists(String.Format("{0}.{1}", LedgerNumber, KPNumber), LedgerNumber) Then
                        result.Append("Deze kostenplaats komt al voor in de King administratie voor dit rekeningnummer" & vbCrLf)
                    End If
                End If
            End If

            If String.IsNullOrWhiteSpace(columnName) Or columnName = "KDNumber" Then
                'It is a Optional field
                If (Not String.IsNullOrWhiteSpace(KDNumber)) Then
                    If KDNumber.Length > 8 Then
                        result.Append("De waarde mag niet langer dan 8 tekens zijn" & vbCrLf)
                    End If
                End If
                ' Uses the same key composition as the KP section, reported with the cost-carrier
                ' message.
                If LedgerNumber <> "" And KPNumber <> "" And KDNumber <> "" Then
                    If LedgerNumberAlreadyExists(String.Format("{0}.{1}.{2}", LedgerNumber, KPNumber, KDNumber), LedgerNumber) Then
                        result.Append("Deze kostendrager komt al voor in de King administratie voor dit rekeningnummer" & vbCrLf)
                    End If
                ElseIf LedgerNumber <> "" And KDNumber <> "" Then
                    If LedgerNumberAlreadyExists(String.Format("{0}.{1}.{2}", LedgerNumber, KPNumber, KDNumber), LedgerNumber) Then
                        result.Append("Deze kostendrager komt al voor in de King administratie voor dit rekeningnummer" & vbCrLf)
                    End If
                End If
            End If

            ' Optional field, checked for length only.
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "KingZoekCode" Then
                'It is a Optional field
                If (Not String.IsNullOrWhiteSpace(KingZoekCode)) Then
                    If KingZoekCode.Length > 10 Then
                        result.Append("De waarde mag niet langer dan 10 tekens zijn" & vbCrLf)
                    End If
                End If
            End If

            If String.IsNullOrWhiteSpace(columnName) Or columnName = "Description" Then
                If (String.IsNullOrWhiteSpace(Description)) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbCrLf)
                End If
                If (Not String.IsNullOrWhiteSpace(Description)) Then
                    If Description.Length > 40 Then
                        result.Append("De waarde mag niet langer dan 40 tekens zijn" & vbCrLf)
                    End If
                End If
            End If

            If String.IsNullOrWhiteSpace(columnName) Or columnName = "Type" Then
                If (String.IsNullOrWhiteSpace(Type)) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbCrLf)
                End If
                If (Not String.IsNullOrWhiteSpace(Type)) Then
                    If Type.Length > 4 Then
                        result.Append("De waarde mag niet langer dan 4 tekens zijn" & vbCrLf)
                    End If
                End If
            End If

            If String.IsNullOrWhiteSpace(columnName) Or columnName = "BookingSide" Then
                If (String.IsNullOrWhiteSpace(BookingSide)) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbCrLf)
                End If
                If (Not String.IsNullOrWhiteSpace(BookingSide)) Then
                    If BookingSide.Length > 12 Then
                        result.Append("De waarde mag niet langer dan 12 tekens zijn" & vbCrLf)
                    End If
                End If
            End If

            If String.IsNullOrWhiteSpace(columnName) Or columnName = "PrintingSide" Then
                If (String.IsNullOrWhiteSpace(PrintingSide)) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbCrLf)
                End If
                If (Not String.IsNullOrWhiteSpace(PrintingSide)) Then
                    If PrintingSide.Length > 5 Then
                        result.Append("De waarde mag niet langer dan 5 tekens zijn" & vbCrLf)
                    End If
                End If
            End If

            ' Returns Nothing when no rule fired, which IsValid treats as valid. Otherwise it
            ' returns the joined messages without their final character.
            Return If(result.Length = 0, Nothing, result.Remove(result.Length - 1, 1).ToString())
        End Get
    End Property

    ''' <summary>
    ''' Gives the same answer as IsValid and serves as the export command's CanExecute.
    ''' </summary>
    Public ReadOnly Property AllFieldsValid As Boolean
        Get
            If (IsValid) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property LedgerNumber As String
        Get
            Return _LedgerNumber
        End Get
        Set(value As String)
            ' The field already holds the new value when SetProperty runs, so SetProperty sees no
            ' change. The following RaisePropertyChanged is what notifies bindings; the other
            ' setters follow the same pattern.
            _LedgerNumber = value
            SetProperty(_LedgerNumber, value, Function() LedgerNumber)
            RaisePropertyChanged()
        End Set
    End Property
    Private _LedgerNumber As String
    Public Property KPNumber As String
        Get
            Return _KPNumber
        End Get
        Set(value As String)
            _KPNumber = value
            ' Filling either KP or KD sets FieldEnabled False, and it is True only when both are
            ' blank. The other suffix is read from its own property, so the order in which the two
            ' are set does not matter.
            If Not String.IsNullOrWhiteSpace(KPNumber) Or Not String.IsNullOrWhiteSpace(KDNumber) Then
                FieldEnabled = False
            Else
                FieldEnabled = True
            End If
            SetProperty(_KPNumber, value, Function() KPNumber)
            RaisePropertyChanged()
            ' Description is rebuilt only when LedgerNumber matches a loaded ledger's rksnummer.
            ' Example: ledger "4000" described "Rent" and KP "12" with SearchCode "N1" give
            ' "Rent/N1". With KD set, "/" and the carrier's SearchCode are appended as well. A KP
            ' or KD with no match adds an empty part, because ?. yields Nothing and & treats it as
            ' empty, giving e.g. "Rent/".
            If LedgerCollection.Where(Function(x) x.rksnummer = LedgerNumber).Count > 0 Then
                If String.IsNullOrWhiteSpace(KDNumber) Then
                    Description = LedgerCollection.Where(Function(x) x.rksnummer = LedgerNumber).FirstOrDefault?.rksomschrijving & "/" & CostPlaceCollection.Where(Function(x) x.KPNumber = KPNumber).FirstOrDefault?.SearchCode
                Else
                    Description = LedgerCollection.Where(Function(x) x.rksnummer = LedgerNumber).FirstOrDefault?.rksomschrijving & "/" & CostPlaceCollection.Where(Function(x) x.KPNumber = KPNumber).FirstOrDefault?.SearchCode & "/" & CostCarrierCollection.Where(Function(x) x.KDNumber = KDNumber).FirstOrDefault?.SearchCode
                End If
            End If
        End Set
    End Property
    Private _KPNumber As String
    Public Property KDNumber As String
        Get
            Return _KDNumber
        End Get
        Set(value As String)
            _KDNumber = value
            If Not String.IsNullOrWhiteSpace(KPNumber) Or Not String.IsNullOrWhiteSpace(KDNumber) Then
                FieldEnabled = False
            Else
                FieldEnabled = True
            End If
            SetProperty(_KDNumber, value, Function() KDNumber)
            RaisePropertyChanged()
            ' Mirrors the KP setter: with KP blank only the carrier code is appended, e.g.
            ' "Rent/C1". With KP filled it builds ledger/KP/KD.
            If LedgerCollection.Where(Function(x) x.rksnummer = LedgerNumber).Count > 0 Then
                If String.IsNullOrWhiteSpace(KPNumber) Then
                    Description = LedgerCollection.Where(Function(x) x.rksnummer = LedgerNumber).FirstOrDefault?.rksomschrijving & "/" & CostCarrierCollection.Where(Function(x) x.KDNumber = KDNumber).FirstOrDefault?.SearchCode
                Else
                    Description = LedgerCollection.Where(Function(x) x.rksnummer = LedgerNumber).FirstOrDefault?.rksomschrijving & "/" & CostPlaceCollection.Where(Function(x) x.KPNumber = KPNumber).FirstOrDefault?.SearchCode & "/" & CostCarrierCollection.Where(Function(x) x.KDNumber = KDNumber).FirstOrDefault?.SearchCode
                End If
            End If

        End Set
    End Property
    Private _KDNumber As String
    Public Property KingZoekCode As String
        Get
            Return _KingZoekCode
        End Get
        Set(value As String)
            _KingZoekCode = value
            SetProperty(_KingZoekCode, value, Function() KingZoekCode)
        End Set
    End Property
    Private _KingZoekCode As String
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
            SetProperty(_Description, value, Function() Description)
            RaisePropertyChanged()
        End Set
    End Property
    Private _Description As String
    Public Property Type As String
        Get
            Return _Type
        End Get
        Set(value As String)
            _Type = value
            SetProperty(_Type, value, Function() Type)
            RaisePropertyChanged()
        End Set
    End Property
    Private _Type As String
    Public Property BookingSide As String
        Get
            Return _BookingSide
        End Get
        Set(value As String)
            _BookingSide = value
            SetProperty(_BookingSide, value, Function() BookingSide)
            RaisePropertyChanged()
        End Set
    End Property
    Private _BookingSide As String
    Public Property PrintingSide As String
        Get
            Return _PrintingSide
        End Get
        Set(value As String)
            _PrintingSide = value
            SetProperty(_PrintingSide, value, Function() PrintingSide)
            RaisePropertyChanged()
        End Set
    End Property
    Private _PrintingSide As String
    ''' <summary>
    ''' Driven by the KP and KD setters: False once either suffix is filled, True when both are
    ''' blank.
    ''' </summary>
    Public Property FieldEnabled As Boolean
        Get
            Return _FieldEnabled
        End Get
        Set(value As Boolean)
            _FieldEnabled = value
            SetProperty(_FieldEnabled, value, Function() FieldEnabled)
            RaisePropertyChanged()
        End Set
    End Property
    Private _FieldEnabled As Boolean

    Property LedgerImportResult As String
        Get
            Return _LedgerImportResult
        End Get
        Set(value As String)
            _LedgerImportResult = value
            SetProperty(_LedgerImportResult, value, Function() LedgerImportResult)
            RaisePropertyChanged("LedgerImportResult")
        End Set
    End Property
    ''' <summary>
    ''' Shared backing field, so every instance of the dialog reads and writes the same log text,
    ''' while the change notification comes only from the instance that set it.
    ''' </summary>
    Private Shared _LedgerImportResult As String

    ''' <summary>
    ''' Appends the import job's error log, whose path comes from KingConfigSingleton, to
    ''' LedgerImportResult after a blank line. It first loads the file as RTF into a throwaway
    ''' RichTextBox to get plain text, and if that throws it reads the raw text instead. A missing
    ''' file or any other failure appends a configuration message, so nothing is thrown back to the
    ''' command.
    ''' </summary>
    Private Sub GetKingFoutLog()
        Try
            'KingjobsLog
            Dim KingJobsLog As String = KingConfigSingleton.Instance.KingJobFoutLogLedgers
            If File.Exists(KingJobsLog) Then
                Dim logText As String = ""
                Try
                    'Get file locked text
                    Using LogTextBox As New System.Windows.Forms.RichTextBox
                        LogTextBox.Rtf = File.ReadAllText(KingJobsLog)
                        logText = vbCrLf & vbCrLf & LogTextBox.Text
                    End Using
                Catch ex As Exception
                    'Get text the standard way
                    Using sr As StreamReader = System.IO.File.OpenText(KingJobsLog)
                        logText = vbCrLf & vbCrLf & sr.ReadToEnd()
                    End Using
                End Try

                LedgerImportResult = LedgerImportResult & logText

            Else

                LedgerImportResult = LedgerImportResult & vbCrLf & vbCrLf & "King Jobs logbestand kan niet worden geopend, controleer configuratie"

            End If
        Catch ex As Exception

            LedgerImportResult = LedgerImportResult & vbCrLf & vbCrLf & "King Jobs logbestand kan niet worden geopend, controleer configuratie"

        End Try
    End Sub

    ''' <summary>
    ''' Created lazily on first access. Its CanExecute re-runs the full validation, including the
    ''' database lookups.
    ''' </summary>
    Private _ExportToKingCommand As System.Windows.Input.ICommand
    Public ReadOnly Property ExportToKingCommand As System.Windows.Input.ICommand
        Get
            If _ExportToKingCommand Is Nothing Then
                _ExportToKingCommand = New DelegateCommand(AddressOf ExportToKingCommand_Execute, AddressOf ExportToKingCommand_CanExecute)
            End If
            Return _ExportToKingCommand
        End Get
    End Property
    Private Sub ExportToKingCommand_Execute()
        ' Resetting the header first means each attempt shows only its own log text.
        LedgerImportResult = "KING GROOTBOEKREKENING IMPORT JOB TERUGKOPPELING:"
        Try
            Dim newLedgerObject As New Ledger
            ' Each value is copied trimmed, and only when it is not blank; a blank input leaves
            ' that Ledger property as the object has it.
            If Not String.IsNullOrWhiteSpace(BookingSide) Then
                newLedgerObject.BookingSide = BookingSide.Trim()
            End If
            If Not String.IsNullOrWhiteSpace(Description) Then
                newLedgerObject.Description = Description.Trim()
            End If
            If Not String.IsNullOrWhiteSpace(KDNumber) Then
                newLedgerObject.KDNumber = KDNumber.Trim()
            End If
            If Not String.IsNullOrWhiteSpace(KingZoekCode) Then
                newLedgerObject.KingZoekCode = KingZoekCode.Trim()
            End If
            If Not String.IsNullOrWhiteSpace(KPNumber) Then
                newLedgerObject.KPNumber = KPNumber.Trim()
            End If
            If Not String.IsNullOrWhiteSpace(LedgerNumber) Then
                newLedgerObject.LedgerNumber = LedgerNumber.Trim()
            End If
            If Not String.IsNullOrWhiteSpace(PrintingSide) Then
                newLedgerObject.PrintingSide = PrintingSide.Trim()
            End If
            If Not String.IsNullOrWhiteSpace(Type) Then
                newLedgerObject.Type = Type.Trim()
            End If

            Dim LedgerNumberExists As Boolean = False
            ' True only when the base account already exists and a KP or KD suffix was given; it
            ' is passed to GenerateLedgerXML. This lookup may overwrite this view model's Type,
            ' BookingSide and PrintingSide, but the Ledger was filled beforehand and keeps the
            ' values copied above.
            If LedgerNumberAlreadyExists(newLedgerObject.LedgerNumber, newLedgerObject.LedgerNumber) And (Not String.IsNullOrWhiteSpace(newLedgerObject.KPNumber) Or Not String.IsNullOrWhiteSpace(newLedgerObject.KDNumber)) Then
                LedgerNumberExists = True
            End If

            ExportToKingService.GenerateLedgerXML(newLedgerObject, LedgerNumberExists, Nothing)

            ' Looks for a row with the trimmed number and Description. An empty result means the
            ' account was not found, so the job log is shown and the dialog stays open.
            Dim newledgernumber = DoesNewLedgerExist(newLedgerObject)
            If String.IsNullOrWhiteSpace(newledgernumber) Then
                GetKingFoutLog()
                CloseWindow = False
            Else
                'Newly created LedgerNumber (without extension)
                If String.IsNullOrEmpty(newLedgerObject.KDNumber) And String.IsNullOrEmpty(newLedgerObject.KPNumber) Then
                    CreateNewRelation.Instance.NewlyCreatedValue = newledgernumber
                    CloseWindow = True
                ElseIf String.IsNullOrEmpty(newLedgerObject.KDNumber) And Not String.IsNullOrEmpty(newLedgerObject.KPNumber) Then
                    CreateNewRelation.Instance.NewlyCreatedValue = String.Format("{0}.{1}", newledgernumber, newLedgerObject.KPNumber)
                    CloseWindow = True
                ElseIf Not String.IsNullOrEmpty(newLedgerObject.KDNumber) Then
                    CreateNewRelation.Instance.NewlyCreatedValue = String.Format("{0}.{1}.{2}", newledgernumber, newLedgerObject.KPNumber, newLedgerObject.KDNumber)
                    CloseWindow = True
                End If
            End If


        Catch ex As Exception
            ' Exceptions from building or exporting the Ledger end here as a message box, and
            ' CloseWindow is left as it was.
            MsgBox("Fout bij aanmaken nieuwe grootboekrekening: " & ex.Message)
        End Try
    End Sub
    Private Function ExportToKingCommand_CanExecute() As Boolean
        Return AllFieldsValid
    End Function

    Private _StopEditCommand As System.Windows.Input.ICommand
    Public ReadOnly Property StopEditCommand As System.Windows.Input.ICommand
        Get
            If _StopEditCommand Is Nothing Then
                _StopEditCommand = New DelegateCommand(AddressOf StopEditCommand_Execute)
            End If
            Return _StopEditCommand
        End Get
    End Property

    Private Sub StopEditCommand_Execute()
        ' Clears NewlyCreatedValue so CreateNewRelation holds no value from this dialog, then
        ' closes.
        CreateNewRelation.Instance.NewlyCreatedValue = ""
        CloseWindow = True
    End Sub

    ''' <summary>
    ''' Returns the RksNummer of a row whose number and RksNaam both equal the trimmed inputs. When
    ''' no row matches, ExecuteScalar gives Nothing and CStr passes it through. LedgerNumber and
    ''' Description must both be set; the validation gating the command requires them. Any exception
    ''' shows a message and returns "".
    ''' </summary>
    Private Shared Function DoesNewLedgerExist(newledger As Ledger) As String
        'Controleer LedgerNumber & Description
        'Make new connection with database using connection string
        Using conn As New OdbcConnection(connectionString)
            Try
                'Make command variable
                Using cmd As OdbcCommand = conn.CreateCommand()
                    'Set command text
                    cmd.CommandText =
                        "SELECT RksNummer FROM KingSystem.tabRekeningSchema WHERE (tabRekeningSchema.RksNummer = ? AND tabRekeningSchema.RksNaam = ?)"

                    'Add parameter to the command
                    cmd.Parameters.AddWithValue("LedgerNumber", newledger.LedgerNumber.Trim())
                    ' ODBC binds ? placeholders by position, not by name, so the AddWithValue
                    ' calls must stay in the same order as the ? marks.
                    cmd.Parameters.AddWithValue("Description", newledger.Description.Trim())

                    'Connection state open
                    conn.Open()

                    Dim LedgerNumber As String = CStr(cmd.ExecuteScalar())
                    Return LedgerNumber

                End Using
            Catch ex As Exception
                System.Windows.MessageBox.Show("Fout bij controleren Grootboekrekening transactie. Controleer het bovenstaande import foutlog van King en stuur deze melding naar de King helpdesk of BelneNix: " & ex.Message)
                Return ""
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Returns True only when a row's RksInvoer equals LedgerNumberComplete as passed, untrimmed.
    ''' The query also matches on RksNummer, so rows of the base account are read even when the full
    ''' key is absent. Each such row with a non-blank RksNummer copies its type, booking-side and
    ''' printing-side codes into this view model. With several rows the last one read wins. Blank
    ''' arguments skip the query and return False.
    ''' </summary>
    Private Function LedgerNumberAlreadyExists(LedgerNumberComplete As String, LedgerNumber As String) As Boolean
        If Not String.IsNullOrWhiteSpace(LedgerNumberComplete) Then
            If Not String.IsNullOrWhiteSpace(LedgerNumber) Then
                'Make new connection with database using connection string
                Using conn As New OdbcConnection(connectionString)
                    Try
                        'Make command variable
                        Using cmd As OdbcCommand = conn.CreateCommand()
                            'Set command text
                            cmd.CommandText =
                                "SELECT RksInvoer, RksNummer, DefaultSoort, DefaultBoekZijde, AfdrukZijde FROM KingSystem.tabRekeningSchema WHERE (tabRekeningSchema.RksInvoer = ? or tabRekeningSchema.RksNummer = ?)"

                            'Add parameter to the command
                            cmd.Parameters.AddWithValue("LedgerNumberComplete", LedgerNumberComplete.Trim())
                            ' Positional: the first value fills the RksInvoer placeholder and the
                            ' second the RksNummer placeholder.
                            cmd.Parameters.AddWithValue("LedgerNumber", LedgerNumber.Trim())

                            'Connection state open
                            conn.Open()
                            Dim returnValue As Boolean = False
                            'Read data from database
                            Using sdr As OdbcDataReader = cmd.ExecuteReader()
                                While sdr.Read()
                                    If Not String.IsNullOrWhiteSpace(sdr.GetValue(1).ToString) Then
                                        If sdr.GetValue(0).ToString = LedgerNumberComplete Then
                                            returnValue = True
                                        End If

                                        ' DefaultSoort maps 0 to 7 onto the Type codes; for
                                        ' example, a stored 4 sets Type to "KOS". A value outside
                                        ' the list leaves Type unchanged.
                                        Select Case sdr.GetValue(2).ToString()
                                            Case "0"
                                                Me.Type = "BAL"
                                            Case "1"
                                                Me.Type = "ACT"
                                            Case "2"
                                                Me.Type = "PAS"
                                            Case "3"
                                                Me.Type = "RES"
                                            Case "4"
                                                Me.Type = "KOS"
                                            Case "5"
                                                Me.Type = "OPB"
                                            Case "6"
                                                Me.Type = "DEB"
                                            Case "7"
                                                Me.Type = "CRED"
                                        End Select


                                        ' DefaultBoekZijde maps 0 to 3 onto the BookingSide codes;
                                        ' any other value leaves BookingSide as it was.
                                        Select Case sdr.GetValue(3).ToString()
                                            Case "0"
                                                Me.BookingSide = "DEB"
                                            Case "1"
                                                Me.BookingSide = "CRED"
                                            Case "2"
                                                Me.BookingSide = "GEENVOORKEUR"
                                            Case "3"
                                                Me.BookingSide = "DAGBOEK"
                                        End Select


                                        ' AfdrukZijde maps 0 to 2 onto the PrintingSide codes; any
                                        ' other value leaves PrintingSide as it was.
                                        Select Case sdr.GetValue(4).ToString()
                                            Case "0"
                                                Me.PrintingSide = "DEB"
                                            Case "1"
                                                Me.PrintingSide = "CRED"
                                            Case "2"
                                                Me.PrintingSide = "SALDO"
                                        End Select
                                    End If
                                End While
                            End Using
                            Return returnValue

                        End Using
                    Catch ex As Exception
                        ' After the message, the method returns False, so validation treats the
                        ' key as not present.
                        System.Windows.MessageBox.Show("Fout bij controleren of grootboekrekening nummer al bestaat. Controleer het bovenstaande import foutlog van King en stuur deze melding naar de King helpdesk of BelneNix: " & ex.Message)
                        Return False
                    End Try
                End Using
            End If
        End If
        Return False
    End Function

End Class
End Namespace
