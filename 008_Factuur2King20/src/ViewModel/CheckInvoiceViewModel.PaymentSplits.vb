' Two toggle commands on the invoice-check screen turn a payment credit reduction (rows of type
' "KRD") or a G-account split (rows of type "GREK") on or off for the invoice that is current in
' InvoiceCollectionView. Each first looks for rows of its own type in SplitInvoiceCollection; if
' any exist it deletes them through SplitInvoiceRow and from the collection, otherwise it adds
' them, first adding a "FAC" row for the whole invoice when the collection is empty. Both then set
' ShowControls, NotSureAboutVATCode and the ledger-matching dropdown from whether split rows
' remain. They set the invoice's applied flag from whether rows of their own type remain, and end
' with RecalculateInvoiceTotal, all between a wait cursor and a normal cursor.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.POCO
Imports DevExpress.Spreadsheet
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Properties
Imports SELVINIA.Common.Singletons
Imports SELVINIA.King
Imports SELVINIA.ViewModel
Imports SELVINIA.ViewModel.KingService

#End Region

Namespace ViewModel
    Partial Public Class CheckInvoiceViewModel
        Inherits NavigationViewModelBase

#Region " Commands "

#Region " Payment Credit Reduction "

        ''' <summary>
        ''' Adds credit reduction rows if none exist and removes them if some do, so repeated calls
        ''' switch the reduction on and off.
        ''' </summary>
        Private Sub PaymentCreditReductionCommand_Execute()

            ' Nothing runs in the designer, so no database or dialog calls are made there.
            If Not IsInDesignMode Then

                SetMouseWaitCursor()

                ' One SplitInvoiceRow instance serves as the helper for every delete and add
                ' below.
                Dim SplitRow As New SplitInvoiceRow

                If SplitInvoiceCollection.Where(Function(x) x.LineType = "KRD").Count > 0 Then
                    ' The matching rows are copied into a separate list first, so the collection
                    ' is not modified while the query over it is being enumerated.
                    Dim _splitrowstoremove As New List(Of SplitInvoiceRow)

                    ' delete split row
                    For Each iRow In SplitInvoiceCollection.Where(Function(x) x.LineType = "KRD")
                        _splitrowstoremove.Add(iRow)
                    Next

                    For Each iRow In _splitrowstoremove
                        ' Each row is removed from storage by its ID and also from the bound
                        ' collection, so the grid and the stored rows stay in step.
                        SplitRow.DeleteSplitInvoiceRow(iRow.ID)
                        SplitInvoiceCollection.Remove(iRow)
                    Next

                    ' Once the reduction is removed, the due date is reset from the creditor's
                    ' payment condition for the invoice date; if that lookup throws, the exception
                    ' is caught and the due date keeps its current value.
                    Try
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceDueDate = SELVINIA.Common.KingDatabase.GetCreditorPaymentCondition(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceDate).PaymentDue
                    Catch ex As Exception

                    End Try

                Else
                    ' The reduction is worked out on the amount excluding VAT, so both totals must
                    ' be present; otherwise no rows are added and the message below is shown.
                    If (CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.HasValue AndAlso CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTotal.HasValue) Then


                        Dim vatAmount As Decimal = 0

                        ' With no split rows the invoice's own VAT total is used; otherwise the
                        ' VAT is summed over the existing non-"KRD" rows, because their lines may
                        ' already divide the invoice differently.
                        If SplitInvoiceCollection.Count = 0 Then
                            vatAmount = CDec(CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTotal)
                        Else
                            vatAmount = CDec(SplitInvoiceCollection.Where(Function(x) x.LineType <> "KRD").Sum(Function(x) x.LineVATTotal))
                        End If

                        ' The "FAC" row carrying the whole invoice is added only when the
                        ' collection is empty. The VAT amount above is taken before this row
                        ' exists.
                        If Not SplitInvoiceCollection.Count > 0 Then
                            'Add split invoice row on top

                            SplitInvoiceCollection.Add(SplitRow.AddNewSplitInvoiceRow(CType(InvoiceCollectionView.View.CurrentItem, Invoice), SplitInvoiceCollection, False, KingConfigSingleton.Instance.SplitRowsVATIncluded, "FAC"))
                        End If

                        Dim invoiceTotalAmount As Decimal = CDec(CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal)
                        Dim _percentage As Decimal = CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentCreditReductionPercentage

                        Dim _KortingInvoice As Invoice = New Invoice() With {
                                .CurrencyCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode,
                                .KingVATCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingVATCode,
                                .LedgerNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentCreditReductionLedgerNumber,
                                .InvoiceTotal = Math.Round((((invoiceTotalAmount - vatAmount) / 100) * _percentage), 2, MidpointRounding.AwayFromZero),
                                .InvoiceDescription = InvoiceService.GenerateDescription(KingConfigSingleton.Instance.PaymentCreditReductionDefaultDescription, "KRD", CType(InvoiceCollectionView.View.CurrentItem, Invoice), LedgerCollection_GAccount),
                                .ExternalInvoiceID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID,
                                .JournalrowReferenceNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).JournalrowReferenceNumber,
                                .ID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID,
                                .InvoiceBookingDate = CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceBookingDate
                            }
                        ' The reduction row is posted to the invoice's
                        ' PaymentCreditReductionLedgerNumber with the invoice's currency and VAT
                        ' code, and is added with VATIncluded False.
                        SplitInvoiceCollection.Add(SplitRow.AddNewSplitInvoiceRow(_KortingInvoice, SplitInvoiceCollection, False, False, "KRD"))
                    Else
                        MessageBoxService.ShowMessage("Kredietbeperking kan niet worden toegevoegd als het factuurtotaal en/of btw-totaal niet is ingevuld.", "Kredietbeperking kan niet worden toegepast", MessageButton.OK, MessageIcon.Error, MessageResult.OK)
                    End If

                End If

                ' While any split rows exist the normal single-line controls are hidden and the
                ' VAT-code doubt flag is cleared. When none remain the controls return, and the
                ' journal-row matching dropdown is shown only if ledger matching is enabled.
                If SplitInvoiceCollection.Count > 0 Then
                    ShowControls = False

                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).NotSureAboutVATCode = False
                Else
                    ShowControls = True
                    If KingConfiguration.EnableLedgerMatching Then
                        MatchJournalRowDropdownVisible = Visibility.Visible
                    End If
                End If

                ' The applied flag follows whether "KRD" rows actually remain, so it also becomes
                ' False when the rows are removed or when the add was refused.
                If SplitInvoiceCollection.Where(Function(x) x.LineType = "KRD").Count > 0 Then

                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentCreditReductionApplied = True

                    ' The invoice total is rebuilt from the split rows, leaving out "KOR", "GREK",
                    ' "MAGTUS" and "MAGGRP" rows. A row with LineTotal 100 and LineVATTotal 21
                    ' adds 121 when VATIncluded is False and 100 when it is True.
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal = SplitInvoiceCollection.Where(Function(x) x.LineType <> "KOR" AndAlso x.LineType <> "GREK" AndAlso x.LineType <> "MAGTUS" AndAlso x.LineType <> "MAGGRP").Sum(Function(splitinvoice) If(splitinvoice.VATIncluded = False, splitinvoice.LineTotal + splitinvoice.LineVATTotal, splitinvoice.LineTotal))

                Else
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentCreditReductionApplied = False
                End If

                RecalculateInvoiceTotal()
                SetMouseNormalCursor()
            End If
        End Sub

