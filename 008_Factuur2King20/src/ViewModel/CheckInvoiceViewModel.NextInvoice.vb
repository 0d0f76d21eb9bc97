Imports System.Windows.Threading
Imports DevExpress.Mvvm
Imports SELVINIA.Common.Exceptions
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.King
Imports SELVINIA.Views
Imports SELVINIA.AnalyzePDF
Imports SELVINIA.Helpers
Imports SELVINIA.Workflow
Imports System.Windows
Imports DevExpress.Mvvm.UI.Interactivity
Imports Factuur2King20.Factuur2King2._0
Imports SELVINIA.Common.Config
Imports K2
Imports System.Timers
Imports SELVINIA.Enums
Imports SELVINIA.MatchWarehouse
Imports Newtonsoft.Json

Namespace ViewModel

    Partial Public Class CheckInvoiceViewModel
        Inherits NavigationViewModelBase

        Public ReadOnly Property NextInvoiceCommand As Factuur2King20.Commands.DelegateCommand(Of Object)

        Public Function NextInvoiceCommand_CanExecute(ByVal arg As Object) As Boolean
            ' This is False on the last item. With an empty view, Count - 1 is -1 and equals the
            ' usual position of -1, so it is False too.
            If InvoiceCollectionView.View.CurrentPosition <> InvoiceCollectionView.View.Cast(Of Invoice).Count - 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Validatie om de opgegeven factuurtotaal en de regeltotaal gelijk te houden
        ''' </summary>
        Public Function SplitRowTotalIsEqualToInvoiceTotal() As Boolean
            Dim _oldInvoiceTotal As Decimal

            'Als een Invoicetotaal wordt ingevuld dat niet gelijk is aan een factuurtotaal van alle regels, dan dit melden en toestaan
            If CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                Try
                    ' Skipped invoices and the validate, approve and workflow-view process types
                    ' never get the total prompt.
                    If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice).SkipInvoice AndAlso _processType <> ImportProcessType.ValidateZENNEDEXInvoice AndAlso _processType <> ImportProcessType.ApproveInvoice AndAlso _processType <> ImportProcessType.ShowWorkflowInvoice Then
                        _oldInvoiceTotal = _InvoiceTotal
                        ' A missing header total counts as 0.
                        If _oldInvoiceTotal <> If(CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal, 0) Then
                            ' The header total is written while UserIsEditing is False, and the
                            ' flag is set back to True straight after. Keep this order: logic that
                            ' checks the flag sees this write as not a user edit, and the invoice
                            ' still counts as being edited afterwards.
                            Dim result As MessageBoxResult = MessageBoxService.Show(String.Format("Het totaal van de regels incl. BTW ({0}) en het factuurtotaal ({1}) komen niet overeen,{2}wilt u doorgaan? Het ingevoerde factuurtotaal wordt dan gewijzigd naar {0}.", _InvoiceTotal.ToString("N2"), CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.GetValueOrDefault(0).ToString("N2"), vbCrLf), "Regeltotaal niet gelijk aan factuurtotaal", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
                            If result = MessageBoxResult.Yes Then
                                'Regeltotaal opnieuw toekennen aan factuurtotaal
                                CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
                                ' The header InvoiceTotal takes the line total, so after Yes both
                                ' totals are equal and navigation goes on.
                                CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal = _oldInvoiceTotal
                                CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
                                Return True
                            Else
                                Return False
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            ' This is reached when the user is not editing, when the check does not apply, when
            ' the totals match, or after an exception in the block above.
            Return True
        End Function

        ''' <summary>
        ''' Validatie die waarschuwt als het magazijnontvangsten scherm nog open staat. Deze moet worden gesloten, gewijzigde boekingen worden dan opgeslagen
        ''' </summary>
        ''' <returns>Volgende stap retourneren als window sluit</returns>
        Public Function IsWarehouseWindowClosed() As Boolean
            Dim MagazijnOntvangstenView As CreateNewMatchingScreen = Application.Current.Windows.OfType(Of CreateNewMatchingScreen).FirstOrDefault()
            If MagazijnOntvangstenView Is Nothing = False Then
                ' If the user answers No, the window stays open and navigation stops.
                If MessageBoxService.Show("Het Ontvangsten/leveringen matchen scherm staat nog open, wilt u deze sluiten?", "Ontvangsten/leveringen matchen scherm open", MessageBoxButton.YesNo, MessageBoxImage.Error, MessageBoxResult.Yes) = MessageBoxResult.Yes Then
                    Try
                        MagazijnOntvangstenView.Close()
                        Return True
                    Catch ex As InvalidOperationException
                        ' If Close throws InvalidOperationException, the window counts as still
                        ' open.
                        Return False
                    End Try
                End If
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Validatie om een factuur met volledige magazijnontvangst te synchroniseren, totaal van de verdeelregels van de factuur en tussenkening inkopen moet gelijk zijn
        ''' </summary>
        ''' <returns>True als synchronisatie door kan gaan, false als synchronisatie rechtgezet moet worden</returns>
        Public Function WarehouseTotalsAreEqual() As Boolean
            ' Only the MU type checks warehouse totals; every other type passes.
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                ' The check is also skipped when order matching is off, the invoice is skipped,
                ' during ZENNEDEX validation, or when the user is not editing.
                If KingConfiguration.EnableOrderMatching = False OrElse CType(InvoiceCollectionView.View.CurrentItem, Invoice).SkipInvoice OrElse _processType = Enums.ImportProcessType.ValidateZENNEDEXInvoice OrElse CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False Then
                    Return True
                End If
            Else
                Return True
            End If

            ' The check below reads as (MAGFAC without MAGTUS) or (MAGTUS without MAGFAC), because
            ' AndAlso binds tighter than OrElse. An invoice with neither type passes here and is
            ' compared below with a MAGFAC sum of 0.
            Try
                'Controle of er een factuurrekening (MAGFAC) en tussenrekening inkopen regel (MAGTUS) regels zijn
                If SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGFAC").Count >= 1 AndAlso SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGTUS").Count = 0 OrElse SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGTUS").Count >= 1 AndAlso SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGFAC").Count = 0 Then
                    'geen magazijnontvangst
                    MessageBoxService.Show(String.Format("Deze magazijnontvangst kan niet worden verwerkt, er is minimaal één factuur (MAGFAC){0}en één Tussenrekening inkopen (MAGTUS) regel vereist.", Environment.NewLine), "Magazijnontvangst totaal niet kloppend", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                    Return False
                End If

                'Totaal van de verdeelregels berekenen van de factuur met tussenrekening inkopen en prijsverschillen
                Dim vWarehouseTotal As Decimal = Me.SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGFAC").Sum(Function(x) If(Not x.VATIncluded, x.LineTotal, x.LineTotal - x.LineVATTotal)).GetValueOrDefault(0)

                'Als totalen niet gelijk zijn dan melding geven
                If Not WarehouseReceiptTotal = vWarehouseTotal Then
                    ' MAGFAC lines count net of VAT. For example, one line of 121 with VATIncluded
                    ' and LineVATTotal 21 gives 100. A WarehouseReceiptTotal of 95 then gives a
                    ' difference of 5, which becomes the LineTotal of the MAGGRP row.
                    Dim vDifference As Decimal = vWarehouseTotal - WarehouseReceiptTotal
                    Dim result As MessageBoxResult = MessageBoxService.Show(String.Format("Het totaal van de factuur verdeelregels van de magazijnontvangst (MAGFAC) en de{0}Tussenrekening inkopen (MAGTUS) + eventuele prijsverschillen (MAGGRP) komen niet overeen.{1}{2}Wilt u de boeking kloppend maken door een tussenregel t.w.v. het prijsverschil {3} toe te voegen?", Environment.NewLine, Environment.NewLine, Environment.NewLine, vDifference), "Magazijnontvangst totaal niet kloppend", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes)
                    If result = MessageBoxResult.Yes Then
                        'Check of er een prijsverschillen grootboekrekening is ingevuld
                        If KingConfigSingleton.Instance.PriceDiffLedgerNumber Is Nothing Then
                            MessageBoxService.Show(String.Format("Geen standaard prijsverschillen rekening ingevuld in de Magazijnontvangsten configuratie,{0}hierdoor kan geen prijsverschillenregel worden aangemaakt. Pas de configuratie aan.", Environment.NewLine), "Geen prijsverschillen rekening", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                            Return False
                        End If

                        'Prijsverschilregel toevoegen
                        'Haal Tussenrekening inkopen regel op, en haal daar een aantal prijsverschil eigenschappen uit
                        Dim vTussenInkoop As SplitInvoiceRow = Me.SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGTUS").FirstOrDefault

                        'Maak nieuwe verdeelregel
                        Dim vNewSplitRow As SplitInvoiceRow
                        ' Currency, reference and booking date are copied from the first MAGTUS
                        ' row, so the price-difference row can only be built when one exists.
                        If Not vTussenInkoop Is Nothing Then
                            vNewSplitRow = New SplitInvoiceRow With {
                                .DoNotPerformKingChecks = False,
                                .LineInvoiceReference = vTussenInkoop.LineInvoiceReference,
                                .LineKingVATCode = "NVT",
                                .LineLedgerNumber = KingConfigSingleton.Instance.PriceDiffLedgerNumber,
                                .LineCurrencyCode = vTussenInkoop.LineCurrencyCode,
                                .LineTotal = vDifference,
                                .LineType = "MAGGRP",
                                .LineVATTarriff = 0,
                                .LineVATTotal = 0,
                                .RowBookingDate = vTussenInkoop.RowBookingDate,
                                .RowDescription = "Prijsverschil",
                                .VATIncluded = False
                                }
                            ' The new row is tied to the current invoice, so it must be added
                            ' before any move to another invoice.
                            vNewSplitRow.ScannedInvoiceID = CType(Me.InvoiceCollectionView.View.CurrentItem, Invoice).ID
                            Me.SplitInvoiceCollection.Add(vNewSplitRow.CreateSplitInvoiceRow(vNewSplitRow))

                            ' This is called after the row is added, so it sees the new MAGGRP
                            ' row.
                            RecalculateInvoiceTotal()
                        End If

                    End If
                    ' This returns False even after a price-difference row is added, so navigation
                    ' stops and the user sees the new row first. If the answer is Yes but there is
                    ' no MAGTUS row, nothing is added and it still returns False.
                    Return False
                End If
            Catch ex As Exception
            End Try
            Return True
        End Function


        ''' <summary>
        ''' Controleer bij een factuurtotaal van €0.00 of hij verwerkt mag worden als nulfactuur
        ''' </summary>
        ''' <returns>True als proces verder mag gaan, false als proces moet worden gestopt</returns>
        Public Function ZeroValueInvoiceCheck() As Boolean
            Try
                Dim vSplitRowIsNotDefined As Boolean
                ' Skipped invoices and ZENNEDEX validation never get the zero-invoice prompt.
                If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice).SkipInvoice AndAlso _processType <> ImportProcessType.ValidateZENNEDEXInvoice Then
                    vSplitRowIsNotDefined = Not SplitInvoiceCollection.Any(Function(x) x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP")
                Else
                    vSplitRowIsNotDefined = False
                End If

                If vSplitRowIsNotDefined Then
                    'Alleen aan factuurbedrag vasthouden als er geen magazijnontvangstregels zijn
                    If _InvoiceTotal = CDec(0.0) Then
                        Dim result As MessageBoxResult = MessageBoxService.Show(String.Format("Het factuurtotaal is {0}, wilt u deze factuur verwerken als een nulfactuur?", _InvoiceTotal.ToString("N2")), "Verwerken als nulfactuur?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
                        If result = MessageBoxResult.No Then
                            Return False
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Naar volgende factuur (rij) gaan
        ''' </summary>
        Public Sub NextInvoiceCommand_Execute(ByVal arg As Object)
            If Logging.IsLoggingEnabled Then _logger.Info("NAVIGATE TO NEXT INVOICE")
            ' LoadingFinished stays False for the whole move and is set back to True at the end,
            ' whether or not the checks pass.
            LoadingFinished = False
            ' The three checks short-circuit in this order, so the open-window prompt only appears
            ' after both total checks pass.
            If Logging.IsLoggingEnabled Then _logger.Info("     Check if there is an invoicetotal difference with splitrows")
            'Als regeltotaal ongelijk is aan omschreven Factuurtotaal (header), dan kritiek fout serveren
            'Als toevoegen van alle regels tot problemen leidt, omdat regeltekeningen ontbreken ed., dan ook geen volgende factuur toestaan
            If SplitRowTotalIsEqualToInvoiceTotal() AndAlso WarehouseTotalsAreEqual() AndAlso IsWarehouseWindowClosed() Then

                'Eventueel aanpassingen opslaan
                'In workflow wordt än opgeslagen bij moveCurrentNext omdat er opgehaald kan worden tijdrens opslaan, Na opslaan, laden
                'Tijdens checken in WF en normaal GEEN savechanges aanroepen
                If Not _processType = ImportProcessType.ShowWorkflowInvoice Then
                    If Logging.IsLoggingEnabled Then
                        _logger.Info("     Save changes")
                        WriteInvoiceDataToLog(CType(InvoiceCollectionView.View.CurrentItem, Invoice))
                    End If
                    ' This always saves with True, while GoToInvoice passes the current
                    ' UserIsEditing.
                    SaveChanges(True)
                End If

                'Clear splitrows
                If Logging.IsLoggingEnabled Then _logger.Info("     Clear splitrows")
                ' The split rows belong to the invoice being left, so they are cleared before the
                ' move, and LoadInvoice fills them for the new one.
                SplitInvoiceCollection.Clear()

                If Logging.IsLoggingEnabled Then _logger.Info("     Move to next invoice")
                InvoiceCollectionView.View.MoveCurrentToNext()
                ' Moving past the last item leaves CurrentItem empty, so the view snaps back to
                ' the last item before the casts below.
                If (InvoiceCollectionView.View.IsCurrentAfterLast()) Then
                    InvoiceCollectionView.View.MoveCurrentToLast()
                End If

                'Als de opdracht gegeven is om een factuur af te stempelen, dan deze methode niet aanroepen (indien ProcessNewInvoice() gebeurde in CheckIfLastPage() )
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd And Not _processType = ImportProcessType.ImportUBLInvoice And Not _processType = ImportProcessType.ImportUBLSalesInvoice Then
                    ' New processing only runs for invoices still in Scanned status, and never for
                    ' UBL purchase or UBL sales imports.
                    ProcessNewInvoice(Me._processType)
                End If

                'Bij workflow weer opslaan en opnieuw ophalen. Namens klant gewijzigd waardes niet zien
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd And _processType = ImportProcessType.ImportUBLInvoice Then
                    ' For UBL purchase imports in Scanned status, the workflow change is signalled
                    ' and then saved with False.
                    ValueOfInterestToWorkflowChanged()
                    If Logging.IsLoggingEnabled Then _logger.Info("     Save changes")
                    SaveChanges(False)
                End If

                ' The flag is reset before loading, so the next invoice starts out not being
                ' edited.
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
                LoadInvoice(True)
            End If

            LoadingFinished = True
        End Sub

        ''' <summary>
        ''' Functie om naar een specifieke factuur te gaan, in ieder geval als de huidige valide is
        ''' </summary>
        ''' <param name="invoice">Factuur waarnaar gegaan moet worden</param>
        ''' <returns>True als het lukt om naar de factuur toe te gaan</returns>
        Public Function GoToInvoice(invoice As Invoice) As Boolean
            If Logging.IsLoggingEnabled Then _logger.Info(String.Format("GO TO INVOICE {0}", invoice.ID))
            If Logging.IsLoggingEnabled Then _logger.Info("     Check if there is an invoicetotal difference with splitrows")
            'Als regeltotaal ongelijk is aan omschreven Factuurtotaal (header), dan kritiek fout serveren
            'Als toevoegen van alle regels tot problemen leidt, omdat regeltekeningen ontbreken ed., dan ook geen volgende factuur toestaan
            If Not SplitRowTotalIsEqualToInvoiceTotal() OrElse Not WarehouseTotalsAreEqual() OrElse Not IsWarehouseWindowClosed() Then
                ' Nothing is saved or moved when a check fails; the caller gets False.
                Return False
            End If

            'Eventueel aanpassingen opslaan
            'In workflow wordt än opgeslagen bij moveCurrentNext omdat er opgehaald kan worden terwijl opslaan, Na opslaan, laden
            'Tijdens checken in WF en normaal GEEN savechanges aanroepen
            If Not _processType = ImportProcessType.ShowWorkflowInvoice Then
                If Logging.IsLoggingEnabled Then
                    _logger.Info("     Save changes")
                    WriteInvoiceDataToLog(CType(InvoiceCollectionView.View.CurrentItem, Invoice))
                End If
                SaveChanges(CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing)
            End If

            'Clear splitrows
            If Logging.IsLoggingEnabled Then _logger.Info("     Clear splitrows")
            SplitInvoiceCollection.Clear()

            If Logging.IsLoggingEnabled Then _logger.Info("     Move to selected invoice")
            ' The save above concerns the invoice being left; from here on CurrentItem is the
            ' chosen invoice.
            InvoiceCollectionView.View.MoveCurrentTo(invoice)

            'Als de opdracht gegeven is om een factuur af te stempelen, dan deze methode wel aanroepen (hoeft nu niet meer geweigerd te worden vanuit CheckIfLastPage() )
            If CType(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd And Not _processType = ImportProcessType.ImportUBLInvoice And Not _processType = ImportProcessType.ImportUBLSalesInvoice Then
                ProcessNewInvoice(Me._processType)

            End If

            'Bij workflow weer opslaan en opnieuw ophalen. Namens klant gewijzigd waardes niet zien
            'Wanneer het import proces van de factuur volledig is afgerond dan de simulate change opslaan, om evt. vervolgacties uit te kunnen voeren.
            If CType(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd And _processType = ImportProcessType.ImportUBLInvoice Then
                ValueOfInterestToWorkflowChanged()
                If Logging.IsLoggingEnabled Then _logger.Info("     Save changes")
                SaveChanges(False)
            End If

            ' The result of loading the chosen invoice is what the caller receives.
            Return LoadInvoice(True)
        End Function

        Public ReadOnly Property PreviousInvoiceCommand As Factuur2King20.Commands.DelegateCommand(Of Object)

        Public Function PreviousInvoiceCommand_CanExecute(ByVal arg As Object) As Boolean
            Try
                ' This is False on the first item and when there is no current item (-1). Any
                ' exception also gives False.
                If InvoiceCollectionView.View.CurrentPosition <> 0 And InvoiceCollectionView.View.CurrentPosition <> -1 Then

                    If _processType = ImportProcessType.ApproveInvoice OrElse _processType = ImportProcessType.ShowWorkflowInvoice Then
                        Return True
                    Else
                        Return True
                    End If
                Else
                    Return False
                End If
            Catch
                Return False
            End Try
        End Function

    End Class
End Namespace
