Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports DevExpress.Mvvm
Imports SELVINIA.AnalyzePDF
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Fonts.Standard14Fonts
Imports UglyToad.PdfPig.Writer
Imports Xunit

Namespace King
    ''' <summary>
    ''' A batch of scanned invoices read in from the administration's invoice folder, as the start
    ''' screen's batch start runs it: LoadInvoices.Load and LoadKingConfiguration.loadConfiguration
    ''' name WPF message box types, which Mono cannot compile, so the import starts at
    ''' ProcessInvoices.GetPDFFiles with the configuration as loadConfiguration fills it in. A PDF
    ''' is saved unread; the check screen reads it when it opens the invoice.
    ''' </summary>
    Public Class ImportInvoicesTests
        Implements IDisposable
        Private ReadOnly Data As New KingTestData
        Private ReadOnly Splash As New Splash
        Private ReadOnly Culture As CultureInfo = Thread.CurrentThread.CurrentCulture

        ' The program runs in Dutch (App.OnStartup).
        Public Sub New()
            Thread.CurrentThread.CurrentCulture = New CultureInfo("nl-NL")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Thread.CurrentThread.CurrentCulture = Culture
        End Sub

        <Fact>
        Public Sub AScannedInvoiceIsMovedForProcessingAndSavedAsANewPurchaseInvoice()
            ' As loadConfiguration fills them in: the own VAT number from King, the invoice folder
            ' with "<admin>" filled in and a separator at the end.
            Data.Config.OwnVATID = "NL001122334B01"
            Data.Config.LocatiePDFScanBestanden = Path.Combine(Data.Folder, KingTestData.Admin) & Path.DirectorySeparatorChar
            Directory.CreateDirectory(Data.Config.LocatiePDFScanBestanden)
            KingTestData.King("tabNawRekening", "NawRekNawGid, NawRekBankRekening, NawRekIsIBAN", 1, "NL91ABNA0417164300", 1)
            Dim Builder As New PdfDocumentBuilder
            Dim Font = Builder.AddStandard14Font(Standard14Font.Helvetica)
            Dim Page = Builder.AddPage(595, 842)
            Dim Lines = {"Bakker BV", "IBAN NL91 ABNA 0417 1643 00", "Factuurnummer: 240457", "Factuurdatum: 15-03-2024", "BTW 21% over 100,00 21,00", "Totaal te betalen 121,00"}
            For Line = 0 To Lines.Length - 1
                Page.AddText(Lines(Line), 10, New PdfPoint(50, 800 - 16 * Line), Font)
            Next
            Dim Scanned = Path.Combine(Data.Config.LocatiePDFScanBestanden, "factuur 240457.pdf")
            File.WriteAllBytes(Scanned, Builder.Build())

            Assert.Equal("", ProcessInvoices.GetPDFFiles(ImportProcessType.ImportInvoice, Splash, Data.Messages, Data.Config))

            Dim Saved = ProcessInvoices.GetInvoicesByKingConfigID(Data.Config.ID, "CRED").Single
            Assert.Equal((InvoiceStatus.Geimporteerd, False), (Saved.FactuurStatus, Saved.isApproved))
            ' Moved into "processing" beside it, under a name without spaces (the program builds Windows paths).
            Assert.False(File.Exists(Scanned))
            Assert.Equal(Path.GetDirectoryName(Scanned) & "\processing\factuur_240457.pdf", Saved.PDFLocation)

            ' What the check screen reads from the saved file when it opens the invoice (CheckInvoiceViewModel.ProcessNewInvoice).
            Dim Read = Analyze.ProcessInvoice(Saved.PDFLocation, Data.Config, ImportProcessType.ImportInvoice, New FullyObservableCollection(Of JournalRow), Data.Messages, Splash)
            Assert.Equal(("1001", "240457", #2024-03-15#, 121D), (Read.CreditorNumber, Read.ExternalInvoiceID, Read.InvoiceDate, Read.InvoiceTotal))
        End Sub

        <Fact>
        Public Sub AScannedInvoiceThatCannotBeMovedLeavesTheNextImportFree()
            ' A multi-user install flags its configuration while an import runs.
            SELVINIAVersion.Instance.Type = SELVINIAType.MU
            Try
                ' A folder this deep leaves no room for the file name in the 200 characters of the processing path.
                Data.Config.LocatiePDFScanBestanden = Path.Combine(Enumerable.Repeat("Inkoopfacturen", 12).Prepend(Data.Folder).ToArray)
                Directory.CreateDirectory(Data.Config.LocatiePDFScanBestanden)
                File.WriteAllText(Path.Combine(Data.Config.LocatiePDFScanBestanden, "factuur.pdf"), "")

                Assert.StartsWith("Het bestand", ProcessInvoices.GetPDFFiles(ImportProcessType.ImportInvoice, Splash, Data.Messages, Data.Config))
                Assert.False(ImportInProgress.CheckImportInProgress(Data.Config))
            Finally
                SELVINIAVersion.Instance.Type = SELVINIAType.SU
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' The splash screen of a view, shown nowhere.
    ''' </summary>
    Public Class Splash
        Implements ISplashScreenService

        Public ReadOnly Property IsSplashScreenActive As Boolean Implements ISplashScreenService.IsSplashScreenActive
        Public Sub ShowSplashScreen(documentType As String) Implements ISplashScreenService.ShowSplashScreen
        End Sub
        Public Sub HideSplashScreen() Implements ISplashScreenService.HideSplashScreen
        End Sub
        Public Sub SetSplashScreenState(state As Object) Implements ISplashScreenService.SetSplashScreenState
        End Sub
        Public Sub SetSplashScreenProgress(progress As Double, maxProgress As Double) Implements ISplashScreenService.SetSplashScreenProgress
        End Sub
    End Class
End Namespace