#End Region

#Region " Payment GAccount "

        ''' <summary>
        ''' The command is created on first access and cached, so bindings always receive the same
        ''' instance.
        ''' </summary>
        Public ReadOnly Property GAccountCommand() As ICommand
            Get
                If _GAccountCommand Is Nothing Then
                    _GAccountCommand = New DelegateCommand(AddressOf GAccountCommand_Execute)
                End If
                Return _GAccountCommand
            End Get
        End Property

        ''' <summary>
        ''' Works as the same kind of toggle for the G-account split. With no "GREK" rows present,
        ''' it divides the invoice total into a part for the invoice's creditor and a part for the
        ''' G-account creditor.
        ''' </summary>
        Private Sub GAccountCommand_Execute()

            If Not IsInDesignMode Then

                SetMouseWaitCursor()

                Try
                    Dim SplitRow As New SplitInvoiceRow

                    'delete all GREK rows
                    If SplitInvoiceCollection.Where(Function(x) x.LineType = "GREK").Count > 0 Then
                        Dim _splitrowstoremove As New List(Of SplitInvoiceRow)

                        For Each iRow In SplitInvoiceCollection.Where(Function(x) x.LineType = "GREK")
                            _splitrowstoremove.Add(iRow)
                        Next

                        For Each iRow In _splitrowstoremove
                            SplitRow.DeleteSplitInvoiceRow(iRow.ID)
                            SplitInvoiceCollection.Remove(iRow)
                        Next

                    Else
                        ' A G-account split needs an invoice total; without one only the error
                        ' message is shown and no rows change.
                        If CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.HasValue Then

                            ' A percentage above 100 is refused before any row is added. The flag
                            ' and cursor are reset here because Exit Sub skips the common code at
                            ' the end.
                            If _
                                CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountPercentage > 100 Then
                                MessageBoxService.Show(String.Format("U kunt niet meer dan 100% toewijzen aan een g-rekening.{0}Pas het percentage aan in het % veld of bij de crediteur in King.", Environment.NewLine), "Toewijzing bedrag g-rekening meer dan 100%", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK)
                                CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountApplied = False
                                SetMouseNormalCursor()
                                Exit Sub
                            End If

                            ' The G-account creditor number must be non-blank and must match an
                            ' rksnummer in LedgerCollection_GAccount; otherwise the split is
                            ' refused in the same way as above.
                            If String.IsNullOrWhiteSpace(CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountCreditorNumber) OrElse LedgerCollection_GAccount.Where(Function(x) x.rksnummer = CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountCreditorNumber).Count <= 0 Then
                                MessageBoxService.Show(String.Format("Het G-Rekening crediteurnummer ""{0}"" is niet gevonden in de King administratie.{1}Controleer dat dit crediteurnummer correct is en de bijbehorende grootboekrekening niet is geblokkeerd.", CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountCreditorNumber, Environment.NewLine), "G-rekening crediteurnummer niet gevonden", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                                CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountApplied = False
                                SetMouseNormalCursor()
                                Exit Sub
                            End If

                            If Not SplitInvoiceCollection.Count > 0 Then
                                'Add split invoice row on top
                                SplitInvoiceCollection.Add(SplitRow.AddNewSplitInvoiceRow(CType(InvoiceCollectionView.View.CurrentItem, Invoice), SplitInvoiceCollection, False, KingConfigSingleton.Instance.SplitRowsVATIncluded, "FAC"))
                            End If

                            ' InvoiceTotal is nullable, but HasValue was checked above, so the
                            ' conversion to Decimal has a value.
                            Dim invoiceTotalAmount As Decimal = CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal
                            Dim _percentage As Decimal = CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountPercentage


                            ' The creditor's part is the total minus the rounded G-account part,
                            ' so the two rows always add up to the invoice total. Example: total
                            ' 1000.00 at 33.333% gives a G-account part of 333.33 and a creditor
                            ' part of 666.67.
                            Dim _FactRegel As Invoice = New Invoice() With {
                                        .CurrencyCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode,
                                        .KingVATCode = "NVT",
                                        .LedgerNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber,
                                        .InvoiceTotal = Math.Round((invoiceTotalAmount - Math.Round(((invoiceTotalAmount / 100) * _percentage), 2, MidpointRounding.AwayFromZero)), 2, MidpointRounding.AwayFromZero),
                                        .InvoiceDescription = CType(InvoiceCollectionView.View.CurrentItem, Invoice).JournalRowDescription,
                                        .ExternalInvoiceID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID,
                                        .JournalrowReferenceNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).JournalrowReferenceNumber,
                                        .ID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID
                                    }

                            ' Both "GREK" rows use VAT code "NVT" and VATIncluded False. This
                            ' first row is booked on the invoice's own creditor number.
                            SplitInvoiceCollection.Add(SplitRow.AddNewSplitInvoiceRow(_FactRegel, SplitInvoiceCollection, False, False, "GREK"))

                            Dim _GCredRegel As Invoice = New Invoice() With {
                                   .CurrencyCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode,
                                   .KingVATCode = "NVT",
                                   .LedgerNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountCreditorNumber,
                                   .InvoiceTotal = Math.Round(((invoiceTotalAmount / 100) * _percentage), 2, MidpointRounding.AwayFromZero),
                                   .InvoiceDescription = InvoiceService.GenerateDescription(KingConfigSingleton.Instance.GAccountDefaultDescription, "GREK", CType(InvoiceCollectionView.View.CurrentItem, Invoice), LedgerCollection_GAccount),
                                   .ExternalInvoiceID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID,
                                   .JournalrowReferenceNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).JournalrowReferenceNumber,
                                   .ID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID
                               }

                            ' The second row is booked on the G-account creditor number for the
                            ' percentage share.
                            SplitInvoiceCollection.Add(SplitRow.AddNewSplitInvoiceRow(_GCredRegel, SplitInvoiceCollection, False, False, "GREK"))
                        Else
                            MessageBoxService.Show("Het factuurbedrag van de factuur mag niet leeg zijn.", "Factuurbedrag mag niet leeg zijn", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                        End If

                    End If

                    If SplitInvoiceCollection.Count > 0 Then
                        ShowControls = False

                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).NotSureAboutVATCode = False
                    Else
                        ShowControls = True
                        If KingConfiguration.EnableLedgerMatching Then
                            MatchJournalRowDropdownVisible = Visibility.Visible
                        End If
                    End If

                    ' GAccountApplied follows whether "GREK" rows actually remain after the add or
                    ' remove above.
                    If SplitInvoiceCollection.Where(Function(x) x.LineType = "GREK").Count > 0 Then
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountApplied = True
                    Else
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountApplied = False
                    End If

                    RecalculateInvoiceTotal()
                Catch ex As Exception
                    ' Any exception inside the command is shown as its full text in a message box,
                    ' and the command does not rethrow it.
                    MessageBox.Show(ex.ToString)
                End Try

                ' Placed after the Try block, so the normal cursor is restored both after success
                ' and after a caught exception.
                SetMouseNormalCursor()

            End If
        End Sub

#End Region

#Region " Loaded Row "

        ''' <summary>
        ''' Created on first access and cached in _LoadedRowCommand, so every binding shares one
        ''' instance.
        ''' </summary>
        Public ReadOnly Property LoadedCommand() As ICommand
            Get
                If _LoadedRowCommand Is Nothing Then
                    _LoadedRowCommand = New DelegateCommand(AddressOf LoadedCommand_Execute)
                End If
                Return _LoadedRowCommand
            End Get
        End Property

#End Region

#End Region

    End Class


End Namespace
