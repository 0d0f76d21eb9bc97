' Analyzes the PDF of the invoice currently selected in InvoiceCollectionView and copies the
' results onto that invoice, then saves it. Analyze.ProcessInvoice returns a separate result
' object, and keyword corrections are applied to that object. Its fields are then copied onto the
' current item, each cut to a fixed length. Descriptions, item number and payment description are
' filled in from KingConfiguration templates and rules. The current item's UserIsEditing and
' DoNotPerformKingChecks flags are switched around particular assignments, so the order of
' assignments matters. A separate command deletes the selected invoice after the user confirms.
Imports System.Data.Odbc
Imports System.IO
Imports System.Runtime.Remoting.Contexts
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.Native
Imports DevExpress.Utils
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Ribbon
Imports EasyFrameWork.Mapping
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Data
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.Views
Imports SELVINIA.Common
Imports SELVINIA.Enums
Imports SELVINIA.ViewModel
Imports SELVINIA.AnalyzePDF
Imports SELVINIA.Workflow
Imports Factuur2King20.Commands
Imports iText.Kernel
Imports System.ServiceModel
Imports Factuur2King20.ViewModel.Invoice_ApprovalsViewModel
Imports Microsoft.ApplicationInsights
Imports Newtonsoft.Json
Imports System.IO.Compression

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region "Variables"
#End Region

