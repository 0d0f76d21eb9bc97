' Builds the list of bulk actions offered for selected invoices and turns the VAT rows found on
' the current invoice into split invoice rows. The bulk list is rebuilt from ExportToKingConfig.
' It holds one delete action for the current administration and one move action for each other
' configured administration. The split rows take their VAT data from each found row and their
' header data from the invoice that is current in InvoiceCollectionView. That invoice must be set
' before GenerateVATSplitRows runs. IBANWarning is a bindable warning text.
Imports DevExpress.Mvvm
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports DevExpress.Xpf.Grid
Imports SELVINIA.Controls.Views
Imports DevExpress.Mvvm.Native
Imports SELVINIA.Controls
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports Microsoft.ApplicationInsights
Imports SELVINIA.Common.Constants
Imports SELVINIA.ViewModel
Imports SELVINIA.Common.Interfaces
Imports System.IO
Imports SELVINIA.Enums
Imports DevExpress.Xpf.Editors
Imports SELVINIA.Common.Model.Types
Imports SELVINIA.Common.Display
Imports SELVINIA.AnalyzePDF.TextObjects
Imports SELVINIA.Helpers
Imports System.Linq
Imports System.Net.Http
Imports itextsharp.text.pdf
Imports itextsharp.text.pdf.parser
Imports SELVINIA.Dialogs.Views
Imports System.Xml.Serialization
Imports Factuur2KingService.DataAccess
Imports SELVINIA.Common.Implementations
Imports SELVINIA.Common.Singletons

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase


    Public Sub ReloadKingConfigCollection()
        ' Clearing first lets repeated calls rebuild the list instead of appending duplicates.
        InvoiceBulkActionCollection.Clear()
        If ExportToKingConfig.Instance.KingConfigCollection IsNot Nothing Then
            ' The delete action targets the current administration and has no file location. It is
            ' only added when a config collection exists, so with no config the list stays empty.
            InvoiceBulkActionCollection.Add(New InvoiceBulkAction() With {
                                   .AdministratieCode = KingAdministratieCode,
                                   .InvoicesCollection = Nothing,
                                   .FileLocation = "",
                                   .type = "delete",
                                   .Description = "Verwijder geselecteerde facturen"})
            For Each item In ExportToKingConfig.Instance.KingConfigCollection
                'locatie per process
                If item.AdministratieCode <> KingAdministratieCode Then
                    ' The path stays empty when the process type matches none of the four
                    ' branches, so the move action then has a blank FileLocation.
                    Dim path As String = ""
                    ' The active import process type decides which of the entry's configured
                    ' folders becomes the move target.
                    If ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportInvoice Then
                        path = item.LocatiePDFScanBestanden
                    ElseIf ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportSalesInvoice Then
                        path = item.LocatiePDFScanBestandenVerkoopfacturen
                    ElseIf ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLInvoice Then
                        path = item.UBLInvoiceLocation
                    ElseIf ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice Then
                        path = item.UBLSalesInvoiceLocation
                    End If
                    ' Each move action carries the other administration's code and the folder
                    ' chosen above.
                    InvoiceBulkActionCollection.Add(New InvoiceBulkAction() With {
                                .AdministratieCode = item.AdministratieCode,
                                .InvoicesCollection = Nothing,
                                .FileLocation = path,
                                .type = "move",
                                .Description = String.Format("Verplaats naar {0}", item.AdministratieCode)})
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Verwerk de ScannedInvoice naar Splitinvoice voor een specifik VAT% 
    ''' </summary>
    ''' <param name="FoundInvoiceVATRows"></param>
    ''' <remarks></remarks>
    Private Sub GenerateVATSplitRows(ByVal FoundInvoiceVATRows As List(Of FoundInvoiceVATRow))
        ' Nothing is generated in the designer, where no current invoice or data access is
        ' available.
        If Not DevExpress.Mvvm.ViewModelBase.IsInDesignMode Then
            ' Rows are sorted ascending by tariff, with a missing tariff counted as 0. Tariffs 21,
            ' Nothing and 9 come out in the order Nothing, 9, 21. Every input row yields its own
            ' split row.
            Dim sortedUniqueRows As IEnumerable(Of FoundInvoiceVATRow) = FoundInvoiceVATRows.OrderBy(Function(x) x.InvoiceVATTarriff.GetValueOrDefault())
            For Each item In sortedUniqueRows
                Dim dbSplitInvoice As New SplitInvoiceRow
                dbSplitInvoice.LineType = "FAC"
                ' CType needs the current item to be an Invoice. With no current item, reading
                ' CurrencyCode throws a NullReferenceException.
                dbSplitInvoice.LineCurrencyCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode
                ' A missing King code gives "". A zero tariff gives "NVT". A Nothing tariff makes
                ' the comparison with 0 Nothing, which If treats as False, so the King code itself
                ' is kept.
                If item.KingVATCode Is Nothing Then
                    dbSplitInvoice.LineKingVATCode = ""
                Else
                    If item.InvoiceVATTarriff = 0 Then
                        dbSplitInvoice.LineKingVATCode = "NVT"
                    Else
                        dbSplitInvoice.LineKingVATCode = item.KingVATCode
                    End If
                End If
                'Als ledgernumber niet door gevuld is, dan Factuur afletteren, probleem was hulpboekingen
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice).LedgerNumber Is Nothing Then
                    ' An empty string is stored rather than Nothing when the invoice has no ledger
                    ' number.
                    dbSplitInvoice.LineLedgerNumber = ""
                Else
                    dbSplitInvoice.LineLedgerNumber = CType( _
                                      InvoiceCollectionView.View.CurrentItem, _
                                      Invoice).LedgerNumber
                End If
                ' Without a line total, the VAT total is used as the line amount.
                If item.InvoiceLineTotal Is Nothing Then
                    dbSplitInvoice.LineTotal = item.InvoiceVATTotal
                Else
                    dbSplitInvoice.LineTotal = item.InvoiceLineTotal
                End If

                ' Missing tariff and VAT amounts are stored as 0, matching how the sort above
                ' ranks a missing tariff.
                If item.InvoiceVATTarriff Is Nothing Then
                    dbSplitInvoice.LineVATTarriff = 0
                Else
                    dbSplitInvoice.LineVATTarriff = item.InvoiceVATTarriff
                End If

                If item.InvoiceVATTotal Is Nothing Then
                    dbSplitInvoice.LineVATTotal = 0
                Else
                    dbSplitInvoice.LineVATTotal = item.InvoiceVATTotal
                End If

                dbSplitInvoice.RowBookingDate = CType( _
                                      InvoiceCollectionView.View.CurrentItem, _
                                      Invoice).InvoiceBookingDate
                dbSplitInvoice.RowDescription = CType( _
                                      InvoiceCollectionView.View.CurrentItem, _
                                      Invoice).JournalRowDescription
                ' The journal reference is used unless it is empty or whitespace. In that case the
                ' external invoice ID becomes the reference.
                If String.IsNullOrWhiteSpace(CType( _
                                      InvoiceCollectionView.View.CurrentItem, _
                                      Invoice).JournalrowReferenceNumber) Then
                    dbSplitInvoice.LineInvoiceReference = CType( _
                      InvoiceCollectionView.View.CurrentItem, _
                      Invoice).ExternalInvoiceID
                Else
                    dbSplitInvoice.LineInvoiceReference = CType( _
                      InvoiceCollectionView.View.CurrentItem, _
                      Invoice).JournalrowReferenceNumber
                End If
                ' Linking the row to the invoice's ID ties the split rows to the scanned invoice
                ' they came from.
                dbSplitInvoice.ScannedInvoiceID = CType( _
                                      InvoiceCollectionView.View.CurrentItem, _
                                      Invoice).ID
                dbSplitInvoice.VATIncluded = item.VATIncluded
                ' Each row is saved by itself as soon as it is built, so rows are written in
                ' ascending tariff order.
                dbSplitInvoice.UpdateOrCreateSplitInvoice(dbSplitInvoice, False, 0L)
            Next
        End If
    End Sub

    Public Property IBANWarning() As String
        Get
            Return _IBANWarning
        End Get
        Set(ByVal Value As String)
            ' The explicit RaisePropertyChanged below notifies bindings again, even when the value
            ' did not change.
            SetProperty(_IBANWarning, Value, Function() IBANWarning)
            RaisePropertyChanged("IBANWarning")
        End Set
    End Property

End Class
End Namespace
