Imports System.Data.Odbc
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports DevExpress.Mvvm
Imports KingWebservice
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.DAL
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.King
Imports Xunit

' The program keeps its database settings in statics (DatabaseDAL, singletons), so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Namespace King
    ''' <summary>
    ''' A new application database with one administration, and the King ERP database stand-in
    ''' (stubs/KingDatabase, started by .ci/run; KINGDB_ADMIN names the instance) emptied and filled
    ''' with what the export needs in King: the import jobs (their files and logs in a folder of the
    ''' test's own), a book year, the purchase journal, accounts, a VAT code and a creditor. The
    ''' administration's configuration gets the jobs as LoadKingConfiguration fills them, and the job
    ''' program stand-in (stubs/KingJob) that lies beside the tests.
    ''' </summary>
    Public Class KingTestData
        Public Shared ReadOnly Admin As String = If(Environment.GetEnvironmentVariable("KINGDB_ADMIN"), "TEST")
        Public ReadOnly Config As KingConfig
        Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "f2k-tests", Guid.NewGuid.ToString("N"))
        Public ReadOnly Messages As New Answering(MessageResult.No)

        Public Sub New()
            Directory.CreateDirectory(Folder)
            DatabaseDAL.DBType = DatabaseType.SQLCeCompact
            DatabaseDAL.ConnectionString = "Data Source=" & Path.Combine(Folder, "Factuur2King.sdf")
            DatabaseDAL.CheckDBExistOrCreate()
            ProcessType.Instance.ImportProcessType = ImportProcessType.ImportInvoice

            ODBCSingleton.Instance.ConnectionString = $"Dsn=KingDataDigger_{Admin};uid=dba;databasename={Admin};servername=127.0.0.1"
            Dim Tables As New List(Of String)
            Using Connection As New OdbcConnection(ODBCSingleton.Instance.ConnectionString)
                Connection.Open()
                Using Reader = New OdbcCommand("SELECT table_name FROM information_schema.tables WHERE table_schema = 'kingsystem' AND table_type = 'BASE TABLE'", Connection).ExecuteReader()
                    While Reader.Read()
                        Tables.Add(Reader.GetString(0))
                    End While
                End Using
                For Each Table In Tables
                    Call New OdbcCommand("DELETE FROM KingSystem." & Table, Connection).ExecuteNonQuery()
                Next
            End Using

            King("tabBoekjaar", "BjGID, Code, BjBeginDatum, BjEindDatum, BjIsGeblokkeerd", 1, "2024", #2024-01-01#, #2024-12-31#, 0)
            King("tabDagboek", "DgbGID, DgbCode", 1, "INK")
            King("tabRekeningSchema", "RksGID, RksNummer, RksInvoer, RksNaam, IsRksGeblokkeerd", 1, "4000", "4000", "Inkopen", 0)
            King("tabRekeningSchema", "RksGID, RksNummer, RksInvoer, RksNaam, IsRksGeblokkeerd", 2, "1520", "1520", "Te vorderen btw", 0)
            King("tabBtw", "BtwCode, BtwPercentage, BtwRksGID", 2, 21, 2)
            King("vwKMBCredStam", "NawGidje, NawFilNummer, VAdrNaam1", 1, "1001", "Bakker BV")
            Dim Kinds = {"digitaal archiefstukken", "journaal", "crediteuren", "debiteuren", "grootboekrekeningen"}
            For Number = 1 To Kinds.Length
                King("tabImportSoort", "ImpSoortGid, ImpSoortMenuScriptNaam", Number, Kinds(Number - 1))
                King("tabImportExportLayout", "IelGid, IelOmschrijving, IelBestandsnaam", Number, Kinds(Number - 1), Path.Combine(Folder, $"<admin>_{Number}.xml"))
                King("tabJobKop", "JobkGid, JobkNummer, JobkOmschrijving, JobkLogAanmaken, JobkLogBestandsnaam", Number, Number, "Import " & Kinds(Number - 1), 3, Path.Combine(Folder, "<admin>_<job_nummer>.log"))
                King("tabJobRegel", "jobrJobkGid, jobrImpSoortGid, jobrIelGid", Number, Number, Number)
            Next

            Dim NewConfig As New KingConfig
            Config = NewConfig.CreateAdminConfiguration(NewConfig.CreateOrGetDefaultConfigurationID(), Admin)
            With Config
                .KingDagboekCode = "INK"
                .LocatieKingjobexe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KingJob.exe")
                Job(KingJobType.Archive, "001", .ArchiveJobNumber, .ArchiveJobFilename, .KingJobFoutlogDigitaalArchief)
                Job(KingJobType.Journal, "002", .JournalJobNumber, .JournalJobFilename, .KingJobFoutlogJournaal)
                Job(KingJobType.Creditor, "003", .CreditorJobNumber, .CreditorJobFilename, .KingJobFoutLogCreditors)
                Job(KingJobType.Debtor, "004", .DebtorJobNumber, .DebtorJobFilename, .KingJobFoutLogDebtors)
                Job(KingJobType.Ledger, "005", .LedgerJobNumber, .LedgerJobFilename, .KingJobFoutLogLedgers)
            End With
        End Sub

        ''' <summary>
        ''' A job's number, file and log as LoadKingConfiguration.CheckKingJobSettings takes them
        ''' from King.
        ''' </summary>
        Private Sub Job(Type As KingJobType, Number As String, ByRef JobNumber As String, ByRef JobFileName As String, ByRef JobFoutLog As String)
            Dim KingJob = KingDatabase.GetKingJobByJobNumber(Number, Type, ODBCSingleton.Instance.ConnectionString)
            JobNumber = Number
            JobFileName = KingJob.Filename.Replace("<admin>", Admin)
            JobFoutLog = KingJob.LogFilename.Replace("<admin>", Admin).Replace("<job_nummer>", Number)
        End Sub

        ''' <summary>
        ''' One row in the King database stand-in.
        ''' </summary>
        Public Shared Sub King(Table As String, Columns As String, ParamArray Values As Object())
            Using Connection As New OdbcConnection(ODBCSingleton.Instance.ConnectionString)
                Connection.Open()
                Dim Command As New OdbcCommand($"INSERT INTO KingSystem.{Table} ({Columns}) VALUES ({String.Join(", ", Values.Select(Function(x) "?"))})", Connection)
                For Each Value In Values
                    Command.Parameters.AddWithValue("?", Value)
                Next
                Command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' A checked purchase invoice of creditor 1001, booked on 5 March 2024, saved as the check
        ''' screen saves it, with its PDF.
        ''' </summary>
        Public Function Invoice(Number As String, Total As Decimal, VAT As Decimal, Optional Creditor As String = "1001") As Invoice
            Dim PDF = Path.Combine(Folder, Number & ".pdf")
            File.WriteAllText(PDF, "%PDF-1.4")
            Dim NewInvoice As New Invoice With {
                .DoNotPerformKingChecks = True, .FactuurStatus = InvoiceStatus.Bewerkt, .KingConfigID = Config.ID, .InvoiceType = "INKOOP",
                .CreditorNumber = Creditor, .ExternalInvoiceID = Number, .InvoiceDate = #2024-03-01#, .InvoiceBookingDate = #2024-03-05#, .InvoiceDueDate = #2024-03-31#,
                .InvoiceTotal = Total, .InvoiceVATTotal = VAT, .KingVATCode = "2", .LedgerNumber = "4000", .InvoiceDescription = "Inkoop " & Number, .PDFLocation = PDF,
                .SplitCollection = New FullyObservableCollection(Of SplitInvoiceRow)}
            NewInvoice.ID = NewInvoice.SaveInvoice(NewInvoice)
            Return NewInvoice
        End Function

        ''' <summary>
        ''' The export as KingFeedbackViewModel.StartKingJobs runs it: per book year the import
        ''' files, the archive job and the journal job with their logs, then the check in King of
        ''' each invoice. Returns the journal job's log.
        ''' </summary>
        Public Function Export(ParamArray Invoices As Invoice()) As String
            Dim StartTime = DateTime.Now
            Dim ArchiveLog = "", JournalLog = ""
            Dim Collection As New FullyObservableCollection(Of Invoice)
            For Each Item In Invoices
                Collection.Add(Item)
            Next
            For Each BookYear In KingDatabase.GetBookYearList()
                Assert.True(ExportToKingService.CreateXML(BookYear.StartDate, BookYear.EndDate, Config, Collection, ImportProcessType.ImportInvoice,, Messages))
                If ExportToKingService.dsDIGITAAL_ARCHIEF.DIGITAAL_ARCHIEFSTUK.Rows.Count > 0 Then
                    Assert.True(ExportToKingService.StartKingJobs(Config.LocatieKingjobexe, Config.AdministratieCode, Config.ArchiveJobNumber, BookYear.EndDate, Messages))
                    ExportToKingService.GetKingJobLog(Config.KingJobFoutlogDigitaalArchief, StartTime, ArchiveLog)
                End If
                Assert.True(ExportToKingService.StartKingJobs(Config.LocatieKingjobexe, Config.AdministratieCode, Config.JournalJobNumber, BookYear.EndDate, Messages))
                ExportToKingService.GetKingJobLog(Config.KingJobFoutlogJournaal, StartTime, JournalLog)
            Next
            For Each Item In Invoices
                ExportToKingService.CheckIfArchiefstukExists(Item, Config)
                ExportToKingService.CheckIfJournaalpostExists(Item, Config, DateTime.Today.ToString("yyyy-MM-dd"))
            Next
            Return JournalLog
        End Function

        ''' <summary>
        ''' King's webservice stand-in (stubs/KingWebservice) on a free port of this machine, and the
        ''' configuration pointed at it as LoadKingConfiguration points it: V1 "server:port", V2 with
        ''' the protocol and the access codes.
        ''' </summary>
        Public Function StartWebservice(Version As String) As IDisposable
            Dim Listener As New TcpListener(IPAddress.Loopback, 0)
            Listener.Start()
            Dim Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
            Listener.Stop()
            With Config
                .WebserviceVersion = Version
                .AllowBlockInvoices = True
                .EnableWorkflow = True
                .PasswordTest = "test-code"
                .PasswordOsp = "osp-code"
                .PasswordRemoveInvoice = "verwijder-code"
                If Version = "V2" Then
                    .KingWebserviceLocation = $"http://127.0.0.1:{Port}"
                    .WebService = New KingWebserviceV2
                    Return New KingWebserviceHost(Port, .PasswordTest, .PasswordOsp, .PasswordRemoveInvoice)
                End If
                .KingWebserviceLocation = $"127.0.0.1:{Port}"
                .WebService = New KingWebserviceV1
                Return New KingWebserviceHost(Port)
            End With
        End Function

        ''' <summary>
        ''' The webservice settings for an invoice's open item as KingFeedbackViewModel builds them.
        ''' </summary>
        Public Function Settings(Invoice As Invoice, BlockInvoiceInKing As Boolean) As WebserviceSettings
            Return New WebserviceSettings With {
                .AccessCode = Config.PasswordOsp, .AdministratieCode = Config.AdministratieCode, .BlockInvoiceInKing = BlockInvoiceInKing,
                .CreditorNumber = Invoice.CreditorNumber, .ExternalInvoiceID = Invoice.ExternalInvoiceID, .InvoiceDate = Invoice.InvoiceBookingDate,
                .KingWebserviceLocation = Config.KingWebserviceLocation, .MessageBoxService = Messages}
        End Function
    End Class

    ''' <summary>
    ''' The message box service of a view: records what is shown and answers with one result.
    ''' </summary>
    Public Class Answering
        Implements IMessageBoxService
        Public ReadOnly Shown As New List(Of String)
        Private ReadOnly Reply As MessageResult

        Public Sub New(Reply As MessageResult)
            Me.Reply = Reply
        End Sub

        Public Function Show(messageBoxText As String, caption As String, button As MessageButton, icon As MessageIcon, defaultResult As MessageResult) As MessageResult Implements IMessageBoxService.Show
            Shown.Add(messageBoxText)
            Return Reply
        End Function
    End Class
End Namespace
