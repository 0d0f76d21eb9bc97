' Scans a folder for the first PDF that validates against an external invoice ID, then passes it
' to ProcessInvoices to be moved for processing.
Imports SELVINIA.Common.Model
Imports System.IO
Imports System.Security.Cryptography
Imports DevExpress.Mvvm

Public Class ProcessZENNEDEXInvoices
    Private Shared pdfscancount As Int32 = 0
    Public Shared Function FindPDF(ByVal KBSPDFLocation As String, ExternalInvoiceID As String, KingConfiguration As KingConfig, MessageBoxService As IMessageBoxService) As String
        Dim di As New IO.DirectoryInfo(KBSPDFLocation)
        ' The shared count is overwritten on every call, and a missing folder throws here without
        ' being caught.
        pdfscancount = di.EnumerateFiles("*.pdf", IO.SearchOption.TopDirectoryOnly).Count
        If pdfscancount > 0 Then
            ' Files are tried in name order, and the first one that ValidatePDF gives a
            ' destination for is moved while the rest stay put.
            For Each PDF In di.EnumerateFiles("*.pdf", IO.SearchOption.TopDirectoryOnly).OrderBy(Function(x) x.Name)
                Try
                    Dim DestDir = SELVINIA.AnalyzePDF.Analyze.ValidatePDF(PDF.FullName, ExternalInvoiceID, KingConfiguration)
                    If DestDir <> "" Then
                        'Handle moving to processing
                        Dim MoveResult = ProcessInvoices.MoveInvoicesForProcessing(DestDir, False, "", KingConfiguration.TempPDFLocationSELVINIAServer)
                        Return MoveResult
                    End If
                Catch ex As Exception
                    MessageBoxService.ShowMessage($"Fout bij analyseren en verplaatsen van het bestand {PDF.FullName}.{System.Environment.NewLine}Het systeem gaf de volgende reden: {ex.Message}", "Fout bij analyseren en verplaatsen bestand",
                                                      MessageButton.OK, MessageIcon.Error)
                End Try
            Next
        End If
        ' The result is empty when there are no PDFs or none of them matched.
        Return ""
    End Function
End Class
