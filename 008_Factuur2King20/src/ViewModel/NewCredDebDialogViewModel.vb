' Backs a dialog for entering a new debtor or creditor relation and sending it to the King
' accounting system. The import type held in Singletons.ProcessType decides which of the two it is
' throughout. The constructor fills the pick lists and default values and, for UBL imports,
' prefills the address from the invoice file. Each bound property is checked by the IDataErrorInfo
' indexer, whose combined result drives IsValid and so whether ExportToKingCommand can run.
' Running that command builds a Relation, generates the King XML, looks the relation up again over
' ODBC to get its number, appends King's job error log to DebCredImportResult and sets CloseWindow
' when a number is found.
Imports System.ComponentModel
Imports System.Data.Odbc
Imports System.Text
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.Native
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.King
Imports System.Windows


Namespace ViewModel
''' <summary>
''' Sales imports (ImportSalesInvoice, ImportUBLSalesInvoice) are handled as debtors and every other
''' import type as a creditor. The same split recurs in the constructor, the VAT rule, the export,
''' the log lookup and the database query.
''' </summary>
Public Class NewCredDebDialogViewModel
    Inherits ViewModelBase
    Implements IDataErrorInfo
    ''' <summary>
    ''' As a Shared field initializer this is read once, when the type is first used, so later
    ''' changes to the singleton's connection string do not reach DoesNewRelationExist.
    ''' </summary>
    Public Shared connectionString As String = Singletons.ODBCSingleton.Instance.ConnectionString

    Public Sub New()
        ' These three collections are the sources for the dialog's pick lists and are filled only
        ' here in this class.
        KingVATCodeCollection = New FullyObservableCollection(Of KingVATCode)
        LedgerCollection = New FullyObservableCollection(Of Ledger)
        PaymentConditionCollection = New FullyObservableCollection(Of PaymentCondition)
        KingVATCodeCollection.Clear()
        ' VAT codes are loaded for the current import type, so debtor and creditor dialogs can
        ' offer different codes.
        For Each KingVATCode As KingVATCode In KingDatabase.LoadKingVATCodes(Singletons.ProcessType.Instance.ImportProcessType)
            KingVATCodeCollection.Add(KingVATCode)
        Next

        LedgerCollection.Clear()
        For Each Ledger As Ledger In KingDatabase.LoadLedgerNumbers("FAC", Nothing, Nothing)
            LedgerCollection.Add(Ledger)
        Next

        PaymentConditionCollection.Clear()
        For Each PaymentCondition As PaymentCondition In KingDatabase.LoadPaymentConditions()
            PaymentConditionCollection.Add(PaymentCondition)
        Next

        ' Text fields start as empty strings, so every required field fails validation until the
        ' user fills it, and a blank CompanyName skips the database check. CountryCode alone gets
        ' a default value.
        Me.City = ""
        Me.CompanyName = ""
        Me.CompanyName2 = ""
        Me.CountryCode = "NL"
        Me.CreditorNumber = ""
        Me.HouseNumber = ""
        Me.KingVATCode = ""
        Me.KingPaymentCondition = ""
        Me.KingZoekcode = ""
        Me.LedgerNumber = ""
        ' The PostalCode setter also overwrites City with the result of GetCityNameFromPostalCode
        ' for this value, so City ends up as that lookup result rather than the empty string set
        ' above.
        Me.PostalCode = ""
        Me.StreetName = ""
        Me.VATNumber = ""
        ' With an empty IBAN the IBANNumber setter leaves IBANNumberIsDefault alone, and the False
        ' assigned just below is the flag's starting value.
        Me.IBANNumber = ""
        Me.KvKNumber = ""
        Me.IBANNumberIsDefault = False
        Me.IBANNumberIsDefaultForPayment = False

        ' For debtors the default-for-payment checkbox is hidden. Its flag is still copied on
        ' export whenever an IBAN is present.
        If Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice Or Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
            Me.DebCredImportResult = "KING DEBITEUR IMPORT JOB TERUGKOPPELING:"
            Me.ShowIsDefaultPaymentCheckBox = Visibility.Hidden
        Else
            Me.DebCredImportResult = "KING CREDITEUR IMPORT JOB TERUGKOPPELING:"
            Me.ShowIsDefaultPaymentCheckBox = Visibility.Visible
        End If

        ' Only UBL imports with a stored file location in CreateNewRelation prefill the form; all
        ' other cases keep the defaults above.
        If Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLInvoice Or Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
            If Not String.IsNullOrWhiteSpace(CreateNewRelation.Instance.UBLLocation) Then
                Try
                    Dim updaterelation As Relation
                    ' The parsing routine is chosen by import type: the purchase UBL type uses the
                    ' creditor routine, the sales UBL type the debtor routine.
                    If Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLInvoice Then
                        updaterelation = SELVINIA.AnalyzePDF.Analyze.ProcessUBLInvoiceCreditorInformation(CreateNewRelation.Instance.UBLLocation)
                    Else
                        updaterelation = SELVINIA.AnalyzePDF.Analyze.ProcessUBLInvoiceDebtorInformation(CreateNewRelation.Instance.UBLLocation)
                    End If
                    ' City is assigned before PostalCode. Once PostalCode is set below, the City
                    ' read from the file is replaced by the result of the postal-code lookup.
                    Me.City = updaterelation.City
                    Me.CompanyName = updaterelation.CompanyName
                    Me.CompanyName2 = updaterelation.CompanyName2
                    Me.CountryCode = updaterelation.CountryCode
                    ' The King-specific fields are cleared rather than taken from the file, so the
                    ' user still picks the number, codes and ledger.
                    Me.CreditorNumber = ""
                    Me.HouseNumber = updaterelation.HouseNumber
                    Me.KingVATCode = ""
                    Me.KingPaymentCondition = ""
                    Me.KingZoekcode = ""
                    Me.LedgerNumber = ""
                    Me.PostalCode = updaterelation.PostalCode
                    Me.StreetName = updaterelation.StreetName
                    Me.VATNumber = updaterelation.VATNumber
                    ' A non-blank IBAN from the file also switches IBANNumberIsDefault on through
                    ' the IBANNumber setter.
                    Me.IBANNumber = updaterelation.IBANNumber
                    Me.KvKNumber = updaterelation.KvKNumber
                Catch ex As Exception
                    ' Any failure while reading the file lands here, including a Nothing result,
                    ' which throws at the first member access. Fields assigned before the failure
                    ' keep their new values, and the dialog still opens.
                    MessageBox.Show("Fout bij ophalen van de adresgegevens in de UBL factuur: " & ex.Message, "Fout bij ophalen van de adresgegevens", MessageBoxButton.OK, MessageBoxImage.Error)
                End Try
            End If
        End If

    End Sub

    Public Property KingVATCodeCollection As FullyObservableCollection(Of KingVATCode)
    Public Property LedgerCollection As FullyObservableCollection(Of Ledger)
    Public Property PaymentConditionCollection As FullyObservableCollection(Of PaymentCondition)

    ''' <summary>
    ''' True when the whole-object error text is empty. That means every rule in the indexer passed,
    ''' including the database check on CompanyName.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return String.IsNullOrWhiteSpace(Me.Error)
        End Get
    End Property


    ''' <summary>
    ''' Change notification lets the view react to this flag. It is set True after an export that
    ''' found a relation number and on cancel, and False when the export found none.
    ''' </summary>
    <DefaultValue(False)>
    Public Property CloseWindow() As Boolean
        Get
            Return Me._closeWindow
        End Get
        Set(ByVal value As Boolean)
            Me._closeWindow = value
            Me.RaisePropertyChanged("CloseWindow")
        End Set
    End Property
    Private _closeWindow As Boolean

    ''' <summary>
    ''' Passing Nothing as the column name makes the indexer evaluate every rule at once, so this
    ''' returns all messages joined.
    ''' </summary>
    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            Return Me(Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Hidden for debtor imports and visible for creditor imports, as set in the constructor.
    ''' </summary>
    Public Property ShowIsDefaultPaymentCheckBox As Visibility
        Get
            Return _ShowIsDefaultPaymentCheckBox
        End Get
        Set(ByVal value As Visibility)
            SetProperty(_ShowIsDefaultPaymentCheckBox, value, Function() ShowIsDefaultPaymentCheckBox)
        End Set
    End Property

    Private _ShowIsDefaultPaymentCheckBox As Visibility


    ''' <summary>
    ''' Builds the messages for one property, or for all properties when columnName is blank; each
    ''' block runs when its name matches or no name is given. Required fields report an empty value,
    ''' while all fields check a maximum length. For example, an 11-character CreditorNumber fails,
    ''' and an empty one passes because that field is optional.
    ''' </summary>
    Default Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            Dim result = New StringBuilder()
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "CreditorNumber" Then
                If Not String.IsNullOrWhiteSpace(Me.CreditorNumber) Then
                    If Me.CreditorNumber.Length > 10 Then
                        result.Append("De waarde mag niet langer dan 10 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "CompanyName" Then
                If String.IsNullOrWhiteSpace(Me.CompanyName) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If Not String.IsNullOrWhiteSpace(Me.CompanyName) Then
                    If Me.CompanyName.Length > 40 Then
                        result.Append("De waarde mag niet langer dan 40 tekens zijn" & vbNewLine)
                    End If
                    ' Each validation of CompanyName runs an ODBC query. The Relation passed only
                    ' carries CompanyName, so the name-only query is used even when a search code
                    ' is filled in. A non-empty result adds a warning, which also makes IsValid
                    ' false and disables the export command.
                    Dim existingRelation = DoesNewRelationExist(New Relation With {.CompanyName = Me.CompanyName})
                    If Not String.IsNullOrEmpty(existingRelation) Then
                        result.Append("Deze relatie komt mogelijk al voor in de administratie" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "CompanyName2" Then
                If Not String.IsNullOrWhiteSpace(Me.CompanyName2) Then
                    If Me.CompanyName2.Length > 40 Then
                        result.Append("De waarde mag niet langer dan 40 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "StreetName" Then
                If String.IsNullOrWhiteSpace(Me.StreetName) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If Not String.IsNullOrWhiteSpace(Me.StreetName) Then
                    If Me.StreetName.Length > 40 Then
                        result.Append("De waarde mag niet langer dan 40 tekens zijn" & vbNewLine)
                    End If
                End If
            End If

            If String.IsNullOrWhiteSpace(columnName) Or columnName = "HouseNumber" Then
                If String.IsNullOrWhiteSpace(Me.HouseNumber) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If Not String.IsNullOrWhiteSpace(Me.HouseNumber) Then
                    If Me.HouseNumber.Length > 10 Then
                        result.Append("De waarde mag niet langer dan 10 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "PostalCode" Then
                If String.IsNullOrWhiteSpace(Me.PostalCode) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If Not String.IsNullOrWhiteSpace(Me.PostalCode) Then
                    If Me.PostalCode.Length > 40 Then
                        result.Append("De waarde mag niet langer dan 40 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "City" Then
                If String.IsNullOrWhiteSpace(Me.City) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If Not String.IsNullOrWhiteSpace(Me.City) Then
                    If Me.City.Length > 40 Then
                        result.Append("De waarde mag niet langer dan 40 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "CountryCode" Then
                If String.IsNullOrWhiteSpace(Me.CountryCode) Then
                    result.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                End If
                If Not String.IsNullOrWhiteSpace(Me.CountryCode) Then
                    If Me.CountryCode.Length > 3 Then
                        result.Append("De waarde mag niet langer dan 3 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "KingZoekcode" Then
                If Not String.IsNullOrWhiteSpace(Me.KingZoekcode) Then
                    If Me.KingZoekcode.Length > 10 Then
                        result.Append("De waarde mag niet langer dan 10 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            ' The VAT number length rule applies only to ImportInvoice and ImportUBLInvoice; for
            ' the sales types any length passes here.
            If Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportInvoice Or Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLInvoice Then
                If String.IsNullOrWhiteSpace(columnName) Or columnName = "VATNumber" Then
                    If Not String.IsNullOrWhiteSpace(Me.VATNumber) Then
                        If Me.VATNumber.Length > 15 Then
                            result.Append("De waarde mag niet langer dan 15 tekens zijn" & vbNewLine)
                        End If
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "KingVATCode" Then
                If Not String.IsNullOrWhiteSpace(Me.KingVATCode) Then
                    If Me.KingVATCode.Length > 3 Then
                        result.Append("De waarde mag niet langer dan 3 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "KingPaymentCondition" Then
                If Not String.IsNullOrWhiteSpace(Me.KingPaymentCondition) Then
                    If Me.KingPaymentCondition.Length > 3 Then
                        result.Append("De waarde mag niet langer dan 3 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "LedgerNumber" Then
                If Not String.IsNullOrWhiteSpace(Me.LedgerNumber) Then
                    If Me.LedgerNumber.Length > 26 Then
                        result.Append("De waarde mag niet langer dan 26 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "IBANNumber" Then
                If Not String.IsNullOrWhiteSpace(Me.IBANNumber) Then
                    If Me.IBANNumber.Length > 34 Then
                        result.Append("De waarde mag niet langer dan 34 tekens zijn" & vbNewLine)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "KvKNumber" Then
                If Not String.IsNullOrWhiteSpace(Me.KvKNumber) Then
                    If Me.KvKNumber.Length > 40 Then
                        result.Append("De waarde mag niet langer dan 40 tekens zijn" & vbNewLine)
                    End If
                End If
            End If

            ' Returns Nothing when no rule failed, which Error and IsValid treat as valid.
            ' Otherwise the joined messages are returned with their last character removed.
            Return If(result.Length = 0, Nothing, result.Remove(result.Length - 1, 1).ToString())

        End Get
    End Property


    ''' <summary>
    ''' Same value as IsValid; the export command's CanExecute reads this property.
    ''' </summary>
    Public ReadOnly Property AllFieldsValid As Boolean
        Get
            Return Me.IsValid
        End Get
    End Property


    Public Property CreditorNumber As String
        Get
            Return Me._CreditorNumber
        End Get
        Set(ByVal value As String)
            Me._CreditorNumber = value
            Me.SetProperty(Me._CreditorNumber, value, Function() Me.CreditorNumber)
        End Set
    End Property

    Private _CreditorNumber As String

    Public Property CompanyName As String
        Get
            Return Me._CompanyName
        End Get
        Set(ByVal value As String)
            Me._CompanyName = value
            Me.SetProperty(Me._CompanyName, value, Function() Me.CompanyName)
        End Set
    End Property

    Private _CompanyName As String

    Public Property CompanyName2 As String
        Get
            Return Me._CompanyName2
        End Get
        Set(ByVal value As String)
            Me._CompanyName2 = value
            Me.SetProperty(Me._CompanyName2, value, Function() Me.CompanyName2)
        End Set
    End Property

    Private _CompanyName2 As String


    Public Property StreetName As String
        Get
            Return Me._StreetName
        End Get
        Set(ByVal value As String)
            Me._StreetName = value
            Me.SetProperty(Me._StreetName, value, Function() Me.StreetName)
        End Set
    End Property

    Private _StreetName As String

    Public Property HouseNumber As String
        Get
            Return Me._HouseNumber
        End Get
        Set(ByVal value As String)
            Me._HouseNumber = value
            Me.SetProperty(Me._HouseNumber, value, Function() Me.HouseNumber)
        End Set
    End Property

    Private _HouseNumber As String

    Public Property PostalCode As String
        Get
            Return Me._PostalCode
        End Get
        Set(ByVal value As String)
            Me._PostalCode = value
            Me.SetProperty(Me._PostalCode, value, Function() Me.PostalCode)
            ' Every PostalCode change replaces City with the lookup result for the new code, even
            ' after a manual City entry. City's change is then announced explicitly.
            Me.City = KingDatabase.GetCityNameFromPostalCode(value)
            Me.RaisePropertyChanged("City")
        End Set
    End Property

    Private _PostalCode As String

    Public Property City As String
        Get
            Return Me._City
        End Get
        Set(ByVal value As String)
            Me._City = value
            Me.SetProperty(Me._City, value, Function() Me.City)
        End Set
    End Property
    Private _City As String


    Public Property CountryCode As String
        Get
            Return Me._CountryCode
        End Get
        Set(ByVal value As String)
            Me._CountryCode = value
            Me.SetProperty(Me._CountryCode, value, Function() Me.CountryCode)
        End Set
    End Property

    Private _CountryCode As String

    Public Property KingZoekcode As String
        Get
            Return Me._KingZoekcode
        End Get
        Set(ByVal value As String)
            Me._KingZoekcode = value
            Me.SetProperty(Me._KingZoekcode, value, Function() Me.KingZoekcode)
        End Set
    End Property

    Private _KingZoekcode As String

    Public Property VATNumber As String
        Get
            Return Me._VATNumber
        End Get
        Set(ByVal value As String)
            ' Spaces and dots are stripped before storing, so "NL 1234.56.789.B01" becomes
            ' "NL123456789B01" (14 characters, within the 15 allowed for creditors). A Nothing
            ' value stays Nothing through the null-conditional calls.
            value = value?.Replace(" ", "")?.Replace(".", "")
            Me._VATNumber = value
            Me.SetProperty(Me._VATNumber, value, Function() Me.VATNumber)
            Me.RaisePropertyChanged("VATNumber")
        End Set
    End Property

    Private _VATNumber As String

    Public Property KingVATCode As String

        Get
            Return Me._KingVATCode
        End Get
        Set(ByVal value As String)
            Me._KingVATCode = value
            Me.SetProperty(Me._KingVATCode, value, Function() Me.KingVATCode)
        End Set
    End Property

    Private _KingVATCode As String

    Public Property KingPaymentCondition As String
        Get
            Return Me._KingPaymentCondition
        End Get
        Set(ByVal value As String)
            Me._KingPaymentCondition = value
            Me.SetProperty(Me._KingPaymentCondition, value, Function() Me.KingPaymentCondition)
        End Set
    End Property

    Private _KingPaymentCondition As String

    Public Property LedgerNumber As String
        Get
            Return Me._LedgerNumber
        End Get
        Set(ByVal value As String)
            Me._LedgerNumber = value
            Me.SetProperty(Me._LedgerNumber, value, Function() Me.LedgerNumber)
        End Set
    End Property

    Private _LedgerNumber As String

    Public Property IBANNumber As String
        Get
            Return Me._IBANNumber
        End Get
        Set(ByVal value As String)
            Me._IBANNumber = value
            Me.SetProperty(Me._IBANNumber, value, Function() Me.IBANNumber)
            ' Entering a non-blank IBAN switches IBANNumberIsDefault on when it is off. Clearing
            ' the IBAN leaves the flag as it is.
            If IBANNumberIsDefault = False AndAlso Not String.IsNullOrWhiteSpace(Me.IBANNumber) Then
                Me.IBANNumberIsDefault = True
            End If
        End Set
    End Property

    Private _IBANNumber As String

    Public Property IBANNumberIsDefault As Boolean
        Get
            Return Me._IBANNumberIsDefault
        End Get
        Set(ByVal value As Boolean)
            Me._IBANNumberIsDefault = value
            Me.RaisePropertyChanged("IBANNumberIsDefault")
            Me.SetProperty(Me._IBANNumberIsDefault, value, Function() Me.IBANNumberIsDefault)
        End Set
    End Property

    Private _IBANNumberIsDefault As Boolean


    Public Property IBANNumberIsDefaultForPayment As Boolean
        Get
            Return Me._IBANNumberIsDefaultForPayment
        End Get
        Set(ByVal value As Boolean)
            Me._IBANNumberIsDefaultForPayment = value
            Me.RaisePropertyChanged("IBANNumberIsDefaultForPayment")
            Me.SetProperty(Me._IBANNumberIsDefaultForPayment, value, Function() Me.IBANNumberIsDefaultForPayment)
        End Set
    End Property

    Private _IBANNumberIsDefaultForPayment As Boolean

    Public Property KvKNumber As String
        Get
            Return Me._KvKNumber
        End Get
        Set(ByVal value As String)
            Me._KvKNumber = value
            Me.SetProperty(Me._KvKNumber, value, Function() Me.KvKNumber)
        End Set
    End Property

    Private _KvKNumber As String

    ''' <summary>
    ''' Feedback text shown in the dialog. It starts with a debtor or creditor header line and grows
    ''' with King's log after each export.
    ''' </summary>
    Public Property DebCredImportResult As String
        Get
            Return _DebCredImportResult
        End Get
        Set(ByVal value As String)
            _DebCredImportResult = value
            Me.SetProperty(_DebCredImportResult, value, Function() Me.DebCredImportResult)
            Me.RaisePropertyChanged("DebCredImportResult")
        End Set
    End Property

    ''' <summary>
    ''' The backing field is Shared, so the feedback text is common to every instance of this view
    ''' model. Each constructor and each export resets it to the header line.
    ''' </summary>
    Private Shared _DebCredImportResult As String
    ''' <summary>
    ''' Appends King's import job error log for the current side, using the debtor or creditor log
    ''' path from KingConfigSingleton, to DebCredImportResult after a blank line. When the file is
    ''' missing or reading the configuration throws, a fixed notice is appended instead.
    ''' </summary>
    Private Sub GetKingFoutLog()
        Dim importlog As String = ""
        Try

            If Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice Or Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
                importlog = Singletons.KingConfigSingleton.Instance.KingJobFoutLogDebtors
            Else
                importlog = Singletons.KingConfigSingleton.Instance.KingJobFoutLogCreditors
            End If
            If System.IO.File.Exists(importlog) Then
                Dim answer As String = ""
                Try
                    ' The log is first parsed as RTF through a WinForms RichTextBox to get its
                    ' plain text. If the content is not valid RTF, the assignment throws and the
                    ' catch below reads the file as raw text.
                    Using test As New System.Windows.Forms.RichTextBox()
                        test.Rtf = System.IO.File.ReadAllText(importlog)
                        answer = vbNewLine & vbNewLine & test.Text
                    End Using
                Catch ex As Exception
                    Using reader As System.IO.StreamReader = System.IO.File.OpenText(importlog)
                        answer = vbNewLine & vbNewLine & reader.ReadToEnd
                    End Using
                End Try
                DebCredImportResult = DebCredImportResult & answer
            Else
                DebCredImportResult = DebCredImportResult & vbNewLine & vbNewLine & "King Jobs logbestand kan niet worden geopend, controleer configuratie"
            End If
        Catch ex As Exception
            DebCredImportResult = DebCredImportResult & vbNewLine & vbNewLine & "King Jobs logbestand kan niet worden geopend, controleer configuratie"
        End Try
    End Sub
    ''' <summary>
    ''' The command is created on first access and then reused. Its CanExecute is
    ''' ExportToKingCommand_CanExecute, so the command is disabled while any validation message
    ''' exists.
    ''' </summary>
    Public ReadOnly Property ExportToKingCommand As ICommand
        Get
            If _ExportToKingCommand Is Nothing Then
                _ExportToKingCommand = New DelegateCommand(AddressOf ExportToKingCommand_Execute, AddressOf ExportToKingCommand_CanExecute)
            End If
            Return _ExportToKingCommand
        End Get
    End Property

    ''' <summary>
    ''' The header is reset on each run, so logs from earlier attempts in the same dialog do not
    ''' pile up.
    ''' </summary>
    Private Sub ExportToKingCommand_Execute()
        If Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice Or Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
            DebCredImportResult = "KING DEBITEUR IMPORT JOB TERUGKOPPELING:"
        Else
            DebCredImportResult = "KING CREDITEUR IMPORT JOB TERUGKOPPELING:"
        End If

        Try

            ' Only non-blank values are copied, trimmed; blank fields stay at whatever a new
            ' Relation holds by default.
            Dim newrelation As New Relation
            ' alleen wanneer veld met waarde gevuld
            If Not String.IsNullOrWhiteSpace(Me.City) Then
                newrelation.City = Me.City.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.CompanyName) Then
                newrelation.CompanyName = Me.CompanyName.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.CompanyName2) Then
                newrelation.CompanyName2 = Me.CompanyName2.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.CountryCode) Then
                newrelation.CountryCode = Me.CountryCode.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.CreditorNumber) Then
                newrelation.CreditorNumber = Me.CreditorNumber.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.HouseNumber) Then
                newrelation.HouseNumber = Me.HouseNumber.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.KingVATCode) Then
                ' A VAT code of "NVT" is left off the relation, as if no code were chosen.
                If Not Me.KingVATCode = "NVT" Then
                    newrelation.KingVATCode = Me.KingVATCode.Trim
                End If
            End If
            If Not String.IsNullOrWhiteSpace(Me.KingPaymentCondition) Then
                newrelation.KingPaymentCondition = Me.KingPaymentCondition.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.KingZoekcode) Then
                newrelation.KingZoekcode = Me.KingZoekcode.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.LedgerNumber) Then
                newrelation.LedgerNumber = Me.LedgerNumber.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.PostalCode) Then
                newrelation.PostalCode = Me.PostalCode.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.StreetName) Then
                newrelation.StreetName = Me.StreetName.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.VATNumber) Then
                newrelation.VATNumber = Me.VATNumber.Trim
            End If
            If Not String.IsNullOrWhiteSpace(Me.IBANNumber) Then
                newrelation.IBANNumber = Me.IBANNumber.Trim
                ' The two IBAN flags are copied only together with an IBAN; without one, they keep
                ' the Relation defaults.
                newrelation.IBANNumberIsDefault = Me.IBANNumberIsDefault
                newrelation.IBANNumberIsDefaultForPayment = Me.IBANNumberIsDefaultForPayment
            End If
            If Not String.IsNullOrWhiteSpace(Me.KvKNumber) Then
                newrelation.KvKNumber = Me.KvKNumber.Trim
            End If
            Dim NewKingCRDBNumber As String

            ' Non-sales import types produce creditor XML and sales types produce debtor XML, with
            ' Nothing passed as the second argument in both cases.
            If Not Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice AndAlso Not Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
                ExportToKingService.GenerateCrediteurenXML(newrelation, Nothing)
            Else
                ExportToKingService.GenerateDebiteurenXML(newrelation, Nothing)
            End If
            ' The lookup runs after the XML is generated, using the relation's trimmed name and,
            ' if filled, its search code. The log is read afterwards whether or not a number was
            ' found.
            NewKingCRDBNumber = DoesNewRelationExist(newrelation)
            GetKingFoutLog()
            ' An empty result keeps the dialog open with the log visible. Otherwise, the number is
            ' handed over through CreateNewRelation.Instance.NewlyCreatedValue before closing.
            If String.IsNullOrWhiteSpace(NewKingCRDBNumber) Then
                Me.CloseWindow = False
            Else
                CreateNewRelation.Instance.NewlyCreatedValue = NewKingCRDBNumber
                Me.CloseWindow = True
            End If

        Catch ex As Exception
            ' Exceptions from building the relation, generating the XML or reading the log end up
            ' here. CloseWindow is left unchanged, so the dialog stays as it was.
            MsgBox("Fout bij aanmaken nieuwe crediteur/debiteur: " & ex.Message)
        End Try

    End Sub

    Private Function ExportToKingCommand_CanExecute() As Boolean
        Return Me.AllFieldsValid
    End Function

    Private _ExportToKingCommand As ICommand

    ''' <summary>
    ''' Returns the NawFilNummer of the first matching row from the debtor or creditor view, chosen
    ''' by import type. It returns "" when CompanyName is blank or the query fails. Names are
    ''' compared lowercased with dots removed on both sides, so "Bakkerij De Vries B.V." matches a
    ''' stored "bakkerij de vries bv". When a search code is given, it must also match lowercased.
    ''' </summary>
    Private Shared Function DoesNewRelationExist(newrelation As Relation) As String
        If Not String.IsNullOrWhiteSpace(newrelation.CompanyName) Then
            Using sqlconnection As New OdbcConnection(connectionString)
                Try
                    Using sqlcommand = sqlconnection.CreateCommand()
                        If Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice Or Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
                            If Not String.IsNullOrWhiteSpace(newrelation.KingZoekcode) Then
                                sqlcommand.CommandText = "SELECT vwKMBDebStam.NawFilNummer FROM KingSystem.vwKMBDebStam WHERE (LOWER(vwKMBDebStam.NawFilZoekCode) = ? AND REPLACE(LOWER(vwKMBDebStam.VAdrNaam1),'.','') = ?)"
                                ' ODBC placeholders are positional, so the parameters must be
                                ' added in the order of the question marks: search code first,
                                ' then name.
                                sqlcommand.Parameters.AddWithValue("KingZoekcode", newrelation.KingZoekcode.ToLower.Trim)
                                sqlcommand.Parameters.AddWithValue("CompanyName", newrelation.CompanyName.ToLower.Replace(".", "").Trim)
                            Else
                                sqlcommand.CommandText = "SELECT vwKMBDebStam.NawFilNummer FROM KingSystem.vwKMBDebStam WHERE REPLACE(LOWER(vwKMBDebStam.VAdrNaam1),'.','') = ?"
                                sqlcommand.Parameters.AddWithValue("CompanyName", newrelation.CompanyName.ToLower.Replace(".", "").Trim)
                            End If
                        Else
                            If Not String.IsNullOrWhiteSpace(newrelation.KingZoekcode) Then
                                sqlcommand.CommandText = "SELECT vwKMBCredStam.NawFilNummer FROM KingSystem.vwKMBCredStam WHERE (LOWER(vwKMBCredStam.NawFilZoekCode) = ? AND REPLACE(LOWER(vwKMBCredStam.VAdrNaam1),'.','') = ?)"
                                sqlcommand.Parameters.AddWithValue("KingZoekcode", newrelation.KingZoekcode.ToLower.Trim)
                                sqlcommand.Parameters.AddWithValue("CompanyName", newrelation.CompanyName.ToLower.Replace(".", "").Trim)
                            Else
                                sqlcommand.CommandText = "SELECT vwKMBCredStam.NawFilNummer FROM KingSystem.vwKMBCredStam WHERE REPLACE(LOWER(vwKMBCredStam.VAdrNaam1),'.','') = ?"
                                sqlcommand.Parameters.AddWithValue("CompanyName", newrelation.CompanyName.ToLower.Replace(".", "").Trim)
                            End If
                        End If

                        ' The connection is opened only after the command is built. ExecuteScalar
                        ' yields the first column of the first row, and no row gives Nothing,
                        ' which callers treat like an empty string through IsNullOrWhiteSpace or
                        ' IsNullOrEmpty.
                        sqlconnection.Open()
                        Return CType(sqlcommand.ExecuteScalar, String)
                    End Using
                Catch ex As Exception
                    ' The indexer also calls this method, so a failing query shows this box during
                    ' validation as well. Returning "" means no duplicate warning is added there
                    ' and the export keeps the dialog open.
                    MessageBox.Show("Fout bij controleren relatie. Controleer het bovenstaande import foutlog van King en stuur deze melding naar de King helpdesk of BelneNix: " & ex.Message)
                    Return ""
                End Try
            End Using
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Cancel path: the command is created on first access and has no CanExecute, so it is always
    ''' available.
    ''' </summary>
    Public ReadOnly Property StopEditCommand As ICommand
        Get

            If _StopEditCommand Is Nothing Then
                _StopEditCommand = New DelegateCommand(AddressOf StopEditCommand_Execute)
            End If

            Return _StopEditCommand
        End Get
    End Property

    Private _StopEditCommand As ICommand
    Private Sub StopEditCommand_Execute()
        ' NewlyCreatedValue is cleared before closing, so a value left from an earlier export in
        ' this dialog is not handed over.
        CreateNewRelation.Instance.NewlyCreatedValue = ""
        Me.CloseWindow = True
    End Sub

End Class
End Namespace
