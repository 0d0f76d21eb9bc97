' Imports invoice files from configured folders and saves each one as an Invoice record. The files
' are scanned PDFs (optionally with a same-named .xlsx), journal XML exports, or UBL XML files
' paired with a PDF. GetPDFFiles picks the folder from the ImportProcessType and hands it to
' LoadNewPDFFiles, Custom_GetXMLFiles or GetUBLFiles. Each of those first moves every file into a
' "processing" subfolder through MoveInvoicesForProcessing, then builds an Invoice and saves it
' between ImportInProgress.SetImportInProgress and ResetImportInProgress. GetInvoicesFromDatabase
' loads saved invoices by type and, in the MU edition, filters them by importing user and by
' whether another user has them in use. The shared file counters and CurrencyCollection carry
' state from one call to the next.
Imports DevExpress.Mvvm
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports System.Linq
Imports System.Windows
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Helpers
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums

''' <summary>
''' Every member is Shared, so the fields below keep their values for the life of the process and
''' are seen by all callers.
''' </summary>
Public Class ProcessInvoices
    Private Shared ReadOnly _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcessInvoices).ToString)
    ''' <summary>
    ''' Shared Invoice instance used only as the receiver for the GetInvoicesByKingConfigID query.
    ''' </summary>
    Private Shared _Invoice As New Invoice
    ''' <summary>
    ''' Set by GetPDFFiles just before it calls LoadNewPDFFiles, and used there as the total for
    ''' splash progress, so GetPDFFiles must run first for the progress bar to be right.
    ''' </summary>
    Private Shared pdfscancount As Integer = 0
    ''' <summary>
    ''' Only used by GetPDFFiles to decide whether the journal folder holds any *.xml file before
    ''' calling Custom_GetXMLFiles.
    ''' </summary>
    Private Shared xmlscancount As Integer = 0
    ''' <summary>
    ''' Set by GetPDFFiles for both UBL process types, and used by GetUBLFiles as the total for its
    ''' splash progress.
    ''' </summary>
    Private Shared ublscancount As Integer = 0

    ''' <summary>
    ''' Moves one file into a "processing" subfolder and returns its new full path. Before the move
    ''' it may rename the source file in place to avoid a name collision or to keep the target path
    ''' within 200 characters. It throws if the source does not exist or if the file is not found at
    ''' the target after the move. Every call in this class passes userselected False and an empty
    ''' invoiceslocation, so the processing folder is built next to the source file, or under
    ''' TempPDFLocationSELVINIAServer when that is set.
    ''' </summary>
    Public Shared Function MoveInvoicesForProcessing(ByVal Invoice As String, ByVal userselected As Boolean, ByVal invoiceslocation As String, ByVal tempinvoicelocation As String) As String

        If File.Exists(Invoice) Then
            ' An empty invoiceslocation falls back to the file's own folder; e.g. "D:\scan\a
            ' b.pdf" gives "D:\scan".
            If invoiceslocation = "" Then invoiceslocation = Path.GetDirectoryName(Invoice)
            ' True when the folder path contains "\processing" anywhere, e.g. "D:\scan\processing"
            ' or "D:\scan\processing\sub".
            Dim veiligepad As Boolean = Path.GetDirectoryName(Invoice).Contains("\processing")

            ' A file the user picked that already sits in a processing folder is returned as is,
            ' without any move. Automatic imports never take this shortcut.
            If userselected = True Then
                If veiligepad = True Then
                    Return Invoice
                End If

            End If

            ' The original folder is kept so that any later rename of the source file can rebuild
            ' its full path.
            Dim directoryname As String = Path.GetDirectoryName(Invoice)
            Dim newfilename As String = Path.GetFileName(Invoice)
            Dim newlocation As String = ""

            If String.IsNullOrWhiteSpace(tempinvoicelocation) Then
                ' Spaces and dash characters in the name become underscores. The outer Replace
                ' removes the doubled backslash that appears when invoiceslocation ends in "\":
                ' "D:\scan\" gives "D:\scan\\processing\a_b.pdf", which becomes
                ' "D:\scan\processing\a_b.pdf".
                newlocation = $"{invoiceslocation}\processing\{newfilename.Replace(" ", "_").Replace("–", "_").Replace("–", "_")}".Replace("\\processing", "\processing")
                ' Creates the processing folder if needed; an existing folder is not an error.
                Directory.CreateDirectory(Path.GetDirectoryName(newlocation))
            Else
                ' Rebuilds the source folder under the temp root by removing the drive root from
                ' invoiceslocation. Only spaces are replaced in the name here. Example: temp
                ' "T:\tmp\", Invoice "D:\scan\x y.pdf", invoiceslocation "D:\scan" gives "T:\tmp"
                ' + "\scan" + "\processing\x_y.pdf".
                newlocation = $"{tempinvoicelocation.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)}{invoiceslocation.Replace(Path.GetPathRoot(Invoice).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar), "")}\processing\{newfilename.Replace(" ", "_")}".Replace("\\processing", "\processing")
                Directory.CreateDirectory(Path.GetDirectoryName(newlocation))
            End If


            ' The whole target path is held to 200 characters. A path within the limit only needs
            ' the collision check.
            If newlocation.Length <= 200 Then

                newlocation = CheckIfFileExists(Invoice, newlocation, newfilename, directoryname)

            Else
                ' An over-long path first gets its file name shortened, then the collision check.
                ' The loop runs again because a collision adds a 15-character timestamp prefix,
                ' which can push the path past 200 once more. Both helpers rename the source file
                ' and update Invoice by reference, so the move below uses the renamed source.
                Do While newlocation.Length > 200
                    newlocation = CheckIfFileExists(Invoice, CheckIfFileNameTooLong(Invoice, newlocation, directoryname), newfilename, directoryname)
                Loop
            End If

            ' File.Move fails if the target already exists; the collision handling above is what
            ' keeps the target name free.
            File.Move(Invoice, newlocation)

            ' The move is checked again, and the new path is returned only when the file is really
            ' there.
            If File.Exists(newlocation) Then
                Return newlocation
            Else
                Throw New Exception("Bestand niet gevonden op nieuwe locatie " & newlocation)
            End If
        Else
            Throw New Exception("Bestand bestaat niet")
        End If
    End Function

    ''' <summary>
    ''' Makes the target name unique when a file with that name already sits in the processing
    ''' folder. It builds the name "ddMMyyyyHHmmss_" plus the filename argument with spaces and
    ''' dashes replaced, renames the source file to that name in its original folder (updating
    ''' Invoice by reference), and returns the processing-folder path with the new name. Without a
    ''' collision, newlocation is returned unchanged and nothing is renamed.
    ''' </summary>
    Private Shared Function CheckIfFileExists(ByRef Invoice As String, ByVal newlocation As String, ByVal filename As String, ByVal originaldirectory As String) As String
        If File.Exists(newlocation) Then
            Dim newfilename As String = DateTime.Now.ToString("ddMMyyyyHHmmss_") & filename.Replace(" ", "_").Replace("–", "_").Replace("–", "_")
            Invoice = RenameTheFile(Invoice, newfilename, originaldirectory)
            newlocation = $"{Path.GetDirectoryName(newlocation)}\{newfilename}"
        End If
        Return newlocation
    End Function

    ''' <summary>
    ''' RenameFile takes only a new name, not a path, so the file stays in its folder. The full path
    ''' is rebuilt from originaldirectory, stored through ByRef Invoice and also returned.
    ''' </summary>
    Private Shared Function RenameTheFile(ByRef Invoice As String, ByVal newfilename As String, ByVal originaldirectory As String) As String
        My.Computer.FileSystem.RenameFile(Invoice, newfilename)

        Invoice = $"{originaldirectory}\{newfilename}"
        Return Invoice
    End Function

    ''' <summary>
    ''' Shortens the file name so the full target path is exactly 200 characters, and renames the
    ''' source file to match. Example: a 190-character folder part with a 30-character name gives
    ''' 220 characters; 10 characters are left, so the name becomes the first 6 characters plus
    ''' ".pdf" and the path is 200. If the folder part alone already reaches 200, it throws instead.
    ''' The new name always ends in ".pdf".
    ''' </summary>
    Private Shared Function CheckIfFileNameTooLong(ByRef Invoice As String, ByVal newlocation As String, ByVal originaldirectory As String) As String

        If newlocation.Length > 200 Then
            Dim filename As String = Path.GetFileName(newlocation)
            Dim numberofrowsstillavailable As Integer = 200 - (newlocation.Length - filename.Length)
            If numberofrowsstillavailable > 0 Then
                Dim newfilename As String = Strings.Left(filename, numberofrowsstillavailable - 4) & ".pdf"
                Invoice = RenameTheFile(Invoice, newfilename, originaldirectory)
                newlocation = $"{Path.GetDirectoryName(newlocation)}\{newfilename}"
            Else
                Throw New Exception("Bestandsnaam plus locatie is langer dan 200 tekens")
            End If

        End If

        Return newlocation
    End Function

    ''' <summary>
    ''' Moves a file from the processing folder back to a given path and returns that path. It
    ''' throws with the same message when the source is missing or when the file is not found at the
    ''' target after the move.
    ''' </summary>
    Public Shared Function MoveFileBack(ByVal currentlocation As String, ByVal newlocation As String) As String
        If File.Exists(currentlocation) Then
            File.Move(currentlocation, newlocation)
            If File.Exists(newlocation) Then
                Return newlocation
            End If
        Else
            Throw New Exception("Bestand bestaat niet")
        End If
        Throw New Exception("Bestand bestaat niet")
    End Function

    ''' <summary>
    ''' Fills the configured CustomDescription template with invoice fields. With the template
    ''' "&lt;factuurnummer&gt; &lt;bedrijfsnaam&gt;", ExternalInvoiceID "F12" and CustomerName
    ''' "Shop", the result is "F12 Shop"; "&lt;leeg&gt;" is removed. Any exception, such as a
    ''' template that is Nothing, returns the invoice's existing InvoiceDescription instead.
    ''' </summary>
    Public Shared Function GenerateDescription(ByRef processedinvoice As SELVINIA.Common.Model.Invoice, ByVal kingconfiguration As SELVINIA.Common.Model.KingConfig) As String
        Try
            Dim customdescription As String = kingconfiguration.CustomDescription.Replace("<bedrijfsnaam>", processedinvoice.CustomerName).Replace("<zoekcode>", processedinvoice.CompanyShortCode).Replace("<crediteurnummer>", processedinvoice.CreditorNumber).Replace("<klantnummer>", processedinvoice.ExternalCustomerID).Replace("<factuurnummer>", processedinvoice.ExternalInvoiceID).Replace("<leeg>", "")
            Return customdescription
        Catch ex As Exception
            Return processedinvoice.InvoiceDescription
        End Try

    End Function

    ''' <summary>
    ''' Same substitution for the journal row template, plus &lt;boekstukomschrijving&gt; taken from
    ''' InvoiceDescription. That is why callers set InvoiceDescription first, as GetUBLFiles does by
    ''' calling GenerateDescription before this. On an exception the existing JournalRowDescription
    ''' is returned.
    ''' </summary>
    Public Shared Function GenerateJournalRowDescription(ByRef processedinvoice As SELVINIA.Common.Model.Invoice, ByVal kingconfiguration As SELVINIA.Common.Model.KingConfig) As String
        Try
            Dim customjournalrowdescription As String = kingconfiguration.CustomJournalRowDescription.Replace("<bedrijfsnaam>", processedinvoice.CustomerName).Replace("<zoekcode>", processedinvoice.CompanyShortCode).Replace("<crediteurnummer>", processedinvoice.CreditorNumber).Replace("<klantnummer>", processedinvoice.ExternalCustomerID).Replace("<boekstukomschrijving>", processedinvoice.InvoiceDescription).Replace("<factuurnummer>", processedinvoice.ExternalInvoiceID).Replace("<leeg>", "")
            Return customjournalrowdescription
        Catch ex As Exception
            Return processedinvoice.JournalRowDescription
        End Try

    End Function

    ''' <summary>
    ''' Builds the payment description from the CustomPaymentDescription template, with the same
    ''' placeholders as GenerateDescription. Any exception in the template path returns the existing
    ''' PaymentDescription.
    ''' </summary>
    Public Shared Function GeneratePaymentDescription(ByRef processedinvoice As SELVINIA.Common.Model.Invoice, ByVal CurrentProcess As ImportProcessType, ByVal kingconfiguration As SELVINIA.Common.Model.KingConfig) As String

        ' ZENNEDEX invoices always keep the payment description read from the journal.
        If Not CurrentProcess = ImportProcessType.ValidateZENNEDEXInvoice Then
            Try
                ' When customer name, creditor number, customer ID and invoice number are all
                ' empty, the existing PaymentDescription is kept. VB string "=" treats Nothing as
                ' equal to "", so unset fields count as empty. CompanyShortCode is not part of
                ' this test.
                If processedinvoice.CustomerName = "" And processedinvoice.CreditorNumber = "" And processedinvoice.ExternalCustomerID = "" And processedinvoice.ExternalInvoiceID = "" Then
                    Return processedinvoice.PaymentDescription
                Else
                    Dim custompaymentdescription As String = kingconfiguration.CustomPaymentDescription.Replace("<bedrijfsnaam>", processedinvoice.CustomerName).Replace("<zoekcode>", processedinvoice.CompanyShortCode).Replace("<crediteurnummer>", processedinvoice.CreditorNumber).Replace("<klantnummer>", processedinvoice.ExternalCustomerID).Replace("<factuurnummer>", processedinvoice.ExternalInvoiceID).Replace("<leeg>", "")
                    Return custompaymentdescription
                End If
            Catch ex As Exception
                Return processedinvoice.PaymentDescription
            End Try
        Else
            Return processedinvoice.PaymentDescription
        End If
    End Function

    ''' <summary>
    ''' Imports every *.pdf in dir in natural-sort order. Each PDF, and an .xlsx with the same name
    ''' if there is one, is moved into processing, and a nearly empty Invoice with status
    ''' Geimporteerd is saved for it. It returns "" when all files are done, or an error message at
    ''' the first file that cannot be moved. Invoices saved before that stay saved, and later files
    ''' are left untouched.
    ''' </summary>
    Public Shared Function LoadNewPDFFiles(ByVal dir As System.IO.DirectoryInfo, ByVal CurrentProcess As SELVINIA.Enums.Enums.ImportProcessType, ByVal SplashScreenService As DevExpress.Mvvm.ISplashScreenService, ByVal kingconfiguration As KingConfig) As String
        Dim count As Integer = 0
        Dim files() As String

        Try
            ' Only names are taken here; a failure to list the folder becomes the returned message
            ' and nothing is imported.
            files = dir.EnumerateFiles("*.pdf").Select(Function(x) x.Name).ToArray
        Catch ex As Exception
            Return String.Format($"Fout bij het ophalen van nieuwe factuurbestanden uit {dir.Name}.{Environment.NewLine}{Environment.NewLine}Het systeem gaf de volgende reden: {ex.Message}")
        End Try

        Try
            ' Natural sort puts "scan2.pdf" before "scan10.pdf". If sorting fails, the order from
            ' the folder listing is kept.
            Array.Sort(files, New SELVINIA.Common.Helpers.StringNaturalSort(True))
        Catch ex As Exception
            'niets doen
        End Try

        For Each selectedFile As String In files
            ' The folder is enumerated again for each sorted name to get its FileInfo.
            Dim pdffile As FileInfo = dir.EnumerateFiles.Where(Function(x) x.Name = selectedFile).FirstOrDefault
            count += 1
            ' Progress is measured against pdfscancount, which GetPDFFiles set from the same
            ' folder.
            SplashScreenService.SetSplashScreenProgress(count, pdfscancount)
            SplashScreenService.SetSplashScreenState("Inlezen " & pdffile.Name)
            ' Adds 0.3 seconds per file, so 10 files add 3 seconds to the import.
            System.Threading.Thread.Sleep(TimeSpan.FromSeconds(0.3))

            ' The in-progress marker is set before the move and save, and reset after the save or
            ' before each error return. GetPDFFiles checks it to refuse a second import for the
            ' same configuration.
            ImportInProgress.SetImportInProgress(kingconfiguration)

            ' Text fields start as empty strings rather than Nothing, and amounts start as
            ' Nothing.
            Dim ProcessedInvoice As New Invoice With
                {
                    .CreditorNumber = "",
                    .CustomerName = "",
                    .ExternalCustomerID = "",
                    .ExternalInvoiceID = "",
                    .InvoiceTotal = Nothing,
                    .InvoiceVATTarriff = Nothing,
                    .InvoiceVATTotal = Nothing,
                    .KingVATCode = "",
                    .LedgerNumber = "",
                    .PDFLocation = "",
                    .VATNumber = "",
                    .InvoiceDescription = "",
                    .PaymentDescription = "",
                    .JournalRowDescription = "",
                    .ItemNumber = ""
                }

            Try
                ' The source folder is used as invoiceslocation, so the PDF goes to "<scan
                ' folder>\processing" or under the temp root.
                ProcessedInvoice.PDFLocation = MoveInvoicesForProcessing(pdffile.FullName, False, "", kingconfiguration.TempPDFLocationSELVINIAServer)
            Catch ex As Exception
                ImportInProgress.ResetImportInProgress(kingconfiguration)
                Return String.Format($"Het bestand {pdffile.FullName} kon niet worden verplaatst naar de 'processing' map.{vbCrLf}Het systeem gaf de volgende reden: {ex.Message}")
            End Try

            ' pdffile still holds the original path, so the .xlsx is looked for next to where the
            ' PDF was. Only ".pdf" and ".PDF" are swapped; a mixed-case extension such as ".Pdf"
            ' finds no companion.
            Dim excellocation As String = pdffile.FullName.Replace(".pdf", ".xlsx").Replace(".PDF", ".XLSX")
            If File.Exists(excellocation) Then
                Try
                    ProcessedInvoice.ExcelLocation = MoveInvoicesForProcessing(excellocation, False, "", kingconfiguration.TempPDFLocationSELVINIAServer)
                Catch ex As Exception
                    ImportInProgress.ResetImportInProgress(kingconfiguration)
                    Return String.Format($"Het bestand {excellocation} kon niet worden verplaatst naar de 'processing' map.{vbCrLf}Het systeem gaf de volgende reden: {ex.Message}")
                End Try
            End If

            ' Status, importing user and configuration are set the same way for every process
            ' type.
            ProcessedInvoice.FactuurStatus = InvoiceStatus.Geimporteerd
            ProcessedInvoice.ImportUserID = LoggedInUser.Instance.UserID
            ProcessedInvoice.KingConfigID = CInt(kingconfiguration.ID)

            ' Purchase invoices start unapproved, sales invoices approved, and ZENNEDEX invoices
            ' unapproved.
            If CurrentProcess = ImportProcessType.ImportInvoice Then
                ' Any other process type leaves InvoiceType and isApproved at the Invoice
                ' defaults.
                ProcessedInvoice.InvoiceType = "CRED"
                ProcessedInvoice.isApproved = False
            ElseIf CurrentProcess = ImportProcessType.ImportSalesInvoice Then
                ProcessedInvoice.InvoiceType = "DEB"
                ProcessedInvoice.isApproved = True
            ElseIf CurrentProcess = ImportProcessType.ValidateZENNEDEXInvoice Then
                ProcessedInvoice.InvoiceType = "ZENNEDEX"
                ProcessedInvoice.isApproved = False
            End If

            ' The populated invoice is handed to SaveInvoice on a fresh Invoice instance.
            Dim NewInvoice As New Invoice
            NewInvoice.SaveInvoice(ProcessedInvoice)

            ImportInProgress.ResetImportInProgress(kingconfiguration)
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Entry point for an import run. It refuses to start while ImportInProgress reports an import
    ''' for this configuration and returns that message instead. Otherwise it picks the source
    ''' folder for the process type and dispatches. It returns "" when there is nothing to do or the
    ''' run finished, otherwise a message for the user.
    ''' </summary>
    Public Shared Function GetPDFFiles(ByVal CurrentProcess As SELVINIA.Enums.Enums.ImportProcessType, ByVal SplashScreenService As DevExpress.Mvvm.ISplashScreenService, ByVal MessageBoxService As DevExpress.Mvvm.IMessageBoxService, ByVal kingconfiguration As KingConfig) As String
        If Not ImportInProgress.CheckImportInProgress(kingconfiguration) Then
            ' dir stays Nothing when the configured folder for the process type is Nothing, or
            ' when the process type has no folder here; both lead to the not-found branch below.
            Dim dir As DirectoryInfo = Nothing
            If CurrentProcess = ImportProcessType.ImportInvoice Then
                'Credit part
                If Not kingconfiguration.LocatiePDFScanBestanden Is Nothing Then dir = New DirectoryInfo(kingconfiguration.LocatiePDFScanBestanden.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
            ElseIf CurrentProcess = ImportProcessType.ImportSalesInvoice Then
                'Sales part
                If Not kingconfiguration.LocatiePDFScanBestandenVerkoopfacturen Is Nothing Then dir = New DirectoryInfo(kingconfiguration.LocatiePDFScanBestandenVerkoopfacturen.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
            ElseIf CurrentProcess = ImportProcessType.ValidateZENNEDEXInvoice Then
                'ZENNEDEX part
                If Not kingconfiguration.CustomDev_XMLLocation1 Is Nothing Then dir = New DirectoryInfo(kingconfiguration.CustomDev_XMLLocation1.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
            ElseIf CurrentProcess = ImportProcessType.ImportUBLInvoice Then
                'UBL part
                If Not kingconfiguration.UBLInvoiceLocation Is Nothing Then dir = New DirectoryInfo(kingconfiguration.UBLInvoiceLocation.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
            ElseIf CurrentProcess = ImportProcessType.ImportUBLSalesInvoice Then
                'UBL Sales part
                If Not kingconfiguration.UBLSalesInvoiceLocation Is Nothing Then dir = New DirectoryInfo(kingconfiguration.UBLSalesInvoiceLocation.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
            End If


            ' The folder must still exist; a missing or unreachable share falls to the message
            ' branch.
            If Not dir Is Nothing AndAlso Directory.Exists(dir.FullName) Then
                ' Scanned PDFs serve purchase and sales. ZENNEDEX journals and UBL files are both *.xml
                ' but go to different readers.
                If Not CurrentProcess = ImportProcessType.ValidateZENNEDEXInvoice And Not CurrentProcess = ImportProcessType.ImportUBLInvoice And Not CurrentProcess = ImportProcessType.ImportUBLSalesInvoice Then
                    ' The count both decides whether to import and becomes the progress total in
                    ' LoadNewPDFFiles.
                    pdfscancount = dir.EnumerateFiles("*.pdf").Count
                    If pdfscancount > 0 Then
                        Return LoadNewPDFFiles(dir, CurrentProcess, SplashScreenService, kingconfiguration)
                    End If
                ElseIf CurrentProcess = ImportProcessType.ValidateZENNEDEXInvoice Then
                    ' Journal exports are read as *.xml from the journal folder; an empty folder
                    ' returns "".
                    xmlscancount = dir.EnumerateFiles("*.xml").Count
                    If xmlscancount > 0 Then
                        Return Custom_GetXMLFiles(dir, SplashScreenService, kingconfiguration, MessageBoxService)
                    End If
                ElseIf CurrentProcess = ImportProcessType.ImportUBLInvoice Or CurrentProcess = ImportProcessType.ImportUBLSalesInvoice Then
                    ' Both UBL types share the same counter and reader and differ only in the
                    ' process type passed on.
                    ublscancount = dir.EnumerateFiles("*.xml").Count
                    If ublscancount > 0 Then
                        Dim ublreturnstring As String = GetUBLFiles(dir, SplashScreenService, MessageBoxService, kingconfiguration, CurrentProcess)
                        Return ublreturnstring
                    End If
                End If
            Else
                ' The message names the configured path as written. Process types without a folder
                ' here return "" from the end of the function.
                If CurrentProcess = ImportProcessType.ImportInvoice Then
                    Return String.Format($"De opslaglocatie {kingconfiguration.LocatiePDFScanBestanden}{vbCrLf}kan niet worden gevonden of is niet bereikbaar.")
                ElseIf CurrentProcess = ImportProcessType.ImportSalesInvoice Then
                    Return String.Format($"De opslaglocatie {kingconfiguration.LocatiePDFScanBestandenVerkoopfacturen}{vbCrLf}kan niet worden gevonden of is niet bereikbaar.")
                ElseIf CurrentProcess = ImportProcessType.ValidateZENNEDEXInvoice Then
                    Return String.Format($"De opslaglocatie {kingconfiguration.CustomDev_XMLLocation1}{vbCrLf}kan niet worden gevonden of is niet bereikbaar.")
                ElseIf CurrentProcess = ImportProcessType.ImportUBLInvoice Then
                    Return String.Format($"De opslaglocatie {kingconfiguration.UBLInvoiceLocation}{vbCrLf}kan niet worden gevonden of is niet bereikbaar.")
                ElseIf CurrentProcess = ImportProcessType.ImportUBLSalesInvoice Then
                    Return String.Format($"De opslaglocatie {kingconfiguration.UBLSalesInvoiceLocation}{vbCrLf}kan niet worden gevonden of is niet bereikbaar.")
                End If
            End If
        Else
            ' An import already running returns its stored message, and no file is touched.
            Return ImportInProgress.importinprogress
        End If

        ' Reached when the folder exists but holds no matching files.
        Return ""
    End Function

    ''' <summary>
    ''' Loads saved invoices for one process type. In the MU edition, the invoices free for this
    ''' user are appended to the passed _invoicecollection, and invoices held by other users are
    ''' reported in a message box. In other editions all loaded invoices are returned.
    ''' _invoicecollection is passed ByVal, so reassigning it changes only the local reference;
    ''' callers must use the return value.
    ''' </summary>
    Public Shared Function GetInvoicesFromDatabase(ByVal UserID As Long, ByVal _invoicecollection As FullyObservableCollection(Of SELVINIA.Common.Model.Invoice), ByVal ProcessType As ImportProcessType, ByVal KingConfiguration As SELVINIA.Common.Model.KingConfig, ByVal KingConfigUserRight As SELVINIA.Common.Model.KingConfigUserRight, ByVal SplashScreenService As ISplashScreenService, ByVal MessageBoxService As IMessageBoxService) As FullyObservableCollection(Of SELVINIA.Common.Model.Invoice)
        Dim invoices As New FullyObservableCollection(Of Invoice)

        ' Each process type maps to one stored InvoiceType string: CRED, DEB, ZENNEDEX, UBL or
        ' UBLSALES.
        If ProcessType = ImportProcessType.ImportInvoice Then
            invoices = GetInvoicesByKingConfigID(KingConfiguration.ID, "CRED")
        ElseIf ProcessType = ImportProcessType.ImportSalesInvoice Then
            invoices = GetInvoicesByKingConfigID(KingConfiguration.ID, "DEB")
        ElseIf ProcessType = ImportProcessType.ApproveInvoice Then
            'Aparte aanroep voor UBL facturen, zodat ook deze bij goedkeuren getoond worden

            Dim kinginvoices As FullyObservableCollection(Of Invoice) = GetApproveInvoicesByKingConfigIDAndUserIDWherePreviousUserApprovedIt(CInt(KingConfiguration.ID), UserID, "CRED")
            ' Workflow approvals for UBL invoices are fetched separately with type "UBL" and
            ' merged into the CRED list.
            Dim UBLinvoices As FullyObservableCollection(Of Invoice) = GetApproveInvoicesByKingConfigIDAndUserIDWherePreviousUserApprovedIt(CInt(KingConfiguration.ID), UserID, "UBL")
            For Each UBLInvoice As Invoice In UBLinvoices
                kinginvoices.Add(UBLInvoice)
            Next
            ' The merged list is ordered by ID, so CRED and UBL invoices are interleaved by when
            ' they were saved.
            For Each approveinvoice As Invoice In kinginvoices.OrderBy(Function(x) x.ID)
                invoices.Add(approveinvoice)
            Next
        ElseIf ProcessType = ImportProcessType.ValidateZENNEDEXInvoice Then
            invoices = GetInvoicesByKingConfigID(KingConfiguration.ID, "ZENNEDEX")
        ElseIf ProcessType = ImportProcessType.ImportUBLInvoice Then
            invoices = GetInvoicesByKingConfigID(KingConfiguration.ID, "UBL")
        ElseIf ProcessType = ImportProcessType.ImportUBLSalesInvoice Then
            invoices = GetInvoicesByKingConfigID(KingConfiguration.ID, "UBLSALES")
        End If

        ' Ownership and in-use filtering apply only to the MU edition.
        If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
            ' The own-invoices restriction does not apply to approval or journal validation lists.
            If KingConfigUserRight.OwnInvoicesOnly = True AndAlso Not ProcessType = ImportProcessType.ApproveInvoice AndAlso Not ProcessType = ImportProcessType.ValidateZENNEDEXInvoice Then
                If SELVINIA.Helpers.Logging.IsLoggingEnabled Then _logger.Info("  ** Only show invoices imported by user " & KingConfigUserRight.UserID & " **")
                Dim _invoicelist As List(Of Invoice) = invoices.ToList
                ' Invoices with no ImportUserID are removed too, along with those imported by
                ' another user.
                _invoicelist.RemoveAll(Function(x) Not x.ImportUserID.HasValue OrElse x.ImportUserID.Value <> UserID)
                invoices.Clear()
                For Each owninvoice As Invoice In _invoicelist
                    invoices.Add(owninvoice)
                Next
            End If

            'Workflow approve step, voorkomend dat dezelfde factuur door meerdere users tegelijk in behandeling is
            Dim invoicecount As Integer = invoices.Count
            ' "In use by someone else" means isUsed is set, with a user ID that is not the current
            ' one. An isUsed invoice without a user ID counts as available.
            Dim isusedcount As List(Of Invoice) = invoices.Where(Function(x) x.isUsed AndAlso x.isUsedByID.HasValue AndAlso x.isUsedByID.Value <> UserID).ToList

            'Remove invoices within the collection where the 'is used by'-property equals <> current userid

            For Each availableinvoice As Invoice In invoices.Where(Function(x) Not x.isUsed OrElse IsNothing(x.isUsedByID) OrElse x.isUsedByID = UserID)
                _invoicecollection.Add(availableinvoice)
            Next

            'Give at least the amount of invoices that are available for the active user
            If isusedcount.Any Then
                ' The splash screen is hidden so the message box below is not covered.
                SplashScreenService.HideSplashScreen()

                Dim isusedbydev As String = ", "
                ' Distinct names of the users holding invoices, joined with ", ".
                Dim isusedbyname As String = String.Join(isusedbydev, isusedcount.Where(Function(x) x.isUsedByID IsNot Nothing).Select(Function(c) User.GetUserNameByID(c.isUsedByID)).Distinct())

                ' A result of zero means every invoice is held by others; e.g. 3 invoices, all 3
                ' in use, gives 3 - 3 = 0. A warning is shown and an empty collection is returned.
                If isusedcount.Count - invoicecount = 0 Then
                    If SELVINIA.Helpers.Logging.IsLoggingEnabled Then _logger.Info("  ** All invoices in use **")
                    MessageBoxService.Show("Alle te verwerken facturen voor deze administratie zijn in gebruik door gebruiker(s) """ & isusedbyname & """," & vbCrLf & "deze facturen kunnen niet worden bewerkt totdat deze gebruiker(s) hiermee klaar is/zijn.", "Facturen in gebruik door andere gebruiker", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK)
                    Return New FullyObservableCollection(Of Invoice)
                Else
                    If SELVINIA.Helpers.Logging.IsLoggingEnabled Then _logger.Info("  In use: " & isusedcount.Count)
                    If SELVINIA.Helpers.Logging.IsLoggingEnabled Then _logger.Info("  Available for user: " & invoicecount - isusedcount.Count)
                    ' With 5 invoices and 2 in use, the text reads "2 facturen" and offers "de
                    ' overige 3 facturen"; with exactly 1 left, it uses the singular wording.
                    Dim msgboxquestion As String = $"{If(isusedcount.Count > 1, $"Er zijn op dit moment {isusedcount.Count} facturen", $"Er is op dit moment 1 factuur")} in gebruik voor deze administratie door gebruiker(s) """ & isusedbyname & $""",{vbCrLf}deze facturen kunnen niet worden bewerkt totdat deze gebruiker(s) hiermee klaar is/zijn.{vbCrLf}{vbCrLf}Wilt u {If(invoicecount - isusedcount.Count > 1, $"de overige {invoicecount - isusedcount.Count} facturen", "beschikbare factuur")} bewerken?"
                    Dim result As MessageBoxResult = MessageBoxService.Show(msgboxquestion, "Facturen in gebruik door andere gebruiker", MessageBoxButton.YesNo, MessageBoxImage.Warning)
                    ' Answering No returns a new empty collection, even though the available
                    ' invoices were already appended to _invoicecollection. Answering Yes returns
                    ' _invoicecollection with them.
                    If result = MessageBoxResult.No Then
                        Return New FullyObservableCollection(Of Invoice)
                    End If
                End If


            End If

        Else
            ' Outside MU, the loaded collection itself is returned.
            _invoicecollection = invoices
        End If

        Return _invoicecollection
    End Function

    ''' <summary>
    ''' Copies the query result into a FullyObservableCollection and passes the edition type as a
    ''' string to the query.
    ''' </summary>
    Public Shared Function GetInvoicesByKingConfigID(ByVal KingConfigID As Integer, ByVal InvoiceType As String) As FullyObservableCollection(Of SELVINIA.Common.Model.Invoice)
        Dim invoices As New FullyObservableCollection(Of Invoice)
        For Each foundinvoice In _Invoice.GetInvoicesByKingConfigID(KingConfigID, InvoiceType, SELVINIAVersion.Instance.Type.ToString)
            invoices.Add(foundinvoice)
        Next
        Return invoices
    End Function

    ''' <summary>
    ''' Same wrapping for invoices waiting for this user's approval step, filtered by InvoiceType.
    ''' </summary>
    Public Shared Function GetApproveInvoicesByKingConfigIDAndUserIDWherePreviousUserApprovedIt(ByVal KingConfigID As Long, ByVal UserID As Long, ByVal InvoiceType As String) As FullyObservableCollection(Of SELVINIA.Common.Model.Invoice)
        Dim invoices As New FullyObservableCollection(Of Invoice)
        For Each foundinvoice In WorkflowApproveInvoice.GetApproveInvoicesByKingConfigIDAndUserIDWherePreviousUserApprovedIt(KingConfigID, UserID, InvoiceType)
            invoices.Add(foundinvoice)
        Next
        Return invoices
    End Function

    ''' <summary>
    ''' Shared currency list used to map imported currency codes to the stored spelling; it is empty
    ''' until ReloadCurrencyCollection runs.
    ''' </summary>
    Private Shared _CurrencyCollection As FullyObservableCollection(Of SELVINIA.Common.Model.Currency) = New FullyObservableCollection(Of SELVINIA.Common.Model.Currency)
    Public Shared Property CurrencyCollection() As FullyObservableCollection(Of SELVINIA.Common.Model.Currency)
        Get
            Return _CurrencyCollection
        End Get
        Set(ByVal value As FullyObservableCollection(Of SELVINIA.Common.Model.Currency))
            _CurrencyCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Clears first, so if LoadCurrencies throws, the collection stays empty. Importers catch that
    ''' error and then fall back to "Eur" for every invoice.
    ''' </summary>
    Public Shared Sub ReloadCurrencyCollection()
        CurrencyCollection.Clear()
        Dim loadedcurrencies As List(Of Currency) = KingDatabase.LoadCurrencies
        For Each currency As Currency In loadedcurrencies
            CurrencyCollection.Add(currency)
        Next
    End Sub

    ''' <summary>
    ''' Reads ZENNEDEX journal exports; each JOURNAALPOST becomes one ZENNEDEX invoice. Each XML file is moved
    ''' to processing before parsing, and a move or parse error is not caught here.
    ''' </summary>
    Public Shared Function Custom_GetXMLFiles(ByVal dir As System.IO.DirectoryInfo, ByVal SplashScreenService As DevExpress.Mvvm.ISplashScreenService, ByVal kingconfiguration As SELVINIA.Common.Model.KingConfig, ByVal MessageBoxService As IMessageBoxService) As String
        Try
            ' A failed reload is ignored; the currency mapping below then always yields "Eur".
            ReloadCurrencyCollection()
        Catch ex As Exception
        End Try

        Dim FirstLoop As Boolean = True

        Dim files() As String = (dir.EnumerateFiles("*.xml").Select(Function(x) x.Name)).ToArray
        ' Unlike in LoadNewPDFFiles, a sort failure here is not caught.
        Array.Sort(files, New SELVINIA.Common.Helpers.StringNaturalSort(True))

        ' Folder searched by ProcessZENNEDEXInvoices.FindPDF for the PDF that belongs to each
        ' journal post.
        Dim findpdffolder As String = kingconfiguration.CustomDev_PDFLocation1

        For Each selectedFile As String In files
            Dim xmlfile As FileInfo = dir.EnumerateFiles.Where(Function(x) x.Name = selectedFile).FirstOrDefault
            SplashScreenService.SetSplashScreenState($"Inlezen ZENNEDEX XML ""{xmlfile.Name}""")
            System.Threading.Thread.Sleep(TimeSpan.FromSeconds(0.3))

            '--BEGIN XML IMPORT ZENNEDEX
            Dim newlocation As String = Nothing

            ' The XML is moved before it is parsed. The moved path is both what is read and what
            ' is stored as CustomXMLLocation.
            newlocation = MoveInvoicesForProcessing(xmlfile.FullName, False, "", kingconfiguration.TempPDFLocationSELVINIAServer)

            ' DTDs are processed, but with XmlResolver set to Nothing no external resources are
            ' fetched. Whitespace-only nodes are dropped.
            Dim readersettings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Parse, .XmlResolver = Nothing, .IgnoreWhitespace = True}
            Dim doc As XDocument
            Using reader As XmlReader = XmlReader.Create(newlocation, readersettings)
                doc = XDocument.Load(reader)
            End Using

            ' Query the data.
            Dim prodQuery = From journaalregel In doc.<KING_JOURNAAL>.<BOEKINGSGANGEN>.<BOEKINGSGANG>.<JOURNAALPOSTEN>.<JOURNAALPOST> Select journaalregel

            ' Materialized once, so the count used for progress matches the loop.
            Dim journaalregels As List(Of XElement) = prodQuery.ToList

            ' Progress counts journal posts within the current file and restarts for each file.
            Dim journaalnummer As Integer = 0
            Dim journaalcount As Integer = journaalregels.Count
            For Each journaalpostelement As XElement In journaalregels
                Dim FirstTime As Boolean = False
                Dim invoicerowcount As Integer = 0
                Dim customnewinvoice As New Invoice
                ' If a post has several JP_OMSCHRIJVING elements, the last one becomes the
                ' description.
                Dim JRDescriptions = From journaalpost In journaalpostelement.<JP_OMSCHRIJVING> Select journaalpost.Value
                For Each JRDescription As String In JRDescriptions
                    customnewinvoice.InvoiceDescription = JRDescription
                Next

                ' The first JP_BOEKDATUM value fills both the booking date and the cost booking
                ' date.
                Dim JRBookDate As String = (From bookdate In journaalpostelement.<JP_BOEKDATUM> Select bookdate.Value).FirstOrDefault
                customnewinvoice.InvoiceBookingDate = JRBookDate
                customnewinvoice.InvoiceCostBookingDate = JRBookDate

                ' Each JOURNAALREGEL becomes one record. Missing elements read as "" through
                ' GetXElementValue, including a missing HULPREKENING, because the call on Nothing
                ' fails inside its Try. JR_REKENINGNUMMER fills both LedgerNumber and
                ' ExternalCustomerID, and JR_BETALINGSKENMERK fills both PaymentDescription and
                ' VatNumber.
                Dim prodQuery2 = From journaalregel In journaalpostelement.<JOURNAALREGELS>.<JOURNAALREGEL> Select New With {.LedgerNumber = GetXElementValue(journaalregel, "JR_REKENINGNUMMER"),
                                                                                                                           .CreditorNumber = "",
                                                                                                                           .PaymentDescription = GetXElementValue(journaalregel, "JR_BETALINGSKENMERK"),
                                                                                                                           .ExternalInvoiceID = GetXElementValue(journaalregel, "JR_FACTUURNUMMER"),
                                                                                                                           .InvoiceDate = GetXElementValue(journaalregel, "JR_FACTUURDATUM"),
                                                                                                                           .InvoiceTotal = GetXElementValue(journaalregel, "JR_VALUTABEDRAG"),
                                                                                                                           .InvoiceVATTotal = GetXElementValue(journaalregel.Element("HULPREKENING"), "HULP_VALUTABEDRAG"),
                                                                                                                           .KingVATCode = GetXElementValue(journaalregel.Element("HULPREKENING"), "HULP_BTWCODE"),
                                                                                                                           .ExternalCustomerID = GetXElementValue(journaalregel, "JR_REKENINGNUMMER"),
                                                                                                                           .VatNumber = GetXElementValue(journaalregel, "JR_BETALINGSKENMERK"),
                                                                                                                           .CustomerName = "",
                                                                                                                           .PDFLocation = "",
                                                                                                                           .jrdescription = GetXElementValue(journaalregel, "JR_OMSCHRIJVING"),
                                                                                                                           .CurrencyCode = GetXElementValue(journaalregel, "JR_VALUTACODE")}
                ' The lazy query is evaluated here, once per post.
                Dim journaalRegelsForJournaalRegel = prodQuery2.ToList

                Dim lastinvoicenumber As String = ""
                For Each journaalregel_rekening In journaalRegelsForJournaalRegel
                    ' Row 1 sets all header fields and the PDF link. Row 2 overwrites
                    ' LedgerNumber, so the stored ledger comes from row 2 when there is one. Any
                    ' row can supply the VAT fields, but only the first row with a non-empty
                    ' HULP_BTWCODE does.
                    invoicerowcount += 1

                    If invoicerowcount = 1 Then
                        ' The PDF is looked up once per post, using the first row's invoice
                        ' number; "" means no PDF was found.
                        Dim foundpdf As String = ProcessZENNEDEXInvoices.FindPDF(findpdffolder, journaalregel_rekening.ExternalInvoiceID, kingconfiguration, MessageBoxService)

                        customnewinvoice.CreditorNumber = journaalregel_rekening.CreditorNumber
                        customnewinvoice.ExternalCustomerID = journaalregel_rekening.ExternalCustomerID
                        customnewinvoice.ExternalInvoiceID = journaalregel_rekening.ExternalInvoiceID
                        ' CDate parses with the current culture, and an empty or malformed
                        ' JR_FACTUURDATUM raises an error that is not caught here.
                        customnewinvoice.InvoiceDate = CDate(journaalregel_rekening.InvoiceDate)
                        customnewinvoice.JournalRowDescription = journaalregel_rekening.jrdescription
                        ' A comma is swapped for a dot and the value is read with the invariant
                        ' culture, so "121.50" is read as 121.50 whatever the current culture is.
                        customnewinvoice.InvoiceTotal = Convert.ToDecimal(journaalregel_rekening.InvoiceTotal.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)

                        ' The VAT amount, code and percentage are taken together, so they always
                        ' come from the same row.
                        If String.IsNullOrWhiteSpace(customnewinvoice.KingVATCode) AndAlso Not String.IsNullOrWhiteSpace(journaalregel_rekening.KingVATCode) Then
                            customnewinvoice.InvoiceVATTotal = Convert.ToDecimal(journaalregel_rekening.InvoiceVATTotal.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
                            customnewinvoice.KingVATCode = journaalregel_rekening.KingVATCode
                            ' The percentage comes from the database for the code, not from the
                            ' XML.
                            customnewinvoice.InvoiceVATTarriff = KingDatabase.GetPercentage(journaalregel_rekening.KingVATCode)
                        End If

                        customnewinvoice.LedgerNumber = journaalregel_rekening.LedgerNumber
                        customnewinvoice.PaymentDescription = journaalregel_rekening.PaymentDescription
                        ' The code is matched case-insensitively and stored in the collection's
                        ' spelling. A JR_VALUTACODE of "eur" matching "EUR" gives "EUR"; an
                        ' unknown code gives "Eur".
                        If CurrencyCollection.Count > 0 Then
                            Dim foundcurrency As Currency = CurrencyCollection.Where(Function(v) v.currencycode.ToLower = journaalregel_rekening.CurrencyCode.ToLower).FirstOrDefault
                            If foundcurrency IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(foundcurrency.currencycode) Then
                                customnewinvoice.CurrencyCode = foundcurrency.currencycode
                            Else
                                customnewinvoice.CurrencyCode = "Eur"
                            End If
                        Else
                            customnewinvoice.CurrencyCode = "Eur"
                        End If

                        ' "Onbekend" is a marker checked later here and in
                        ' ProcessValidatedInvoice, where it leaves the invoice unapproved.
                        If foundpdf = "" Then
                            customnewinvoice.PDFLocation = "Onbekend"
                        Else
                            customnewinvoice.PDFLocation = foundpdf
                        End If

                        customnewinvoice.CustomXMLLocation = newlocation
                        customnewinvoice.VATNumber = journaalregel_rekening.VatNumber
                    ElseIf invoicerowcount = 2 Then
                        ' Row 2 supplies VAT only if row 1 had none, then always sets the ledger
                        ' number.
                        If String.IsNullOrWhiteSpace(customnewinvoice.KingVATCode) AndAlso Not String.IsNullOrWhiteSpace(journaalregel_rekening.KingVATCode) Then
                            customnewinvoice.InvoiceVATTotal = Convert.ToDecimal(journaalregel_rekening.InvoiceVATTotal.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
                            customnewinvoice.KingVATCode = journaalregel_rekening.KingVATCode
                            customnewinvoice.InvoiceVATTarriff = KingDatabase.GetPercentage(journaalregel_rekening.KingVATCode)
                        End If

                        customnewinvoice.LedgerNumber = journaalregel_rekening.LedgerNumber
                    ElseIf invoicerowcount > 2 Then
                        ' Rows after the second only fill VAT fields still missing.
                        If String.IsNullOrWhiteSpace(customnewinvoice.KingVATCode) AndAlso Not String.IsNullOrWhiteSpace(journaalregel_rekening.KingVATCode) Then
                            customnewinvoice.KingVATCode = journaalregel_rekening.KingVATCode
                            customnewinvoice.InvoiceVATTotal = Convert.ToDecimal(journaalregel_rekening.InvoiceVATTotal.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
                            customnewinvoice.InvoiceVATTarriff = KingDatabase.GetPercentage(journaalregel_rekening.KingVATCode)
                        End If
                    End If

                    ' Holds the last row's invoice number, used only in the splash text below.
                    lastinvoicenumber = journaalregel_rekening.ExternalInvoiceID
                Next

                ' One invoice is saved per journal post; a post with no rows is still saved with
                ' the header fields alone.
                ProcessValidatedInvoice(customnewinvoice, kingconfiguration)

                If customnewinvoice.PDFLocation <> "Onbekend" Then
                    SplashScreenService.SetSplashScreenState($"Verwerken ZENNEDEX XML ""{xmlfile.Name}"" - Factuur ""{lastinvoicenumber}"" gevonden")
                Else
                    SplashScreenService.SetSplashScreenState($"Verwerken ZENNEDEX XML ""{xmlfile.Name}"" - Factuur ""{lastinvoicenumber}"" niet gevonden")
                End If

                journaalnummer += 1
                ' Progress is shown per post, not per file.
                SplashScreenService.SetSplashScreenProgress(journaalnummer, journaalcount)
                System.Threading.Thread.Sleep(TimeSpan.FromSeconds(0.3))
            Next
            '--EIND XML IMPORT ZENNEDEX

        Next

        ' Always "" when the loop ends; move, parse and conversion errors reach the caller as
        ' exceptions.
        Return ""
    End Function

    ''' <summary>
    ''' Imports UBL XML files, each paired with a PDF of the same name. For each XML, it moves the
    ''' XML into processing, then moves the PDF. When both are moved, it analyzes the XML,
    ''' normalizes the currency and saves a UBL or UBLSALES invoice with optional VAT split rows. If
    ''' the PDF is missing, it shows an error and moves the XML back. It returns a message when a
    ''' move fails, else "".
    ''' </summary>
    Public Shared Function GetUBLFiles(ByVal dir As System.IO.DirectoryInfo, ByVal SplashScreenService As DevExpress.Mvvm.ISplashScreenService, ByVal MessageBoxService As IMessageBoxService, ByVal kingconfiguration As SELVINIA.Common.Model.KingConfig, ByVal UBLImportProcessType As SELVINIA.Enums.Enums.ImportProcessType) As String
        Try
            ' As in Custom_GetXMLFiles, a failed reload leaves "Eur" as the only outcome of the
            ' currency mapping.
            ReloadCurrencyCollection()
        Catch ex As Exception
        End Try

        Dim count As Integer = 0

        Dim files() As String = (dir.EnumerateFiles("*.xml").Select(Function(x) x.Name)).ToArray
        Array.Sort(files, New SELVINIA.Common.Helpers.StringNaturalSort(True))
        For Each selectedFile As String In files
            Dim xmlfile As FileInfo = dir.EnumerateFiles.Where(Function(x) x.Name = selectedFile).FirstOrDefault
            SplashScreenService.SetSplashScreenState($"Inlezen UBL XML ""{xmlfile.Name}""")

            Dim newlocation As String = ""
            Try
                ' If the file vanished after listing, newlocation stays "" and the file is
                ' reported as not found below.
                If File.Exists(xmlfile.FullName) Then
                    newlocation = MoveInvoicesForProcessing(xmlfile.FullName, False, "", kingconfiguration.TempPDFLocationSELVINIAServer)
                End If
            Catch ex As Exception
                Return String.Format($"Het bestand {xmlfile.FullName} kon niet worden verplaatst naar de 'processing' map.{vbCrLf}Het systeem gaf de volgende reden: {ex.Message}")
            End Try

            Dim pdfnewlocation As String = ""
            If Not newlocation = "" Then
                Dim pdffullname As String = xmlfile.FullName.Replace(".xml", ".pdf").Replace(".XML", ".PDF")
                If File.Exists(pdffullname) Then
                    Try
                        pdfnewlocation = MoveInvoicesForProcessing(pdffullname, False, "", kingconfiguration.TempPDFLocationSELVINIAServer)
                    Catch ex As Exception
                        Return String.Format($"Het bestand {xmlfile.FullName} kon niet worden verplaatst naar de 'processing' map.{vbCrLf}Het systeem gaf de volgende reden: {ex.Message}")
                    End Try
                End If

                If Not pdfnewlocation = "" Then

                    ' The marker is set only once both files are in processing, and reset after
                    ' the save.
                    ImportInProgress.SetImportInProgress(kingconfiguration)

                    Dim tempprocessedinvoice As New Invoice
                    ' The analyzer reads the moved XML and returns a filled Invoice, which serves
                    ' as the source for the copy below.
                    tempprocessedinvoice = SELVINIA.AnalyzePDF.Analyze.ProcessUBLInvoice(newlocation, kingconfiguration, UBLImportProcessType, New KingDatabase, MessageBoxService, SplashScreenService)

                    ' Same mapping as for journals; an empty or unknown code, or an empty
                    ' collection, all give "Eur".
                    If Not ProcessInvoices.CurrencyCollection.Count = 0 Then
                        If Not tempprocessedinvoice.CurrencyCode = "" Then
                            Dim foundcurrency As Currency = CurrencyCollection.Where(Function(v) v.currencycode.ToLower = tempprocessedinvoice.CurrencyCode.ToLower).FirstOrDefault
                            If foundcurrency IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(foundcurrency.currencycode) Then
                                tempprocessedinvoice.CurrencyCode = foundcurrency.currencycode
                            Else
                                tempprocessedinvoice.CurrencyCode = "Eur"
                            End If
                        Else
                            tempprocessedinvoice.CurrencyCode = "Eur"
                        End If
                    Else
                        tempprocessedinvoice.CurrencyCode = "Eur"
                    End If

                    ' A fresh Invoice gets only the fields to be stored, each text cut with
                    ' Strings.Left to a fixed maximum length.
                    Dim ProcessedInvoice As New Invoice
                    If UBLImportProcessType = ImportProcessType.ImportUBLInvoice Then
                        ProcessedInvoice.InvoiceType = "UBL"
                    ElseIf UBLImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
                        ProcessedInvoice.InvoiceType = "UBLSALES"
                    End If
                    ProcessedInvoice.DoNotPerformKingChecks = False
                    ProcessedInvoice.CreditorNumber = tempprocessedinvoice.CreditorNumber
                    ProcessedInvoice.CustomerName = Strings.Left(tempprocessedinvoice.CustomerName, 100)
                    ProcessedInvoice.ExternalCustomerID = Strings.Left(tempprocessedinvoice.ExternalCustomerID, 100)
                    ProcessedInvoice.ExternalInvoiceID = Strings.Left(tempprocessedinvoice.ExternalInvoiceID, 100)
                    ' The date assignments sit between UserIsEditing True and False, the same
                    ' bracket used in ProcessValidatedInvoice and GenerateVATSplitRows.
                    ProcessedInvoice.UserIsEditing = True
                    ProcessedInvoice.InvoiceDate = tempprocessedinvoice.InvoiceDate
                    ' Dates equal to Nothing, the type's default, are not copied, so
                    ' ProcessedInvoice keeps its own value for them.
                    If tempprocessedinvoice.InvoiceCostBookingDate <> Nothing Then ProcessedInvoice.InvoiceCostBookingDate = tempprocessedinvoice.InvoiceCostBookingDate
                    If tempprocessedinvoice.InvoiceBookingDate <> Nothing Then ProcessedInvoice.InvoiceBookingDate = tempprocessedinvoice.InvoiceBookingDate
                    If tempprocessedinvoice.InvoiceDueDate <> Nothing Then ProcessedInvoice.InvoiceDueDate = tempprocessedinvoice.InvoiceDueDate
                    ProcessedInvoice.UserIsEditing = False
                    ProcessedInvoice.InvoiceTotal = tempprocessedinvoice.InvoiceTotal
                    ProcessedInvoice.InvoiceVATTarriff = tempprocessedinvoice.InvoiceVATTarriff
                    ProcessedInvoice.InvoiceVATTotal = tempprocessedinvoice.InvoiceVATTotal
                    ProcessedInvoice.KingVATCode = Strings.Left(tempprocessedinvoice.KingVATCode, 8)
                    ProcessedInvoice.LedgerNumber = Strings.Left(tempprocessedinvoice.LedgerNumber, 20)
                    ProcessedInvoice.MatchNumberType = tempprocessedinvoice.MatchNumberType
                    ProcessedInvoice.VATNumber = Strings.Left(tempprocessedinvoice.VATNumber, 40)
                    ProcessedInvoice.CurrencyCode = Strings.Left(tempprocessedinvoice.CurrencyCode, 3)
                    ProcessedInvoice.CustomXMLLocation = Strings.Left(tempprocessedinvoice.CustomXMLLocation, 200)
                    ' The stored PDF and UBL paths are the processing-folder paths, not the
                    ' original ones.
                    ProcessedInvoice.PDFLocation = Strings.Left(pdfnewlocation, 200)
                    ProcessedInvoice.UBLLocation = Strings.Left(newlocation, 200)
                    ProcessedInvoice.isReadyForExport = False
                    ProcessedInvoice.FactuurStatus = InvoiceStatus.Geimporteerd
                    ProcessedInvoice.ImportUserID = LoggedInUser.Instance.UserID
                    ProcessedInvoice.EditUserID = LoggedInUser.Instance.UserID
                    ProcessedInvoice.FoundInvoiceVATRows = tempprocessedinvoice.FoundInvoiceVATRows
                    ProcessedInvoice.KingConfigID = CInt(kingconfiguration.ID)

                    ProcessedInvoice.InvoiceDescription = Strings.Left(tempprocessedinvoice.InvoiceDescription, 200)
                    ProcessedInvoice.JournalRowDescription = Strings.Left(tempprocessedinvoice.JournalRowDescription, 200)

                    ' The template result is written back into tempprocessedinvoice, so the
                    ' journal row template on the next line sees it through
                    ' <boekstukomschrijving>.
                    tempprocessedinvoice.InvoiceDescription = GenerateDescription(tempprocessedinvoice, kingconfiguration)
                    ProcessedInvoice.InvoiceDescription = Strings.Left(tempprocessedinvoice.InvoiceDescription, 200)
                    tempprocessedinvoice.JournalRowDescription = GenerateJournalRowDescription(tempprocessedinvoice, kingconfiguration)
                    ProcessedInvoice.JournalRowDescription = Strings.Left(tempprocessedinvoice.JournalRowDescription, 200)

                    ' ImportUBLInvoice is passed for both UBL kinds; the method only tells ZENNEDEX
                    ' apart from everything else.
                    tempprocessedinvoice.PaymentDescription = GeneratePaymentDescription(tempprocessedinvoice, ImportProcessType.ImportUBLInvoice, kingconfiguration)
                    ProcessedInvoice.PaymentDescription = Strings.Left(tempprocessedinvoice.PaymentDescription, 200)

                    ProcessedInvoice.JournalrowReferenceNumber = Strings.Left(tempprocessedinvoice.JournalrowReferenceNumber, 100)

                    ' SaveInvoice returns the new ID; 0 is treated as not saved, and no split rows
                    ' are made.
                    Dim InvoiceID As Long = tempprocessedinvoice.SaveInvoice(ProcessedInvoice)

                    If Not InvoiceID = 0 Then
                        If Not ProcessedInvoice.FoundInvoiceVATRows Is Nothing Then
                            If ProcessedInvoice.FoundInvoiceVATRows.Count > 1 Then
                                ' Split rows are made only when there is more than one VAT row and
                                ' the total matches their gross sum. VAT-included rows count their
                                ' line total; other rows count line total plus VAT. Rows (100
                                ' excl., VAT 21) and (50 incl.) sum to 171, so a total of 171
                                ' makes split rows. The list is cleared whether or not they match.
                                If CDec(ProcessedInvoice.InvoiceTotal) = ProcessedInvoice.FoundInvoiceVATRows.Sum(Function(x) If(x.VATIncluded = True, CDec(x.InvoiceLineTotal), CDec(x.InvoiceLineTotal) + CDec(x.InvoiceVATTotal))) Then GenerateVATSplitRows(ProcessedInvoice, InvoiceID, ProcessedInvoice.FoundInvoiceVATRows)
                                ProcessedInvoice.FoundInvoiceVATRows.Clear()
                            End If
                        End If
                    End If
                    ' The marker is reset here only on the path where both files were moved.
                    ImportInProgress.ResetImportInProgress(kingconfiguration)
                End If
            End If

            If Not newlocation = "" Then
                SplashScreenService.SetSplashScreenState($"Verwerken UBL XML - Factuur ""{xmlfile.Name}"" gevonden")
                If Not pdfnewlocation = "" Then
                    SplashScreenService.SetSplashScreenState($"Verwerken UBL XML - Factuur ""{xmlfile.Name.Replace(".xml", ".pdf").Replace(".XML", ".PDF")}"" gevonden")
                Else
                    ' The splash screen is hidden for the error dialog. The XML is moved back to
                    ' its original path so that it is listed again on the next run, and the splash
                    ' screen is then shown again.
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.ShowMessage($"Het PDF bestand ""{xmlfile.Name.Replace(".xml", ".pdf").Replace(".XML", ".PDF")}"" kan niet worden gevonden.{Environment.NewLine}{Environment.NewLine}Controleer dat het PDF bestand behorend bij het XML bestand dezelfde naam heeft als het XML bestand.", "Bijbehorende PDF bestand niet gevonden", MessageButton.OK, MessageIcon.Error)
                    MoveFileBack(newlocation, xmlfile.FullName)
                    SplashScreenService.ShowSplashScreen()
                End If
            Else
                SplashScreenService.SetSplashScreenState($"Verwerken UBL XML - Factuur ""{xmlfile.Name}"" niet gevonden")
            End If

            ' Progress advances for every XML file, whether it was imported or not.
            count += 1
            SplashScreenService.SetSplashScreenProgress(count, ublscancount)
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Writes one SplitInvoiceRow of type "FAC" per found VAT row, in ascending VAT rate (rows with
    ''' no rate sort first). Each row takes currency, ledger, booking date and journal row
    ''' description from the invoice, and is linked to it through ScannedInvoiceID.
    ''' </summary>
    Public Shared Sub GenerateVATSplitRows(ByVal processed_invoice As SELVINIA.Common.Model.Invoice, ByVal ProcessedInvoiceID As Long, ByVal FoundInvoiceVATRows As List(Of SELVINIA.Common.Model.FoundInvoiceVATRow))
        For Each FoundInvoiceVATRow As FoundInvoiceVATRow In FoundInvoiceVATRows.OrderBy(Function(x) x.InvoiceVATTarriff)
            Dim SplitHeader As New SELVINIA.Common.Model.SplitInvoiceRow
            SplitHeader.LineType = "FAC"
            SplitHeader.LineCurrencyCode = processed_invoice.CurrencyCode
            SplitHeader.UserIsEditing = True
            ' No code gives ""; a code with no rate gives "NVT"; otherwise the code is kept.
            If FoundInvoiceVATRow.KingVATCode Is Nothing Then
                SplitHeader.LineKingVATCode = ""
            Else
                If FoundInvoiceVATRow.InvoiceVATTarriff Is Nothing Then
                    SplitHeader.LineKingVATCode = "NVT"
                Else
                    SplitHeader.LineKingVATCode = FoundInvoiceVATRow.KingVATCode
                End If
            End If
            If processed_invoice.LedgerNumber Is Nothing Then
                SplitHeader.LineLedgerNumber = ""
            Else
                SplitHeader.LineLedgerNumber = processed_invoice.LedgerNumber
            End If
            ' A row with no line total uses its VAT total as the amount.
            If FoundInvoiceVATRow.InvoiceLineTotal Is Nothing Then
                SplitHeader.LineTotal = FoundInvoiceVATRow.InvoiceVATTotal
            Else
                SplitHeader.LineTotal = FoundInvoiceVATRow.InvoiceLineTotal
            End If
            ' A missing rate is stored as 0.
            If FoundInvoiceVATRow.InvoiceVATTarriff Is Nothing Then
                SplitHeader.LineVATTarriff = 0
            Else
                SplitHeader.LineVATTarriff = FoundInvoiceVATRow.InvoiceVATTarriff
            End If
            SplitHeader.RowBookingDate = processed_invoice.InvoiceBookingDate
            SplitHeader.RowDescription = processed_invoice.JournalRowDescription
            SplitHeader.ScannedInvoiceID = ProcessedInvoiceID
            SplitHeader.VATIncluded = FoundInvoiceVATRow.VATIncluded
            SplitHeader.UserIsEditing = False
            SplitHeader.UpdateOrCreateSplitInvoice(SplitHeader, False, 0)
        Next

    End Sub

    ''' <summary>
    ''' Returns the value of pElement's first child with the given name. The result is "" when there
    ''' is no such child (First throws) or when pElement is Nothing, since both errors are caught.
    ''' For RKS_KPNUMMER and RKS_KDNUMMER a "." is put in front, so "1234" becomes ".1234".
    ''' </summary>
    Public Shared Function GetXElementValue(ByVal pElement As XElement, ByVal pstrElementName As String) As String
        'Returns value of supplied XElement element name
        Dim strTemp As String = String.Empty

        Try
            Dim elem = (From el In pElement.Elements(pstrElementName) Select el.Value).First

            If Not elem Is Nothing Then
                If pstrElementName = "RKS_KPNUMMER" Or pstrElementName = "RKS_KDNUMMER" Then
                    strTemp = "." & elem
                Else
                    strTemp = elem
                End If
            End If
        Catch
            ' Do nothing... just assume an empty string
        End Try

        Return strTemp
    End Function

    ''' <summary>
    ''' Saves a ZENNEDEX invoice with status Valideren. If a PDF was found, the invoice is approved by
    ''' the current user and ready for export at once; "Onbekend" leaves it unapproved.
    ''' </summary>
    Public Shared Sub ProcessValidatedInvoice(ByVal processed_invoice As SELVINIA.Common.Model.Invoice, ByVal kingconfiguration As SELVINIA.Common.Model.KingConfig)
        ' The marker is set and reset around this single save, and again for each journal post.
        ImportInProgress.SetImportInProgress(kingconfiguration)

        Dim NewSavedInvoice As New Invoice
        NewSavedInvoice.InvoiceType = "ZENNEDEX"
        ' The text fields are read with ?. and trimmed with Left to the same maximum lengths as in
        ' GetUBLFiles.
        NewSavedInvoice.CreditorNumber = processed_invoice?.CreditorNumber
        NewSavedInvoice.CustomerName = processed_invoice?.CustomerName?.Left(100)
        NewSavedInvoice.ExternalCustomerID = processed_invoice?.ExternalCustomerID?.Left(100)
        NewSavedInvoice.ExternalInvoiceID = processed_invoice?.ExternalInvoiceID?.Left(100)
        NewSavedInvoice.UserIsEditing = True
        NewSavedInvoice.InvoiceDate = processed_invoice.InvoiceDate
        NewSavedInvoice.InvoiceCostBookingDate = processed_invoice.InvoiceCostBookingDate
        NewSavedInvoice.InvoiceBookingDate = processed_invoice.InvoiceBookingDate
        NewSavedInvoice.UserIsEditing = False
        NewSavedInvoice.InvoiceTotal = processed_invoice?.InvoiceTotal
        NewSavedInvoice.InvoiceVATTarriff = processed_invoice?.InvoiceVATTarriff
        NewSavedInvoice.InvoiceVATTotal = processed_invoice?.InvoiceVATTotal
        ' Leading zeros are stripped before the cut; "002" becomes "2", and "000" becomes "".
        NewSavedInvoice.KingVATCode = processed_invoice?.KingVATCode?.TrimStart("0"c)?.Left(8)
        NewSavedInvoice.LedgerNumber = processed_invoice?.LedgerNumber?.Left(20)
        NewSavedInvoice.MatchNumberType = processed_invoice.MatchNumberType
        NewSavedInvoice.VATNumber = processed_invoice?.VATNumber.Left(40)
        NewSavedInvoice.CurrencyCode = processed_invoice?.CurrencyCode?.Left(3)
        NewSavedInvoice.CustomXMLLocation = processed_invoice?.CustomXMLLocation?.Left(200)
        NewSavedInvoice.InvoiceDescription = processed_invoice?.InvoiceDescription?.Left(200)
        NewSavedInvoice.JournalRowDescription = processed_invoice?.JournalRowDescription?.Left(200)
        NewSavedInvoice.PaymentDescription = processed_invoice?.PaymentDescription?.Left(200)
        NewSavedInvoice.PDFLocation = processed_invoice?.PDFLocation?.Left(200)
        ' The "Onbekend" marker set in Custom_GetXMLFiles when no PDF was found decides approval
        ' and export readiness.
        If NewSavedInvoice.PDFLocation = "Onbekend" Then
            NewSavedInvoice.isApproved = False
            NewSavedInvoice.isReadyForExport = False
        Else
            NewSavedInvoice.isApproved = True
            NewSavedInvoice.isReadyForExport = True
            NewSavedInvoice.ApproveUserID = LoggedInUser.Instance.UserID
        End If
        ' Journal invoices are saved with status Valideren, whereas PDF and UBL imports use
        ' Geimporteerd.
        NewSavedInvoice.FactuurStatus = InvoiceStatus.Valideren
        NewSavedInvoice.ImportUserID = LoggedInUser.Instance.UserID
        NewSavedInvoice.EditUserID = LoggedInUser.Instance.UserID
        NewSavedInvoice.FoundInvoiceVATRows = processed_invoice.FoundInvoiceVATRows
        NewSavedInvoice.KingConfigID = CInt(kingconfiguration.ID)

        ' As in LoadNewPDFFiles, the filled invoice is passed to SaveInvoice on a fresh instance.
        Dim NewInvoice As New Invoice
        NewInvoice.SaveInvoice(NewSavedInvoice)
        ImportInProgress.ResetImportInProgress(kingconfiguration)

    End Sub

End Class
