' Keeps the split lines and approval workflow of the current invoice in line with the user's
' edits, and writes the invoice, its split rows and its approval records away when the view is
' saved or left. Change events from SplitInvoiceCollection re-check booking years, project links
' and export readiness, and they mark rows dirty so that SaveChanges writes only those rows.
' SaveChanges runs in a fixed order: invoice, warehouse receipts, split rows, an optional
' re-export of an approver's edit, approval rows, then the approver's own decision. The
' UserIsEditing flags on the invoice and rows separate user edits from changes the code makes
' itself.
Imports System.IO
Imports DevExpress.Mvvm
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Workflow
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.King
Imports SELVINIA.Helpers
Imports DevExpress.Mvvm.POCO
Imports log4net

Namespace ViewModel
    Partial Public Class CheckInvoiceViewModel
        Inherits NavigationViewModelBase



        ''' <summary>
        ''' Re-runs the approver matching for the current invoice when a value used by the workflow
        ''' rules changes. It only acts for the MU type with workflow enabled, on an import or
        ''' workflow-edit process, and while the user is editing.
        ''' </summary>
        Public Sub ValueOfInterestToWorkflowChanged()
            If Logging.IsLoggingEnabled() Then _logger.Info("VALUES OF INTEREST TO APPROVAL CHANGED")

            If KingConfiguration IsNot Nothing Then
                If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso KingConfiguration.EnableWorkflow AndAlso (_processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.ImportUBLInvoice OrElse _processType = ImportProcessType.EditWorkflowInvoice) AndAlso CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                    Try
                        If CType(InvoiceCollectionView.View.CurrentItem, Invoice) IsNot Nothing Then
                            If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd AndAlso Not CType(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geexporteerd Then
                                ' Debounce: if the last check was 10:00:00.3 and it is now
                                ' 10:00:00.6, lastchecked is later than 10:00:00.1, so this call
                                ' is skipped.
                                If Not lastchecked > DateTime.Now.AddSeconds(-0.5) Then
                                    ' The flag is cleared during matching so that handlers testing
                                    ' it, such as the split row handler, do not treat the
                                    ' matching's own changes as user edits. Finally turns it back
                                    ' on even if matching throws.
                                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
                                    ' The existing ApproveInvoiceCollection is passed in and
                                    ' replaced by the result, so the matching can build on
                                    ' approvers already assigned.
                                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection = MatchApproversToInvoice.MatchApproversBasedOnWorkflowRules(CType(InvoiceCollectionView.View.CurrentItem, Invoice), False, KingConfiguration, SplitInvoiceCollection, MessageBoxService, KingConfigUserRight, CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        If Logging.IsErrorLoggingEnabled() Then _logger.Error("Error matching approvers to invoice", ex)
                    Finally
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
                        ' Set in Finally, so skipped or failed runs also restart the half-second
                        ' window.
                        lastchecked = DateTime.Now
                        SetBlockInKingValuesWhenApproveInvoiceCollectionChanged(False)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reacts to a property change on any split row. Booking year and invoice total are
        ''' refreshed for every change, whereas the project, export and dirty handling apply only to
        ''' user edits.
        ''' </summary>
        Private Sub splitInvoicecollection_ItemPropertyChanged(ByVal sender As Object, e As ItemPropertyChangedEventArgs) Handles SplitInvoiceCollection.ItemPropertyChanged
            ' The event's sender is the collection itself, so it is swapped for the row at the
            ' index that raised the change.
            sender = CType(sender, FullyObservableCollection(Of SplitInvoiceRow))(e.CollectionIndex)

            CheckBookingDateAllowed(CType(sender, SplitInvoiceRow), CType(InvoiceCollectionView.View.CurrentItem, Invoice))
            RecalculateInvoiceTotal()

            If CType(InvoiceCollectionView.View.CurrentItem, Invoice) IsNot Nothing Then
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                    If e.PropertyName = "ProjectConnected" Then
                        SetProjectLedgerNumber(CType(sender, SplitInvoiceRow), CType(InvoiceCollectionView.View.CurrentItem, Invoice))
                    End If

                    ' Any user edit to a row withdraws the invoice's ready-for-export state, both
                    ' on the invoice and in the view model property.
                    If CType(InvoiceCollectionView.View.CurrentItem, Invoice).isReadyForExport Then
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).isReadyForExport = False
                        InvoiceReadyForExport = False
                    End If

                    ' Only dirty rows are written in SaveChanges, so this mark is what makes the
                    ' edit persist.
                    CType(sender, SplitInvoiceRow).isDirty = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handles rows being added or removed. The project and warehouse rule is re-applied for
        ''' both, and only new rows get the booking-year check.
        ''' </summary>
        Private Sub SplitInvoiceCollection_CollectionChanged(ByVal sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles SplitInvoiceCollection.CollectionChanged
            CheckProjectShouldStayConnected()

            If Not e.NewItems Is Nothing Then
                For Each SplitRowAdded As SplitInvoiceRow In e.NewItems
                    CheckBookingDateAllowed(SplitRowAdded, CType(InvoiceCollectionView.View.CurrentItem, Invoice))
                Next
            End If

        End Sub

        Private Sub CheckProjectShouldStayConnected()
            If KingConfiguration.EnableProjectMutations Then
                ' Rows of type MAGFAC, MAGTUS or MAGGRP count as warehouse bookings. When project
                ' mutations are off, the flag keeps whatever value it already had.
                SplitRowsContainWarehouseBooking = SplitInvoiceCollection.Any(Function(x) (x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS") OrElse x.LineType = "MAGGRP")
            End If

            If SplitRowsContainWarehouseBooking Then
                ' When a warehouse booking is present, every row still marked ProjectConnected
                ' loses its project, subproject and tariff codes.
                For Each MatchWarehouseSplitRows In SplitInvoiceCollection.Where(Function(x) x.ProjectConnected)
                    ' clear out Project
                    MatchWarehouseSplitRows.ProjectCode = ""
                    MatchWarehouseSplitRows.SubProjectCode = ""
                    MatchWarehouseSplitRows.ProjectTariffCode = ""
                Next
            End If
        End Sub

        ''' <summary>
        ''' Flags a row whose booking date lies in a different year from the invoice booking date,
        ''' and clears the flag once the years match. Example: a row dated 2023-12-31 on an invoice
        ''' booked on 2024-01-05 gets the error.
        ''' </summary>
        Private Sub CheckBookingDateAllowed(ByRef row As SplitInvoiceRow, ByRef invoice As Invoice)
            If row.UserIsEditing Then
                ' With no invoice, the right side is Nothing, so the whole test is Nothing and is
                ' treated as false; the Else branch then removes the error.
                If Not row.RowBookingDate.Year = invoice?.InvoiceBookingDate.Year Then
                    row.AddError("RowBookingDate", "De factuurdatum en de boekdatum van de regel moeten in hetzelfde boekjaar zijn.", False)
                Else
                    row.RemoveError("RowBookingDate", "De factuurdatum en de boekdatum van de regel moeten in hetzelfde boekjaar zijn.")
                End If
            End If
        End Sub

        Private Sub SetProjectLedgerNumber(ByRef row As SplitInvoiceRow, ByRef invoice As Invoice)
            ' Connecting a project during a user edit forces the row onto the configured project
            ' cost ledger.
            If row.UserIsEditing AndAlso row.ProjectConnected Then row.LineLedgerNumber = KingConfiguration.ProjectCostLedgerNumber
        End Sub

        ''' <summary>
        ''' Persists the current invoice, then its split rows, then its workflow data, depending on
        ''' the process type. It always returns True; any failures are reported by message boxes and
        ''' logging.
        ''' </summary>
        Public Function SaveChanges(ByVal UserEdited As Boolean) As Boolean
            If Logging.IsLoggingEnabled() Then _logger.Info("SAVE INVOICE")

            Dim CurrentInvoice As Invoice = CType(InvoiceCollectionView.View.CurrentItem, Invoice)

            If CurrentInvoice IsNot Nothing Then
                ' From here on, change events on the invoice are no longer treated as user edits.
                CurrentInvoice.UserIsEditing = False

                ' Invoice and rows are written for every process type except ShowWorkflowInvoice.
                ' ApproveInvoice is included only when IsDalvotorCustomDevActive returns true.
                If (_processType <> ImportProcessType.ApproveInvoice OrElse CustomDevSingleton.Instance.IsDalvotorCustomDevActive()) AndAlso Not _processType = ImportProcessType.ShowWorkflowInvoice Then
                    If _processType <> ImportProcessType.ApproveInvoice AndAlso Not _processType = ImportProcessType.ShowWorkflowInvoice Then
                        ' Outside approval, a changed invoice moves to Bewerkt unless it is
                        ' already Geexporteerd or Gearchiveerd.
                        If CurrentInvoice.isDirty AndAlso Not CurrentInvoice.FactuurStatus = InvoiceStatus.Geexporteerd AndAlso Not CurrentInvoice.FactuurStatus = InvoiceStatus.Gearchiveerd Then
                            CurrentInvoice.FactuurStatus = InvoiceStatus.Bewerkt
                        End If
                    End If

                    Dim UpdatedInvoice As New Invoice
                    If Logging.IsLoggingEnabled() Then _logger.Info("     Update invoice")
                    Dim ApproverEdited As Boolean = False

                    ' In approval with the enterprise license and the custom development active,
                    ' the update is made under the approver's ID. It only runs when the approval
                    ' record has a non-zero ApproverID. The returned invoice reports whether the
                    ' approver changed anything.
                    If _processType = ImportProcessType.ApproveInvoice AndAlso SELVINIALicense.Instance.EnterpriseLicense AndAlso CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                        Dim InvoiceApproveRecord As WorkflowApproveInvoice = WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(CurrentInvoice.ApproveInvoiceID)
                        If InvoiceApproveRecord IsNot Nothing AndAlso InvoiceApproveRecord.ApproverID <> 0 Then
                            Dim EditedInvoice As Invoice = UpdatedInvoice.UpdateInvoice(CurrentInvoice, UserEdited, False, True, InvoiceApproveRecord.ApproverID)
                            If EditedInvoice?.ApproverEdited IsNot Nothing Then
                                ApproverEdited = EditedInvoice.ApproverEdited
                            End If
                        End If
                    Else
                        UpdatedInvoice.UpdateInvoice(CurrentInvoice, UserEdited, False, False, 0)
                    End If

                    If _processType <> ImportProcessType.ApproveInvoice AndAlso Not _processType = ImportProcessType.ShowWorkflowInvoice Then
                        ' When no warehouse line types remain on the invoice, any processed
                        ' warehouse receipts stored for this invoice ID are removed.
                        If Not SplitInvoiceCollection.Any(Function(x) (x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS") OrElse x.LineType = "MAGGRP") Then
                            ProcessedWarehouseReceipt.DeleteProcessedWarehouseReceiptByScannedInvoiceID(CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID)
                        End If
                    End If

                    If Logging.IsLoggingEnabled() Then _logger.Info("     Save splitrows")
                    For Each SplitRow As SplitInvoiceRow In SplitInvoiceCollection
                        SplitRow.UserIsEditing = False
                        ' Clean rows are skipped, so only rows touched by the user, or marked
                        ' dirty elsewhere, are written.
                        If SplitRow.isDirty Then
                            If _processType = ImportProcessType.ApproveInvoice AndAlso SELVINIALicense.Instance.EnterpriseLicense AndAlso CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                                Dim SplitRowApproveInvoice As WorkflowApproveInvoice = WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(CurrentInvoice.ApproveInvoiceID)
                                If SplitRowApproveInvoice IsNot Nothing Then
                                    If SplitRowApproveInvoice.ApproverID <> 0 Then
                                        Dim EditedSplitRow As SplitInvoiceRow = _SplitInvoiceRow.UpdateOrCreateSplitInvoice(SplitRow, True, SplitRowApproveInvoice.ApproverID)
                                        ' A row result can only set ApproverEdited when it is
                                        ' still false, so an earlier true is never reset.
                                        If Not ApproverEdited Then
                                            If EditedSplitRow?.ApproverEdited IsNot Nothing Then
                                                ApproverEdited = EditedSplitRow.ApproverEdited
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                _SplitInvoiceRow.UpdateOrCreateSplitInvoice(SplitRow, False, 0)
                            End If
                        End If
                    Next

                    ' When an approver changed data, the invoice is exported again as a new
                    ' journal post and the old post is deleted. The next steps depend on this
                    ' order.
                    If _processType = ImportProcessType.ApproveInvoice AndAlso SELVINIALicense.Instance.EnterpriseLicense AndAlso CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                        If ApproverEdited Then
                            SplashScreenService.ShowSplashScreen()
                            SplashScreenService.SetSplashScreenState("Wijzigingen bijwerken in King...")

                            ' Today's date in yyyy-MM-dd form is later used to find the journal
                            ' post that this export creates.
                            Dim CheckDate As String = DateTime.Today.ToString("yyyy-MM-dd")
                            Dim BookYears As List(Of KingBookingYear) = KingDatabase.GetBookYearList()

                            For Each BookYear As KingBookingYear In BookYears
                                ' Picks the first book year whose start and end dates include the
                                ' invoice booking date, both ends inclusive. If no year matches,
                                ' nothing is exported.
                                If CurrentInvoice.InvoiceBookingDate >= CDate(String.Format("#{0}#", BookYear.StartDate)) AndAlso Not CurrentInvoice.InvoiceBookingDate > CDate(String.Format("#{0}#", BookYear.EndDate)) Then
                                    Dim InvoiceCollection As New FullyObservableCollection(Of Invoice)
                                    CurrentInvoice.SplitCollection = SplitInvoiceCollection
                                    ' The item number is the trimmed part after the first slash of
                                    ' FAingelezen. For example, "A/1234 " gives "1234".
                                    CurrentInvoice.ItemNumber = CurrentInvoice.FAingelezen?.Split("/").Skip(1).FirstOrDefault()?.Trim()
                                    InvoiceCollection.Add(CurrentInvoice)

                                    ' The old reference is kept because FAingelezen is overwritten
                                    ' below, and the old post must still be found for deletion.
                                    Dim OldFAingelezen As String = CurrentInvoice.FAingelezen

                                    If ExportToKingService.CreateXML(BookYear.StartDate, BookYear.EndDate, KingConfiguration, InvoiceCollection, _processType, False, MessageBoxService) Then
                                        Dim KingJobsSucceeded As Boolean = ExportToKingService.StartKingJobs(KingConfiguration.LocatieKingjobexe, KingConfiguration.AdministratieCode, KingConfiguration.JournalJobNumber, BookYear.EndDate, MessageBoxService)

                                        If KingJobsSucceeded Then
                                            ' The jobs ran, but success is confirmed only if the
                                            ' new journal post can be found. An empty FAingelezen
                                            ' means it was not found.
                                            UpdatedInvoice = ExportToKingService.CheckIfJournaalpostExists(CurrentInvoice, KingConfiguration, CheckDate)

                                            If Not String.IsNullOrWhiteSpace(UpdatedInvoice.FAingelezen) Then
                                                CurrentInvoice.FAingelezen = UpdatedInvoice.FAingelezen
                                                CurrentInvoice.ItemNumber = UpdatedInvoice.FAingelezen?.Split("/")?(1)?.Trim()
                                                UpdatedInvoice.UpdateInvoice(CurrentInvoice, False, False, False, 0)

                                                SplashScreenService.SetSplashScreenState("Verwijderen oude journaalpost...")
                                                ' The old post is removed only after the new one has
                                                ' been stored on the invoice. A failed export
                                                ' therefore leaves the original post in place.
                                                ExportToKingService.DeleteOldInvoiceInKing(KingConfiguration, CurrentInvoice.ID, CurrentInvoice.ExternalInvoiceID, OldFAingelezen, CurrentInvoice.InvoiceDate, SplashScreenService, MessageBoxService, False)
                                            Else
                                                MessageBoxService.ShowMessage(String.Format("Het bijwerken van de journaalpost in King is mislukt, gewijzigde factuur niet gevonden in King.{0}{1}Neem contact op met de administratie.", Environment.NewLine, Environment.NewLine), "Maken wijzigingen mislukt", MessageButton.OK, MessageIcon.Error)
                                            End If
                                        Else
                                            ' When the jobs fail, the content of the configured
                                            ' job error log is added to the message. If the file
                                            ' cannot be read, a read-error note is shown instead.
                                            Dim KingErrors As String = ""
                                            Try
                                                Using Reader As StreamReader = File.OpenText(KingConfiguration.KingJobFoutlogJournaal)
                                                    KingErrors = vbCrLf & vbCrLf & Reader.ReadToEnd()
                                                End Using
                                            Catch ex As Exception
                                                If Logging.IsErrorLoggingEnabled() Then _logger.Error("Error reading feedback from King in file " & KingConfiguration.KingJobFoutlogJournaal, ex)
                                                KingErrors = vbCrLf & vbCrLf & "Fout bij uitlezen bestand " & KingConfiguration.KingJobFoutlogJournaal
                                            End Try

                                            SplashScreenService.HideSplashScreen()
                                            MessageBoxService.ShowMessage(String.Format("Het bijwerken van de journaalpost in King is mislukt met de volgende melding: {0}{1}Neem contact op met de administratie.", KingErrors, Environment.NewLine), "Maken wijzigingen mislukt", MessageButton.OK, MessageIcon.Error)
                                        End If
                                    End If

                                    ' Only one book year is processed, whether or not the export
                                    ' succeeded.
                                    Exit For
                                End If
                            Next

                            ' Also covers the case where no book year matched, because the splash
                            ' screen was shown before the loop.
                            SplashScreenService.HideSplashScreen()
                        End If
                    End If
                End If

                ' For workflow imports and edits, every approval row of the invoice is saved with
                ' a deadline of today plus WorkflowMaxDays. With 14 days, a save today sets a
                ' deadline two weeks from now.
                If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso (_processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.ImportUBLInvoice OrElse _processType = ImportProcessType.EditWorkflowInvoice) AndAlso KingConfiguration.EnableWorkflow Then
                    If Logging.IsLoggingEnabled() Then _logger.Info("     Save approve invoices")

                    Dim ApproveBefore As Date = DateTime.Today.AddDays(KingConfiguration.WorkflowMaxDays)

                    For Each ApproveInvoiceRow As WorkflowApproveInvoice In CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection
                        ApproveInvoiceRow.ApproveBeforeDate = ApproveBefore
                        ' Rows whose order or group order the user changed take the calculated
                        ' order, and MatchingRules is set to 1.
                        If ApproveInvoiceRow.UserEditedOrder OrElse ApproveInvoiceRow.UserEditedApproverGroupOrder Then
                            ApproveInvoiceRow.ApproveOrder = ApproveInvoiceRow.CalculatedApprovalOrder
                            ApproveInvoiceRow.MatchingRules = 1
                        End If
                        WorkflowService.CreateUpdateApproveInvoiceRow(ApproveInvoiceRow)
                    Next
                End If

                ' An approver's decision, comments and forwarding choice are stored on the
                ' approval record that is read fresh from storage.
                If _processType = ImportProcessType.ApproveInvoice Then
                    If Logging.IsLoggingEnabled() Then _logger.Info("     Save approval status and comments")

                    Dim ApproveInvoiceToSave As WorkflowApproveInvoice = WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(CurrentInvoice.ApproveInvoiceID)

                    If ApproveInvoiceToSave IsNot Nothing Then
                        ' Saving is refused if the record was archived after the approval list was
                        ' loaded.
                        If ApproveInvoiceToSave.Archived Then
                            If Logging.IsLoggingEnabled() Then _logger.Info("     Archived after loading, can't be changed")
                            MessageBoxService.ShowMessage(String.Format("Deze factuur is na het laden van de lijst met te fiatteren facturen verwijderd uit het fiatteringsproces{0}door de beheerder van de fiattering. De gemaakte aanpassingen zijn niet opgeslagen.", Environment.NewLine), "Verwijderd uit fiatteringsproces", MessageButton.OK, MessageIcon.Error)
                        Else
                            ApproveInvoiceToSave.ApprovalStatus = Me.ApprovalStatus
                            ApproveInvoiceToSave.Comments = ApproverComments
                            ApproveInvoiceToSave.LastUpdated = DateTime.Now
                            ApproveInvoiceToSave.ForwardToApproverID = ForwardToApproverID
                            ApproveInvoiceToSave.ApproverCommentForNextApprover = ApproverCommentForNextApprover

                            ' The forwarding lock is set before the update, so it is stored
                            ' together with the decision.
                            If InvoiceNeedToBeSentToApprover() Then ApproveInvoiceToSave.LockForwarding = True

                            If Logging.IsLoggingEnabled() Then _logger.Info("     Update approve invoice")
                            WorkflowApproveInvoice.UpdateApproveInvoice(ApproveInvoiceToSave, ApproveInvoiceToSave.LastUpdated)

                            If Logging.IsLoggingEnabled() Then _logger.Info("     Update approval comments in King post")
                            ' Runs after the record is updated, so the accounting post gets the
                            ' comments just saved.
                            WorkflowService.UpdateApprovalCommentsInKingPost(ApproveInvoiceToSave, KingConfiguration, MessageBoxService, SplashScreenService)

                            If InvoiceNeedToBeSentToApprover() Then
                                If Logging.IsLoggingEnabled() Then _logger.Info("     Forward invoice to another approver")
                                WorkflowService.SendInvoiceToApprover(ApproveInvoiceToSave.InvoiceID, ForwardToApproverID, ApproveInvoiceToSave.ApproverID, ApproverCommentForNextApprover, ApproveInvoiceToSave.ApproveOrder, ApproveInvoiceToSave.ApproverGroup, ApproveInvoiceToSave.ApproverGroupOrder)
                            End If
                        End If
                    End If
                End If
            End If

            If Logging.IsLoggingEnabled() Then _logger.Info("FINISHED SAVING INVOICE")

            Return True
        End Function

        ''' <summary>
        ''' True only when forwarding is allowed, a target approver is chosen and the status has
        ''' moved past Nieuw. For example, AllowForwarding true, ForwardToApproverID 5 and any
        ''' status other than Nieuw gives True.
        ''' </summary>
        Private Function InvoiceNeedToBeSentToApprover() As Boolean
            If AllowForwarding AndAlso ForwardToApproverID <> 0 AndAlso ApprovalStatus <> ApproveInvoiceStatus.Nieuw Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Saves as a user edit before leaving the view, except in the view-only
        ''' ShowWorkflowInvoice mode. It always returns True, so navigation is never blocked by the
        ''' result of the save.
        ''' </summary>
        Public Function PreNavigationAction() As Boolean
            If Not _processType = ImportProcessType.ShowWorkflowInvoice Then SaveChanges(True)
            Return True
        End Function


    End Class


End Namespace
