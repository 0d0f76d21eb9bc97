Imports System.Data
Imports System.Globalization
Imports System.IO
Imports DevExpress.Mvvm
Imports log4net
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers

Namespace Global.SELVINIA.King
    ''' <summary>
    ''' Books invoices, relations and ledger accounts in King through King's import jobs: the
    ''' import file of a job is written where King's job definition says (the *JobFilename fields
    ''' of the KingConfig), King's job program (KingConfig.LocatieKingjobexe) imports it and writes
    ''' the job's log (the KingJobFoutlog* fields). The files are DataSet XML: one element per
    ''' record, named after the King fields they fill. Shared members only, so the callers can
    ''' import the class.
    ''' </summary>
    Public NotInheritable Class ExportToKingService
        Private Shared _logger As ILog = LogManager.GetLogger(GetType(ExportToKingService).ToString)

        ''' <summary>
        ''' The archive documents of the last CreateXML, which only holds invoices that have no
        ''' archive document in King yet. KingFeedbackViewModel runs the archive job only when it
        ''' holds rows.
        ''' </summary>
        Public Shared dsDIGITAAL_ARCHIEF As New DigitaalArchief

        Public Class DigitaalArchief
            Inherits DataSet
            Public ReadOnly DIGITAAL_ARCHIEFSTUK As DataTable

            Public Sub New()
                MyBase.New("DIGITAAL_ARCHIEF")
                DIGITAAL_ARCHIEFSTUK = ImportTable(Me, "DIGITAAL_ARCHIEFSTUK", "DarExternID", "NawFilNummer", "RelatieSoort", "DarBestandsnaam", "DarAangemaaktDoor")
            End Sub
        End Class

#Region "Journal entries and archive documents"

        ''' <summary>
        ''' Writes the journal file (KingConfig.JournalJobFilename) and the archive file
        ''' (ArchiveJobFilename) for the invoices booked from StartDate to EndDate, the bounds of a
        ''' King book year. An invoice gets an archive document (under a new DAExternID) until King
        ''' has one (DAingelezen). ExtraExport writes the journal file only, for an extra
        ''' administration that books the invoices without their archive documents. Returns False,
        ''' after telling the user, when a file cannot be written.
        ''' </summary>
        Public Shared Function CreateXML(StartDate As String, EndDate As String, KingConfiguration As KingConfig, InvoiceCollection As FullyObservableCollection(Of Invoice), process As ImportProcessType, Optional ExtraExport As Boolean = False, Optional MessageBoxService As IMessageBoxService = Nothing) As Boolean
            Return WriteInvoiceFiles(StartDate, EndDate, KingConfiguration, InvoiceCollection, process, Not ExtraExport, True, MessageBoxService)
        End Function

        ''' <summary>
        ''' As CreateXML, for ZENNEDEX invoices, whose journal file King gets from their own XML
        ''' (KingFeedbackViewModel.ProcessZENNEDEXInvoices): the archive file only.
        ''' </summary>
        Public Shared Function Custom_CreateXML_ZENNEDEX(StartDate As String, EndDate As String, KingConfiguration As KingConfig, InvoiceCollection As FullyObservableCollection(Of Invoice), process As ImportProcessType, MessageBoxService As IMessageBoxService) As Boolean
            Return WriteInvoiceFiles(StartDate, EndDate, KingConfiguration, InvoiceCollection, process, True, False, MessageBoxService)
        End Function

        Private Shared Function WriteInvoiceFiles(StartDate As String, EndDate As String, KingConfiguration As KingConfig, InvoiceCollection As FullyObservableCollection(Of Invoice), process As ImportProcessType, Archive As Boolean, Journal As Boolean, MessageBoxService As IMessageBoxService) As Boolean
            Dim Journaal As New DataSet("JOURNAAL")
            Dim Regels = ImportTable(Journaal, "JOURNAALREGEL", "JournaalpostNummer", "JpDgbCode", "Boekdatum", "BoekstukNummer", "OmsJournaalPost", "RekeningSoort", "JrRksInvoer", "IsCreditBoeking", "JrValutaBedrag", "JrBtwCode", "JrBtwBedrag", "OmsJournaalRegel", "JrReferentie", "JrFactuurDatum", "JrVervalDatum", "JrBetalingsKenmerk")
            If Archive Then dsDIGITAAL_ARCHIEF.DIGITAAL_ARCHIEFSTUK.Clear()
            Dim Sales = IsSales(process)
            Dim RelatieSoort = If(Sales, "D", "C")
            Dim Post = 0

            Try
                Dim FirstDay = CDate(StartDate).Date, LastDay = CDate(EndDate).Date
                For Each invoice In InvoiceCollection.Where(Function(x) x.InvoiceBookingDate.Date >= FirstDay AndAlso x.InvoiceBookingDate.Date <= LastDay)
                    If Archive AndAlso String.IsNullOrWhiteSpace(invoice.DAingelezen) Then
                        invoice.DAExternID = Guid.NewGuid.ToString("N")
                        invoice.GeneratedExternalID = invoice.DAExternID
                        dsDIGITAAL_ARCHIEF.DIGITAAL_ARCHIEFSTUK.Rows.Add(invoice.DAExternID, invoice.CreditorNumber, RelatieSoort, invoice.PDFLocation, "Factuur2King")
                    End If
                    If Not Journal Then Continue For

                    ' One journal entry: the relation's line for the invoice total (credit for a
                    ' purchase, debit for a sale) against the ledger lines, net, each with its VAT.
                    Post += 1
                    Dim Dagboek = DagboekCode(invoice, KingConfiguration, Sales)
                    Dim AddLine = Sub(Soort As String, Account As String, Amount As Decimal, Credit As Boolean, VATCode As String, VAT As Decimal, Description As String, Reference As String)
                                      Regels.Rows.Add(Post, Dagboek, DateText(invoice.InvoiceBookingDate), invoice.ItemNumber, invoice.InvoiceDescription, Soort, Account, If(Credit, "1", "0"),
                                                      Amount.ToString(CultureInfo.InvariantCulture), VATCode, VAT.ToString(CultureInfo.InvariantCulture), Description, Reference,
                                                      DateText(invoice.InvoiceDate), DateText(invoice.InvoiceDueDate), invoice.PaymentDescription)
                                  End Sub
                    AddLine(RelatieSoort, invoice.CreditorNumber, invoice.InvoiceTotal.GetValueOrDefault, Not Sales, Nothing, 0, If(invoice.JournalRowDescription, invoice.InvoiceDescription), invoice.ExternalInvoiceID)
                    If invoice.SplitCollection IsNot Nothing AndAlso invoice.SplitCollection.Any Then
                        For Each row In invoice.SplitCollection
                            Dim VAT = row.LineVATTotal.GetValueOrDefault
                            AddLine("G", row.LineLedgerNumber, row.LineTotal.GetValueOrDefault - If(row.VATIncluded, VAT, 0), Sales, row.LineKingVATCode, VAT, If(row.RowDescription, invoice.JournalRowDescription), row.LineInvoiceReference)
                        Next
                    Else
                        Dim VAT = invoice.InvoiceVATTotal.GetValueOrDefault
                        AddLine("G", invoice.LedgerNumber, invoice.InvoiceTotal.GetValueOrDefault - VAT, Sales, invoice.KingVATCode, VAT, invoice.JournalRowDescription, Nothing)
                    End If
                Next

                If Journal Then Journaal.WriteXml(KingConfiguration.JournalJobFilename)
                If Archive AndAlso dsDIGITAAL_ARCHIEF.DIGITAAL_ARCHIEFSTUK.Rows.Count > 0 Then dsDIGITAAL_ARCHIEF.WriteXml(KingConfiguration.ArchiveJobFilename)
                Return True
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled Then _logger.Error("CreateXML", ex)
                MessageBoxService?.ShowMessage($"Fout bij het aanmaken van de exportbestanden voor King: {ex.Message}{Environment.NewLine}{Environment.NewLine}Controleer de instellingen van de King jobs.", "Fout bij export", MessageButton.OK, MessageIcon.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The journal of the invoice, chosen as KingDatabase.DoesJournaalpostExist looks for it:
        ''' warehouse lines take the warehouse journal, project lines the project journal, sales
        ''' invoices the sales journal.
        ''' </summary>
        Private Shared Function DagboekCode(invoice As Invoice, KingConfiguration As KingConfig, Sales As Boolean) As String
            If Sales Then Return KingConfiguration.KingDagboekCodeVerkoopfacturen
            Dim Code = KingConfiguration.KingDagboekCode
            If invoice.SplitCollection?.Any(Function(x) x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP") Then
                Code = If(String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.WarehouseKingDagboekCode), KingConfigSingleton.Instance.WarehouseReceiptSettings?.KingPurchaseDagboek, KingConfigSingleton.Instance.WarehouseKingDagboekCode)
            End If
            If invoice.SplitCollection?.Any(Function(x) x.ProjectConnected) AndAlso Not String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.ProjectKingDagboekCode) Then
                Code = KingConfigSingleton.Instance.ProjectKingDagboekCode
            End If
            Return Code
        End Function

        Private Shared Function IsSales(process As ImportProcessType) As Boolean
            Return process = ImportProcessType.ImportSalesInvoice OrElse process = ImportProcessType.ImportUBLSalesInvoice OrElse process = ImportProcessType.Rekendebiteuren
        End Function

        ''' <summary>
        ''' Fills FAingelezen ("boekingsgang / boekstuk") when King holds the invoice's journal
        ''' entry, booked since StartDate (yyyy-MM-dd); empty when it does not.
        ''' </summary>
        Public Shared Function CheckIfJournaalpostExists(invoice As Invoice, KingConfiguration As KingConfig, StartDate As String) As Invoice
            invoice.FAingelezen = KingDatabase.DoesJournaalpostExist(invoice, KingConfiguration, StartDate)
            Return invoice
        End Function

        ''' <summary>
        ''' Fills DAingelezen and KingPDFLocation (King's copy of the PDF) when King holds the
        ''' invoice's archive document (DAExternID).
        ''' </summary>
        Public Shared Function CheckIfArchiefstukExists(invoice As Invoice, KingConfiguration As KingConfig) As Invoice
            If String.IsNullOrWhiteSpace(invoice.DAExternID) Then Return invoice
            Dim Archiefstuk = KingDatabase.DoesArchiefstukExist(invoice.DAExternID, invoice.CreditorNumber, invoice.PDFLocation)
            invoice.DAingelezen = Archiefstuk.DAIngelezen
            invoice.KingPDFLocation = Archiefstuk.KingPDFLocation
            Return invoice
        End Function

        ''' <summary>
        ''' Removes an invoice's earlier journal entry (FAingelezen) from King through the
        ''' webservice (the removal access code), once its new entry is booked. When that fails the
        ''' user is told to remove it by hand. DeleteFromSELVINIA also removes the invoice itself
        ''' from the Factuur2King database (the original of an edited workflow invoice).
        ''' </summary>
        Public Shared Sub DeleteOldInvoiceInKing(KingConfiguration As KingConfig, InvoiceID As Long, ExternalInvoiceID As String, FAingelezen As String, InvoiceDate As DateTime, SplashScreenService As ISplashScreenService, MessageBoxService As IMessageBoxService, DeleteFromSELVINIA As Boolean)
            Dim Deleted = False
            Dim Parts = If(FAingelezen, "").Split("/"c)
            If Parts.Length = 2 AndAlso KingConfiguration.WebService IsNot Nothing Then
                Dim Settings As New WebserviceSettings With {
                    .AccessCode = KingConfiguration.PasswordRemoveInvoice,
                    .AdministratieCode = KingConfiguration.AdministratieCode,
                    .DeletedInvoiceInSELVINIA = DeleteFromSELVINIA,
                    .ExternalInvoiceID = ExternalInvoiceID,
                    .InvoiceDate = InvoiceDate,
                    .KingWebserviceLocation = KingConfiguration.KingWebserviceLocation,
                    .MessageBoxService = MessageBoxService,
                    .SplashScreenService = SplashScreenService
                }
                Dim JournalPostNumber = KingDatabase.GetJournaalpostNumber(Parts(0).Trim, Parts(1).Trim)
                Dim Result As New Tuple(Of Boolean, Boolean)(False, False)
                Do While Not Result.Item1
                    Result = KingConfiguration.WebService.DeleteInvoiceInKing(Settings, DateText(InvoiceDate), Parts(0).Trim, JournalPostNumber)
                Loop
                Deleted = Result.Item2
            End If
            If Not Deleted Then
                SplashScreenService?.HideSplashScreen()
                MessageBoxService?.ShowMessage($"De oude journaalpost {FAingelezen} van factuur {ExternalInvoiceID} kon niet worden verwijderd uit King.{Environment.NewLine}Verwijder deze journaalpost handmatig in King.", "Oude journaalpost niet verwijderd", MessageButton.OK, MessageIcon.Warning)
            End If
            If DeleteFromSELVINIA Then Call New Invoice().DeleteInvoiceByID(InvoiceID)
        End Sub

#End Region

#Region "King jobs"

        ''' <summary>
        ''' Runs King's job program for a job of an administration, for the book year ending on
        ''' EndDate (any date text, passed as yyyy-MM-dd; none when empty), and waits for it. True
        ''' when the job ran; what it imported is in its log (GetKingJobLog).
        ''' </summary>
        Public Shared Function StartKingJobs(KingJobExe As String, AdministratieCode As String, JobNumber As String, EndDate As String, MessageBoxService As IMessageBoxService) As Boolean
            Try
                Dim YearEnd As Date
                Dim Arguments = $"""{AdministratieCode}"" {JobNumber}" & If(Date.TryParse(EndDate, YearEnd), " " & DateText(YearEnd), "")
                If Logging.IsLoggingEnabled Then _logger.Info($"    Start {KingJobExe} {Arguments}")
                Using Job = Process.Start(New ProcessStartInfo(KingJobExe, Arguments) With {.UseShellExecute = False, .CreateNoWindow = True})
                    Job.WaitForExit()
                    Return Job.ExitCode = 0
                End Using
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled Then _logger.Error("StartKingJobs", ex)
                MessageBoxService?.ShowMessage($"King job {JobNumber} kon niet worden gestart ({KingJobExe}): {ex.Message}", "Fout bij starten King job", MessageButton.OK, MessageIcon.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Appends a job's log to Result, when the job wrote it since Since.
        ''' </summary>
        Public Shared Sub GetKingJobLog(LogFile As String, Since As DateTime, ByRef Result As String)
            Dim NewLines = Environment.NewLine & Environment.NewLine
            Try
                If Not File.Exists(LogFile) Then
                    Result &= $"{NewLines}King Jobs logbestand {LogFile} kan niet worden geopend, controleer configuratie"
                ElseIf File.GetLastWriteTime(LogFile) < Since Then
                    Result &= $"{NewLines}De King job heeft geen nieuw logbestand {LogFile} geschreven"
                Else
                    Result &= NewLines & File.ReadAllText(LogFile).TrimEnd
                End If
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled Then _logger.Error("GetKingJobLog", ex)
                Result &= $"{NewLines}King Jobs logbestand {LogFile} kan niet worden gelezen: {ex.Message}"
            End Try
        End Sub

        ''' <summary>
        ''' Copies an invoice's file (PDF, UBL or Excel; none when empty) into Folder. A file that
        ''' is missing or already there throws, so the caller keeps the invoice.
        ''' </summary>
        Public Shared Sub CopyInvoicesForProcessingWorkflowTemporaryLocation(FileLocation As String, Folder As String, MessageBoxService As IMessageBoxService)
            If String.IsNullOrWhiteSpace(FileLocation) Then Return
            Directory.CreateDirectory(Folder)
            File.Copy(FileLocation, Path.Combine(Folder, Path.GetFileName(FileLocation)))
        End Sub

#End Region

#Region "Creditors, debtors and ledger accounts"

        ''' <summary>
        ''' Creates a creditor in King with the creditor job of the loaded administration
        ''' (KingConfigSingleton); King numbers it when CreditorNumber is empty.
        ''' </summary>
        Public Shared Sub GenerateCrediteurenXML(NewRelation As Relation, MessageBoxService As IMessageBoxService)
            ImportRelation(NewRelation, "CREDITEUREN", "CREDITEUR", KingConfigSingleton.Instance.CreditorJobFilename, KingConfigSingleton.Instance.CreditorJobNumber, MessageBoxService)
        End Sub

        Public Shared Sub GenerateDebiteurenXML(NewRelation As Relation, MessageBoxService As IMessageBoxService)
            ImportRelation(NewRelation, "DEBITEUREN", "DEBITEUR", KingConfigSingleton.Instance.DebtorJobFilename, KingConfigSingleton.Instance.DebtorJobNumber, MessageBoxService)
        End Sub

        Private Shared Sub ImportRelation(NewRelation As Relation, FileName As String, RecordName As String, JobFilename As String, JobNumber As String, MessageBoxService As IMessageBoxService)
            Dim Data As New DataSet(FileName)
            With NewRelation
                ImportTable(Data, RecordName, "NawFilNummer", "NawFilZoekcode", "AdrNaam1", "AdrNaam2", "AdrStraat", "AdrHuisnummer", "AdrPostcode", "AdrPlaats", "Landcode", "NawBtwNummer", "NawKvkNummer", "NawFilBtwCode", "NawFilBtcNummer", "TegenRekening", "NawRekBankRekening").
                    Rows.Add(.CreditorNumber, .KingZoekcode, .CompanyName, .CompanyName2, .StreetName, .HouseNumber, .PostalCode, .City, .CountryCode, .VATNumber, .KvKNumber, .KingVATCode, .KingPaymentCondition, .LedgerNumber, .IBANNumber)
            End With
            RunImport(Data, JobFilename, JobNumber, MessageBoxService)
        End Sub

        ''' <summary>
        ''' Creates a ledger account in King with the ledger job; with a cost centre or carrier
        ''' (KPNumber, KDNumber) the account "number.KP.KD" too. LedgerNumberExists: the number
        ''' itself is in King already, only its extension is new.
        ''' </summary>
        Public Shared Sub GenerateLedgerXML(NewLedger As Ledger, LedgerNumberExists As Boolean, MessageBoxService As IMessageBoxService)
            Dim Data As New DataSet("GROOTBOEKREKENINGEN")
            Dim Records = ImportTable(Data, "GROOTBOEKREKENING", "RksNummer", "RksInvoer", "RksNaam", "DefaultSoort", "DefaultBoekZijde", "AfdrukZijde")
            Dim Extension = If(String.IsNullOrEmpty(NewLedger.KDNumber), If(String.IsNullOrEmpty(NewLedger.KPNumber), "", $".{NewLedger.KPNumber}"), $".{NewLedger.KPNumber}.{NewLedger.KDNumber}")
            If Not LedgerNumberExists Then Records.Rows.Add(NewLedger.LedgerNumber, NewLedger.LedgerNumber, NewLedger.Description, NewLedger.Type, NewLedger.BookingSide, NewLedger.PrintingSide)
            If Extension <> "" Then Records.Rows.Add(NewLedger.LedgerNumber, NewLedger.LedgerNumber & Extension, NewLedger.Description, NewLedger.Type, NewLedger.BookingSide, NewLedger.PrintingSide)
            RunImport(Data, KingConfigSingleton.Instance.LedgerJobFilename, KingConfigSingleton.Instance.LedgerJobNumber, MessageBoxService)
        End Sub

        Private Shared Sub RunImport(Data As DataSet, JobFilename As String, JobNumber As String, MessageBoxService As IMessageBoxService)
            Try
                Data.WriteXml(JobFilename)
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled Then _logger.Error("Write " & Data.DataSetName, ex)
                MessageBoxService?.ShowMessage($"Fout bij het aanmaken van het importbestand {JobFilename}: {ex.Message}", "Fout bij export", MessageButton.OK, MessageIcon.Error)
                Return
            End Try
            StartKingJobs(KingConfigSingleton.Instance.LocatieKingjobexe, KingConfigSingleton.Instance.AdministratieCode, JobNumber, "", MessageBoxService)
        End Sub

#End Region

        Private Shared Function ImportTable(Data As DataSet, Name As String, ParamArray Columns As String()) As DataTable
            Dim Table = Data.Tables.Add(Name)
            For Each Column In Columns
                Table.Columns.Add(Column)
            Next
            Return Table
        End Function

        Private Shared Function DateText(Value As Date) As String
            Return Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function

    End Class
End Namespace