#Region "Functions"
    ''' <summary>
    ''' The whole analysis runs only when InvoiceBulkActionCollectionDoesNotContainCurrentInvoice
    ''' returns True; otherwise only the start and finish log lines are written. processtype decides
    ''' which keyword category is checked ("CRED" or "DEB") and whether ApproveUserID is filled in.
    ''' Every change is made to whatever invoice is InvoiceCollectionView.View.CurrentItem at the
    ''' moment of each step.
    ''' </summary>
    Public Sub ProcessNewInvoice(ByVal processtype As ImportProcessType)
        If Logging.IsLoggingEnabled() Then
            _logger.Info("ANALYZE INVOICE")
        End If

        If InvoiceBulkActionCollectionDoesNotContainCurrentInvoice() = True Then
            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Analyseren factuur...")

            ' These empty defaults are what gets copied onto the current item when ProcessInvoice
            ' throws a PdfException, because processing continues after that catch instead of
            ' returning.
            Dim processedinvoice As New Model.Invoice With {.DoNotPerformKingChecks = True,
                                                                 .UserIsEditing = False,
                                                                 .CreditorNumber = "",
                                                                 .CustomerName = "",
                                                                 .ExternalCustomerID = "",
                                                                 .ExternalInvoiceID = "",
                                                                 .InvoiceDate = Date.MinValue,
                                                                 .InvoiceCostBookingDate = Date.MinValue,
                                                                 .InvoiceBookingDate = Date.MinValue,
                                                                 .InvoiceTotal = Nothing,
                                                                 .InvoiceVATTarriff = Nothing,
                                                                 .InvoiceVATTotal = Nothing,
                                                                 .KingVATCode = "",
                                                                 .LedgerNumber = "",
                                                                 .VATNumber = "",
                                                                 .InvoiceDescription = "",
                                                                 .PaymentDescription = "",
                                                                 .JournalRowDescription = "",
                                                                 .ItemNumber = "",
                                                                 .MatchNumberType = MatchNumberType.Btw}

            ' Only PdfException is caught here; any other exception from ProcessInvoice leaves
            ' this method before the outer Try below is entered.
            Try
                ' nieuwe factuur importeren
                processedinvoice = Analyze.ProcessInvoice(DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).PDFLocation, KingConfiguration, processtype, JournalRowCollection, MessageBoxService, SplashScreenService)

            Catch ex As PdfException
                ' The splash screen is hidden first so the error dialog is not covered by it;
                ' after the dialog, execution falls through and the default invoice is still
                ' written and saved.
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show(String.Format("Het PDF bestand ""{0}"" {1}is geen geldig PDF bestand of is beschadigd, het is hierdoor niet mogelijk de factuur te analyseren.{1}{1}U kunt de factuur handmatig verwerken in Factuur2King.", DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).PDFLocation, Environment.NewLine), "PDF bestand beschadigd", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                Try
                    ' Writing to the event log happens only when the source is registered, and any
                    ' failure while logging is swallowed so the user only sees the dialog above.
                    If EventLog.SourceExists("Factuur2King 2.0") Then
                        EventLog.WriteEntry("Factuur2King 2.0", ex.ToString(), EventLogEntryType.Error, 1)
                    End If
                Catch exx As Exception

                End Try

            End Try

            ' Both flags are put in this state before copying starts; further down, only the
            ' InvoiceDate assignment is made with checks enabled and editing flagged.
            DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).UserIsEditing = False
            DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).DoNotPerformKingChecks = True

            Try
                ' Keyword corrections are applied only when the analysis result points at a file
                ' that exists; the copying below runs either way.
                If File.Exists(processedinvoice.PDFLocation) Then
                    ' CHECK ALERTS, ETC.....
                    If Logging.IsLoggingEnabled() Then
                        _logger.Info("     Check for keywords that have been set up")
                    End If
                    ' The keyword rows are saved for the opened invoice and the creditor's remembered rows read under its administration.
                    processedinvoice.ID = DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).ID
                    processedinvoice.KingConfigID = DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).KingConfigID
                    ' Purchase imports (PDF or UBL) and workflow edits are checked against "CRED"
                    ' keywords, sales imports against "DEB"; any other process type skips keyword
                    ' corrections.
                    If processtype = ImportProcessType.ImportInvoice OrElse processtype = ImportProcessType.ImportUBLInvoice OrElse processtype = ImportProcessType.EditWorkflowInvoice Then ' Check Corrections
                        CheckKeywordsForCorrections(processedinvoice, KingAdministratieCode, False, "CRED")
                    ElseIf processtype = ImportProcessType.ImportSalesInvoice OrElse processtype = ImportProcessType.ImportUBLSalesInvoice Then
                        CheckKeywordsForCorrections(processedinvoice, KingAdministratieCode, False, "DEB")
                    End If

                End If

                If Logging.IsLoggingEnabled() Then
                    _logger.Info("     Write results to new invoice")
                End If

                ' Assigning CreditorNumber can raise an OdbcException. It is caught so that the
                ' user gets the advice about recreating external access and the remaining fields
                ' are still copied.
                Try
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).CreditorNumber = processedinvoice.CreditorNumber
                Catch ex As OdbcException
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.ShowMessage(String.Format("Er was een fout bij het ophalen van de vrije rubriek. Dit kan vaak worden{0}" &
                                                                "opgelost door de Externe Toegang (ODBC) opnieuw aan te maken in King.",
                                              Environment.NewLine),
                                              "Fout bij ophalen vrije rubriek",
                                              MessageButton.OK,
                                              MessageIcon.Error,
                                              MessageResult.OK)
                    ' Restores the splash text after the message box, so the rest of the analysis
                    ' continues under the same status text.
                    SplashScreenService.SetSplashScreenState("Analyseren factuur...")
                End Try
                ' Left cuts each text to the length allowed for the field; for example, a
                ' 130-character customer name is stored as its first 100 characters.
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).CustomerName = Left(processedinvoice.CustomerName, 100)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).ExternalCustomerID = Left(processedinvoice.ExternalCustomerID, 100)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).ExternalInvoiceID = Left(processedinvoice.ExternalInvoiceID, 100)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).WarehouseCreditorNumber = processedinvoice.WarehouseCreditorNumber
                ' Only InvoiceDate is assigned with King checks enabled and UserIsEditing True;
                ' both flags are put back right after, so the following assignments again run with
                ' checks off.
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).DoNotPerformKingChecks = False
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).UserIsEditing = True
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).InvoiceDate = processedinvoice.InvoiceDate
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).UserIsEditing = False
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).DoNotPerformKingChecks = True

                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).InvoiceTotal = processedinvoice.InvoiceTotal
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).KingVATCode = Left(processedinvoice.KingVATCode, 8)


                ' The self-assignment is done on the result object with UserIsEditing True so its
                ' setter runs again. It happens before the tariff and VAT total are copied onto
                ' the current item, so the copied values are the refreshed ones.
                If processedinvoice.InvoiceVATTotal Is Nothing Then
                    processedinvoice.UserIsEditing = True
                    processedinvoice.InvoiceVATTarriff = processedinvoice.InvoiceVATTarriff 'Refresh the vatbreakdown if it cant find a VAT2 / VAT3 Subtotal.
                    processedinvoice.UserIsEditing = False
                End If

                ' The code, tariff and VAT total are re-assigned in this order while UserIsEditing
                ' is True, so each setter runs again on the result object before its values are
                ' copied.
                If processedinvoice.NotSureAboutVATCode Then
                    processedinvoice.UserIsEditing = True
                    processedinvoice.KingVATCode = processedinvoice.KingVATCode 'Refresh the invoice if notsure is true.
                    processedinvoice.InvoiceVATTarriff = processedinvoice.InvoiceVATTarriff 'Refresh the invoice if notsure is true.
                    processedinvoice.InvoiceVATTotal = processedinvoice.InvoiceVATTotal
                    processedinvoice.UserIsEditing = False
                End If

                ' These two copies must stay after the refresh blocks above; moving them earlier
                ' would copy values computed before the refresh.
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).InvoiceVATTarriff = processedinvoice.InvoiceVATTarriff
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).InvoiceVATTotal = processedinvoice.InvoiceVATTotal

                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).InvoiceDescription = Left(processedinvoice.InvoiceDescription, 200)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).JournalRowDescription = Left(processedinvoice.JournalRowDescription, 200)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).LedgerNumber = Left(processedinvoice.LedgerNumber, 20)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).MatchNumberType = processedinvoice.MatchNumberType
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).PaymentDescription = Left(processedinvoice.PaymentDescription, 200)
                ' An OdbcException while setting VATNumber is ignored, and the current item keeps
                ' whatever VATNumber it already had.
                Try
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).VATNumber = Left(processedinvoice.VATNumber, 40)
                Catch ex As OdbcException

                End Try
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).CurrencyCode = Left(processedinvoice.CurrencyCode, 3)
                ' The description from the template always replaces the analysed description
                ' written a few lines up.
                processedinvoice.InvoiceDescription = GenerateDescription(processedinvoice)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).InvoiceDescription = Left(processedinvoice.InvoiceDescription, 200)
                ' The journal row description is generated only when analysis and keyword
                ' corrections left it blank. This must stay after GenerateDescription, because the
                ' journal row template can insert the invoice description.
                If String.IsNullOrWhiteSpace(processedinvoice.JournalRowDescription) Then
                    processedinvoice.JournalRowDescription = GenerateJournalRowDescription(processedinvoice)
                End If

                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).JournalRowDescription = Left(processedinvoice.JournalRowDescription, 200)

                ' For sales imports this may replace the analysed item number with the external
                ' invoice number; see GenerateItemNumberDescription.
                processedinvoice.ItemNumber = GenerateItemNumberDescription(processedinvoice)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).ItemNumber = Left(processedinvoice.ItemNumber, 30)

                processedinvoice.PaymentDescription = GeneratePaymentDescription(processedinvoice)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).PaymentDescription = Left(processedinvoice.PaymentDescription, 200)

                ' A freshly analysed invoice always starts out unapproved and not ready for
                ' export, both on the item and in the view model's InvoiceReadyForExport.
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).isApproved = False
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).isReadyForExport = False
                InvoiceReadyForExport = False

                Dim currentVersion = SELVINIAVersion.Instance
                ' ApproveUserID is set to the logged-in user only for process types other than the
                ' five listed, and only when the running version type is not MU.
                If processtype <> ImportProcessType.ImportInvoice AndAlso
                    processtype <> ImportProcessType.ImportSalesInvoice AndAlso
                    processtype <> ImportProcessType.ImportUBLInvoice AndAlso
                    processtype <> ImportProcessType.ImportUBLSalesInvoice AndAlso
                   processtype <> ImportProcessType.EditWorkflowInvoice AndAlso currentVersion.Type <> SELVINIA.Enums.Enums.SELVINIAType.MU Then
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).ApproveUserID = LoggedInUser.Instance.UserID
                End If
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).FactuurStatus = InvoiceStatus.Ingelezen
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).EditUserID = LoggedInUser.Instance.UserID

                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).FoundInvoiceVATRows = processedinvoice.FoundInvoiceVATRows

                ' JournalrowReferenceNumber is the only field, apart from InvoiceDate, that is
                ' assigned with UserIsEditing True on the current item.
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).UserIsEditing = True
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).JournalrowReferenceNumber = Left(processedinvoice.JournalrowReferenceNumber, 100)
                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).UserIsEditing = False


                DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).NotSureAboutVATCode = processedinvoice.NotSureAboutVATCode

                Try
                    ' For MU versions importing purchase invoices (PDF or UBL), approvers are
                    ' matched from workflow rules, and the existing ApproveInvoiceCollection is
                    ' passed in. Any exception is ignored, which leaves the previous collection in
                    ' place.
                    If currentVersion.Type = SELVINIA.Enums.Enums.SELVINIAType.MU AndAlso (processtype = ImportProcessType.ImportInvoice OrElse processtype = ImportProcessType.ImportUBLInvoice) Then

                        DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).ApproveInvoiceCollection = MatchApproversToInvoice.MatchApproversBasedOnWorkflowRules(DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice), True, KingConfiguration, SplitInvoiceCollection, MessageBoxService, KingConfigUserRight, DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).ApproveInvoiceCollection)
                    End If
                Catch ex As Exception

                End Try

                If Logging.IsLoggingEnabled() Then
                    _logger.Info(" ANALYSE INVOICE RESULT")
                    WriteInvoiceDataToLog(DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice))
                End If

                If Logging.IsLoggingEnabled() Then
                    _logger.Info(" Save analysis results")
                End If
                ' Changes are saved only when nothing above threw; any exception skips the save
                ' and goes to the handlers below.
                SaveChanges(False)

            Catch ex As System.IndexOutOfRangeException
                ' An IndexOutOfRangeException is only written to the event log; no message is
                ' shown to the user.
                Try
                    If EventLog.SourceExists("Factuur2King 2.0") Then
                        EventLog.WriteEntry("Factuur2King 2.0", ex.ToString(), EventLogEntryType.Error, 1)
                    End If
                Catch exx As Exception

                End Try

            Catch ex As Exception
                ' The detailed message is shown only when the event source exists; otherwise the
                ' fallback message shows the original exception. If the event log call itself
                ' throws, the fallback message shows that exception instead of the original one.
                Try
                    If EventLog.SourceExists("Factuur2King 2.0") Then
                        EventLog.WriteEntry("Factuur2King 2.0", ex.ToString(), EventLogEntryType.Error, 1)

                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show(String.Format("Er heeft zich een onbekende fout voorgedaan in Factuur2King tijdens het inlezen van factuur ""{2}"" met de omschrijving ""{0}"".{1}{1}Deze fout is vastgelegd in het Toepassing logboek van Windows.{1}{1}Neem contact op met uw systeembeheerder of de King helpdesk voor verdere hulp.", ex.Message, vbCrLf, DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice).PDFLocation), "Onbekende fout", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                    Else
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show(String.Format("Er heeft zich een onbekende fout voorgedaan in Factuur2King. Neem contact op met uw systeembeheerder of de King helpdesk. Maak een screenshot van de foutmelding of kopieer de inhoud van deze foutmelding met de CTRL+C sneltoets en plak deze in een e-mail of tekstdocument.{0}{0}{1}", vbCrLf, ex), "Onbekende fout", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                    End If
                Catch exx As Exception
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show(String.Format("Er heeft zich een onbekende fout voorgedaan in Factuur2King. Neem contact op met uw systeembeheerder of de King helpdesk. Maak een screenshot van de foutmelding of kopieer de inhoud van deze foutmelding met de CTRL+C sneltoets en plak deze in een e-mail of tekstdocument.{0}{0}{1}", vbCrLf, exx), "Onbekende fout", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                End Try

            End Try
            ' The splash screen is hidden here on every path that reaches the end of the analysis
            ' block, including after the handled exceptions.
            SplashScreenService.HideSplashScreen()
        End If

        If Logging.IsLoggingEnabled() Then
            _logger.Info("FINISHED ANALYZING INVOICE")
        End If

    End Sub

    ''' <summary>
    ''' Fills the CustomDescription template by replacing each placeholder with the invoice value;
    ''' for example, "&lt;bedrijfsnaam&gt; &lt;factuurnummer&gt;" with CustomerName "ABC" and
    ''' ExternalInvoiceID "F123" gives "ABC F123", and "&lt;leeg&gt;" is removed. Any exception,
    ''' such as a missing template, returns the invoice's existing InvoiceDescription. The invoice
    ''' is passed ByRef but is not changed here.
    ''' </summary>
    Public Function GenerateDescription(ByRef processedinvoice As Model.Invoice) As String
        Try
            Return KingConfiguration.CustomDescription.Replace("<bedrijfsnaam>", processedinvoice.CustomerName).Replace("<zoekcode>", processedinvoice.CompanyShortCode).Replace("<crediteurnummer>", processedinvoice.CreditorNumber).Replace("<klantnummer>", processedinvoice.ExternalCustomerID).Replace("<factuurnummer>", processedinvoice.ExternalInvoiceID).Replace("<leeg>", "")
        Catch ex As Exception
            Return processedinvoice.InvoiceDescription
        End Try
    End Function

    ''' <summary>
    ''' Works like GenerateDescription on the CustomJournalRowDescription template. It also supports
    ''' "&lt;boekstukomschrijving&gt;", which inserts the invoice's current InvoiceDescription. On
    ''' any exception the existing JournalRowDescription is returned.
    ''' </summary>
    Public Function GenerateJournalRowDescription(ByRef processedinvoice As Model.Invoice) As String
        Try
            Return KingConfiguration.CustomJournalRowDescription.Replace("<bedrijfsnaam>", processedinvoice.CustomerName).Replace("<zoekcode>", processedinvoice.CompanyShortCode).Replace("<crediteurnummer>", processedinvoice.CreditorNumber).Replace("<klantnummer>", processedinvoice.ExternalCustomerID).Replace("<factuurnummer>", processedinvoice.ExternalInvoiceID).Replace("<boekstukomschrijving>", processedinvoice.InvoiceDescription).Replace("<leeg>", "")
        Catch ex As Exception
            Return processedinvoice.JournalRowDescription
        End Try
    End Function

    ''' <summary>
    ''' The branch depends on the _processType field, not on the processtype argument of
    ''' ProcessNewInvoice. Purchase imports and workflow edits keep the analysed item number. Sales
    ''' imports use ExternalInvoiceID only when both configuration flags are on and that ID is made
    ''' up of digits and spaces only; "100 45" qualifies, "F-12" does not. Errors and other process
    ''' types fall back to ItemNumber.
    ''' </summary>
    Public Function GenerateItemNumberDescription(ByRef processedinvoice As Model.Invoice) As String

        Try
            If _processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.ImportUBLInvoice OrElse _processType = ImportProcessType.EditWorkflowInvoice Then
                Return processedinvoice.ItemNumber
            ElseIf _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice Then
                ' And is used between two Booleans, so both flags must be True.
                Dim useInvoiceID = KingConfiguration.ManualItemNumberSalesInvoices And KingConfiguration.ManualItemNumberISExternalInvoiceID
                If useInvoiceID Then
                    ' A Nothing ExternalInvoiceID makes IsMatch throw, and the catch below then
                    ' returns ItemNumber.
                    If Regex.IsMatch(processedinvoice.ExternalInvoiceID, "^[0-9 ]+$") Then
                        Return processedinvoice.ExternalInvoiceID
                    End If
                End If

                Return processedinvoice.ItemNumber
            End If
        Catch ex As Exception

        End Try

        Return processedinvoice.ItemNumber
    End Function

    ''' <summary>
    ''' When all five identifying fields are empty (Nothing also compares equal to "" in Visual
    ''' Basic), the existing PaymentDescription is kept. Otherwise the CustomPaymentDescription
    ''' template is filled in the same way as GenerateDescription. An exception returns the existing
    ''' PaymentDescription.
    ''' </summary>
    Public Function GeneratePaymentDescription(ByRef processedinvoice As Model.Invoice) As String

        Try
            If processedinvoice.CustomerName = "" AndAlso processedinvoice.CompanyShortCode = "" AndAlso processedinvoice.CreditorNumber = "" AndAlso processedinvoice.ExternalCustomerID = "" AndAlso processedinvoice.ExternalInvoiceID = "" Then
                Return processedinvoice.PaymentDescription
            Else
                Return KingConfiguration.CustomPaymentDescription.Replace("<bedrijfsnaam>", processedinvoice.CustomerName).Replace("<zoekcode>", processedinvoice.CompanyShortCode).Replace("<crediteurnummer>", processedinvoice.CreditorNumber).Replace("<klantnummer>", processedinvoice.ExternalCustomerID).Replace("<factuurnummer>", processedinvoice.ExternalInvoiceID).Replace("<leeg>", "")
            End If
        Catch ex As Exception
            Return processedinvoice.PaymentDescription
        End Try

    End Function

#End Region

#Region "Commands"

    ''' <summary>
    ''' Exposes the _DeleteInvoiceCommand backing field, which this property never creates or
    ''' changes.
    ''' </summary>
    Public ReadOnly Property DeleteInvoiceCommand() As Commands.DelegateCommand(Of Object)
        Get
            Return _DeleteInvoiceCommand
        End Get
    End Property

    ''' <summary>
    ''' Asks for confirmation, with Yes as the default answer. The invoice is deleted only when the
    ''' user answers Yes and a current item is selected; otherwise nothing happens.
    ''' </summary>
    Public Sub DeleteInvoiceCommand_Execute(ByVal arg As Object)
        Dim dialogresult = MessageBoxService.Show("Weet u zeker dat u deze factuur wilt verwijderen?", "Factuur verwijderen?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes)

        If dialogresult = MessageBoxResult.Yes Then
            Dim tmp = DirectCast(InvoiceCollectionView.View.CurrentItem, Model.Invoice)
            If tmp IsNot Nothing Then
                DeleteInvoiceFromTable(tmp, True, MessageBoxResult.None, True)
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
