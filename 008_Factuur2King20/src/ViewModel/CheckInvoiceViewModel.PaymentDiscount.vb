' Toggles a payment-discount credit on the current invoice's split rows. If any "KOR" rows exist,
' they are deleted and the due date is recalculated. Otherwise, once the invoice and VAT totals
' are filled in, one negative "KOR" row is added per VAT code, priced as a percentage of that
' code's amounts. Both paths share SplitInvoiceCollection, the current item of
' InvoiceCollectionView and the config singleton. Both end by updating visibility flags,
' PaymentDiscountApplied and the invoice total, then call RecalculateInvoiceTotal.
#Region " Imports "

Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.ViewModel
Imports DevExpress.Mvvm.DataAnnotations
Imports System.ServiceModel

#End Region

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region " Fields "

#End Region

#Region " Commands "

    Private Sub PaymentDiscountCommand_Execute()
        ' The design-mode check comes before the wait cursor is set, so the designer never gets a
        ' cursor that is not restored.
        If DevExpress.Mvvm.ViewModelBase.IsInDesignMode Then Return
        Me.SetMouseWaitCursor()

        'Check if first to add the controls
        Dim newsplitrow As New SplitInvoiceRow

        ' Existing "KOR" rows mean the discount is already applied, so running the command again
        ' removes it instead of adding a second credit.
        If SplitInvoiceCollection.Where(Function(x) x.LineType = "KOR").Count > 0 Then

            'Get credit lines
            Dim forDeletion As New List(Of SplitInvoiceRow)
            ' The rows are first copied into a separate list, because removing items from
            ' SplitInvoiceCollection while enumerating a query over it would change the sequence
            ' being read.
            For Each item In SplitInvoiceCollection.Where(Function(x) x.LineType = "KOR")
                forDeletion.Add(item)
            Next

            For Each item In forDeletion
                ' Each row is deleted through DeleteSplitInvoiceRow by its ID and also removed
                ' from the bound collection, so both stay in step.
                newsplitrow.DeleteSplitInvoiceRow(item.ID)
                SplitInvoiceCollection.Remove(item)
            Next


            'Get the payment condition days and change the due date
            Try
                ' Any exception is swallowed, so if the payment condition cannot be read the due
                ' date is simply left as it was.
                CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceDueDate = KingDatabase.GetCreditorPaymentCondition(CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceDate).PaymentDue
            Catch ex As Exception
            Finally
            End Try

        Else

            'Before adding new row to the split rows the debiting part has to be checked if the total is filled in.
            If CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.HasValue AndAlso CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTotal.HasValue Then

                'Calculate total
                Dim totalvatdebiting As Decimal = 0.0

                'If splitrows count = 0 then use the credit total 
                'else use the splitrows

                'Calculate the totals before applying the credit note
                If SplitInvoiceCollection.Count = 0 Then
                    ' With no split rows, the VAT total comes from the invoice header. A single
                    ' "FAC" row for the whole invoice is then added, so the discount has a row to
                    ' be calculated against.
                    totalvatdebiting = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTotal.GetValueOrDefault(0.0)
                Else
                    ' With split rows, only non-"KOR" rows count toward the VAT that is being
                    ' debited.
                    Dim totalAmountExclVatDebiting = SplitInvoiceCollection.Where(Function(x) x.LineType <> "KOR").Sum(Function(x) x.LineVATTotal)
                    totalvatdebiting = totalAmountExclVatDebiting.Value
                End If

                'Add the row
                'Only if row split count is 0
                If SplitInvoiceCollection.Count = 0 Then SplitInvoiceCollection.Add(newsplitrow.AddNewSplitInvoiceRow(CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice), SplitInvoiceCollection, False, Singletons.KingConfigSingleton.Instance.SplitRowsVATIncluded.Value, "FAC", Nothing, 0L, True, False))

                'Invoice Grand totals inclusive of Vat
                Dim grandTotal As Decimal = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.GetValueOrDefault(0.0)
                ' The percentage is used as a whole number, e.g. 2 means 2%, which is why the
                ' amounts below are divided by 100.
                Dim paymentDiscount As Decimal = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountPercentage

                'It is possible to have more than 1 VAT percentage
                'credit the line(s)
                If SplitInvoiceCollection.Any Then

                    'New collection for adding the new lines
                    Dim CreditRows As New List(Of SplitInvoiceRow)

                    'Loop the rows so only the vat codes are shown where the total of the vat lines should be credited
                    For Each VatCode In SplitInvoiceCollection.Where(Function(x) x.LineType <> "KOR" AndAlso x.LineType <> "MAGTUS" AndAlso x.LineType <> "MAGGRP").Select(Function(x) x.LineKingVATCode).Distinct
                        'Start with almost original total
                        grandTotal = SplitInvoiceCollection.Where(Function(x) x.LineKingVATCode = VatCode AndAlso x.LineType <> "MAGTUS" AndAlso x.LineType <> "MAGGRP").Sum(Function(x) If(x.VATIncluded, x.LineTotal.GetValueOrDefault(0), x.LineTotal.GetValueOrDefault(0) + x.LineVATTotal.GetValueOrDefault(0)))
                        ' For each VAT code, grandTotal becomes the gross sum of that code's rows
                        ' and totalvatdebiting their VAT. Rows with VATIncluded set count
                        ' LineTotal alone, others count LineTotal plus LineVATTotal. "MAGTUS" and
                        ' "MAGGRP" rows are left out.
                        totalvatdebiting = SplitInvoiceCollection.Where(Function(x) x.LineKingVATCode = VatCode AndAlso x.LineType <> "MAGTUS" AndAlso x.LineType <> "MAGGRP").Sum(Function(x) x.LineVATTotal.GetValueOrDefault(0))

                        ' In VAT-included mode the VAT is taken off first, unless the config asks
                        ' for the discount to be calculated on the tax-included amount.
                        If Not Convert.ToBoolean(Singletons.KingConfigSingleton.Instance.CalcPaymentDiscountOnTaxIncluded) AndAlso Convert.ToBoolean(Singletons.KingConfigSingleton.Instance.SplitRowsVATIncluded) Then grandTotal = grandTotal - totalvatdebiting

                        'Create a new Invoice for KOR Calculation of this VAT group
                        Dim newinvoice As New Invoice

                        ' newinvoice only carries values into AddNewSplitInvoiceRow. It copies the
                        ' header's currency, IDs and booking date, and takes the discount ledger
                        ' and this VAT code.
                        newinvoice.CurrencyCode = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode
                        newinvoice.KingVATCode = VatCode
                        newinvoice.LedgerNumber = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountLedgerNumber
                        ' Take gross 121.00, VAT 21.00 and 2%. In VAT-included mode the line-94
                        ' step gives 100.00, so the credit is -2.00; on the tax-included amount it
                        ' is -2.42. In excluded mode (121 - 21) / 100 * 2 also gives -2.00.
                        ' Rounding is to two decimals away from zero, so -0.125 becomes -0.13.
                        newinvoice.InvoiceTotal = If(Convert.ToBoolean(Singletons.KingConfigSingleton.Instance.SplitRowsVATIncluded), Math.Round((grandTotal / 100 * paymentDiscount) * -1, 2, MidpointRounding.AwayFromZero), Math.Round(((grandTotal - totalvatdebiting) / 100 * paymentDiscount) * -1, 2, MidpointRounding.AwayFromZero))
                        newinvoice.InvoiceDescription = InvoiceService.GenerateDescription(Singletons.KingConfigSingleton.Instance.PaymentDiscountDefaultDescription, "KOR", CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice), Me.LedgerCollection_GAccount)
                        newinvoice.ExternalInvoiceID = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID
                        newinvoice.JournalrowReferenceNumber = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).JournalrowReferenceNumber
                        newinvoice.ID = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).ID
                        newinvoice.InvoiceBookingDate = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceBookingDate

                        ' The new rows are held in CreditRows and added only after the loop. The
                        ' loop reads a lazy query over SplitInvoiceCollection, and adding new
                        ' "KOR" rows mid-loop would change that collection and the later sums.
                        CreditRows.Add(newsplitrow.AddNewSplitInvoiceRow(newinvoice, SplitInvoiceCollection, False, Convert.ToBoolean(Singletons.KingConfigSingleton.Instance.SplitRowsVATIncluded), "KOR", Nothing, 0L, True, False))
                    Next

                    'Add the line to the Split Collection
                    For Each item In CreditRows
                        SplitInvoiceCollection.Add(item)
                    Next


                Else


                    'Create a new Invoice for KOR Calculation
                    Dim newinvoice As New Invoice

                    ' A single credit row uses the header VAT code, and the discount is always
                    ' taken from the header total minus totalvatdebiting.
                    newinvoice.CurrencyCode = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode
                    newinvoice.KingVATCode = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).KingVATCode
                    newinvoice.LedgerNumber = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountLedgerNumber
                    newinvoice.InvoiceTotal = Math.Round(((grandTotal - totalvatdebiting) / 100 * paymentDiscount) * -1, 2, MidpointRounding.AwayFromZero)
                    newinvoice.InvoiceDescription = InvoiceService.GenerateDescription(Singletons.KingConfigSingleton.Instance.PaymentDiscountDefaultDescription, "KOR", CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice), Me.LedgerCollection_GAccount)
                    newinvoice.ExternalInvoiceID = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID
                    newinvoice.JournalrowReferenceNumber = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).JournalrowReferenceNumber
                    newinvoice.ID = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).ID
                    newinvoice.InvoiceBookingDate = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceBookingDate

                    SplitInvoiceCollection.Add(newsplitrow.AddNewSplitInvoiceRow(newinvoice, SplitInvoiceCollection, False, Convert.ToBoolean(Singletons.KingConfigSingleton.Instance.SplitRowsVATIncluded), "KOR", Nothing, 0L, True, False))

                End If

            Else
                ' This error appears when either header total is empty. No rows are changed, but
                ' the visibility and flag updates below still run.
                DevExpress.Mvvm.MessageBoxServiceExtensions.ShowMessage(MessageBoxService, "Betalingskorting kan niet worden toegepast als het factuurtotaal en/of btw-totaal niet is ingevuld.", "Betalingskorting kan niet worden toegepast", DevExpress.Mvvm.MessageButton.OK, DevExpress.Mvvm.MessageIcon.Error, DevExpress.Mvvm.MessageResult.OK)
            End If
        End If

        'SET BINDING CONTROLS VISIBLE
        If SplitInvoiceCollection.Count > 0 Then

            ' Once split rows exist, the subtotal rows carry the VAT, so the header controls are
            ' hidden and NotSureAboutVATCode is cleared.
            ShowControls = False
            CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).NotSureAboutVATCode = False 'SubTotals are filled in so nosureabout vat code can be false

        Else

            ShowControls = True

            ' The matching dropdown is only ever made visible here, never hidden.
            If KingConfiguration.EnableLedgerMatching = True Then
                MatchJournalRowDropdownVisible = System.Windows.Visibility.Visible
            End If
        End If

        'SET PAYMENT DISCOUNT APPLIED
        If SplitInvoiceCollection.Where(Function(x) x.LineType = "KOR").Count > 0 Then

            CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountApplied = True
            ' The header total is rebuilt as the gross sum of all rows except "KRD", "GREK",
            ' "MAGTUS" and "MAGGRP", so the negative "KOR" rows lower it. For example, FAC 121.00
            ' plus KOR -2.00 gives 119.00.
            CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal = Me.SplitInvoiceCollection.Where(Function(x) x.LineType <> "KRD" AndAlso x.LineType <> "GREK" AndAlso x.LineType <> "MAGTUS" AndAlso x.LineType <> "MAGGRP").Sum(Function(splitinvoice) If(splitinvoice.VATIncluded = False, splitinvoice.LineTotal + splitinvoice.LineVATTotal, splitinvoice.LineTotal))

        Else
            ' This resets the flag when the command has just removed the discount.
            CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountApplied = False 'For if the disc is removed again
        End If

        ' RecalculateInvoiceTotal runs last on every path, after the rows and flags have settled.
        RecalculateInvoiceTotal()

        ' This restores the cursor that was set to wait at the start.
        Me.SetMouseNormalCursor()
    End Sub

    Public ReadOnly Property PaymentCreditReductionCommand As ICommand
        Get
            ' The DelegateCommand is created on first access and cached in
            ' _PaymentCreditReductionCommand, so every binding gets the same instance.
            If _PaymentCreditReductionCommand Is Nothing Then _PaymentCreditReductionCommand = New DelegateCommand(AddressOf PaymentCreditReductionCommand_Execute)
            Return _PaymentCreditReductionCommand
        End Get
    End Property

#End Region


End Class
End Namespace
