' Drives the invoice-check screen from loading to export: it starts thumbnail processing on load,
' saves and detaches handlers on unload, adds split rows, fills the creditor for the miscellaneous
' creditor option, and exports to King. The export command is enabled by
' ExportToKingCommand_CanExecute, which checks the current invoice and its split rows.
' ExportToKingCommand_Execute checks totals, saves, checks user rights and builds an export
' collection that depends on _processType. It then optionally checks the King webservice and
' passes the collection and settings through the ExportToKingConfig singleton before showing a
' KingFeedback view. The item-change handlers on InvoiceCollection and SplitInvoiceCollection are
' removed during export and added back on every path that stays on this screen.
Option Strict On

Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports Factuur2King20.Factuur2King2._0
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Helpers
Imports SELVINIA.Enums.Enums

Namespace ViewModel
    Partial Public Class CheckInvoiceViewModel
        Inherits NavigationViewModelBase


        ''' <summary>
        ''' Code executed when loading Checkinvoiceview 
        ''' </summary>

        Private Sub LoadedCommand_Execute()

            ' Thumbnail processing is re-enabled on each load; ExportToKingCommand_Execute sets
            ' the same flag to True, so a return to this screen must pass through here for
            ' thumbnails to be processed again.
            ThumbProcessing.Instance.StopProcessingThumbs = False

            GetInvoiceCollectionData()

            ' The splash screen is hidden whether or not loading was cancelled, and before any
            ' error box is shown.
            SplashScreenService.HideSplashScreen()
            If CancelLoad Then
                ' The error box appears only when both the text and the header are non-empty;
                ' otherwise a cancelled load goes back to the start screen without a message.
                If CancelLoadError <> "" AndAlso CancelLoadErrorHeader <> "" Then
                    Me.MessageBoxService.Show(CancelLoadError, CancelLoadErrorHeader, MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                End If
                ' The cast requires the application's main window to be a MainWindow; its
                ' navigation content is replaced by a new StartScreen, which leaves this view.
                CType(System.Windows.Application.Current.MainWindow, MainWindow).MainWindowViewNavigation.Content = New StartScreen
            End If
        End Sub

        Public ReadOnly Property UnloadedCommand() As ICommand
            Get

                ' The command is created on first access and the same instance is returned
                ' afterwards.
                If _UnloadedCommand Is Nothing Then
                    _UnloadedCommand = New DevExpress.Mvvm.DelegateCommand(AddressOf UnloadedCommand_Execute)
                End If
                Return _UnloadedCommand
            End Get
        End Property


        ''' <summary>
        ''' thumb bar unloaded 
        ''' </summary>
        Private Sub UnloadedCommand_Execute()

            ' Saving is skipped in the three workflow modes (show, approve, edit); every other
            ' process type saves on unload.
            If _processType <> ImportProcessType.ShowWorkflowInvoice AndAlso _processType <> ImportProcessType.ApproveInvoice _
            AndAlso _processType <> ImportProcessType.EditWorkflowInvoice Then
                ' mark files as not being used

                SaveChanges(True)
            End If

            ' The configuration reference is dropped and both item-change handlers are detached,
            ' so edits made after unload no longer reach this view model.
            KingConfiguration = Nothing
            RemoveHandler InvoiceCollection.ItemPropertyChanged, AddressOf Invoicecollection_ItemPropertyChanged
            RemoveHandler SplitInvoiceCollection.ItemPropertyChanged, AddressOf splitInvoicecollection_ItemPropertyChanged
        End Sub
        ''' <summary>
        ''' add a new split row, copy info from last row
        ''' </summary>
        Public Sub AddNewSplitRow()

            Try
                Dim lastSplitRow As SplitInvoiceRow
                lastSplitRow = SplitInvoiceCollection.Last
                ' The last row is replaced, not kept. It is removed first, so
                ' AddNewSplitInvoiceRow sees the collection without it. On an empty collection,
                ' Last throws and the Catch logs it, so no row is added and nothing is
                ' recalculated.
                SplitInvoiceCollection.Remove(lastSplitRow)
                ' The replacement row is built by AddNewSplitInvoiceRow from the current invoice
                ' and the collection as it is after the removal; the literal arguments are passed
                ' through unchanged.
                SplitInvoiceCollection.Add(_SplitInvoiceRow.AddNewSplitInvoiceRow(CType(InvoiceCollectionView.View.CurrentItem, Invoice), SplitInvoiceCollection, False, False, "FAC", Nothing, 0L, True, False))


                ' Totals are recalculated only after the collection has its new row, so they
                ' include it.
                RecalculateInvoiceTotal()

                ' Runs after the totals so that it sees the recalculated values.
                ValueOfInterestToWorkflowChanged()

            Catch e As Exception
                ' Any exception is swallowed after optional logging, so a failed add leaves the
                ' collection without the removed row only if Remove had already run.
                If Logging.IsErrorLoggingEnabled Then _logger.Error("AddNewSplitRow", e)
            End Try
        End Sub
        Public ReadOnly Property UseMiscCreditorCommand() As ICommand
            Get

                ' Lazily created like the other commands; it has no CanExecute, so it is always
                ' enabled.
                If _UseMiscCreditorCommand Is Nothing Then
                    _UseMiscCreditorCommand = New DevExpress.Mvvm.DelegateCommand(AddressOf UseMiscCreditorCommand_Execute)
                End If
                Return _UseMiscCreditorCommand
            End Get
        End Property

        ''' <summary>
        ''' Get creditor number from config and set for current invoice
        ''' 
        ''' </summary>
        Private Sub UseMiscCreditorCommand_Execute()


            ' Sales-invoice import takes its creditor from DefaultMiscCreditorSalesInvoice, while
            ' every other process type uses SetMiscCreditor.
            If _processType = ImportProcessType.ImportSalesInvoice Then
                ' When the relevant configured creditor is blank or whitespace, the current
                ' invoice's CreditorNumber is left as it was, whatever UseMiscCreditor says.
                If Not String.IsNullOrWhiteSpace(KingConfiguration.DefaultMiscCreditorSalesInvoice) Then
                    ' if misccreditor is checked get creditor number otherwise set to blank so user has to choose it
                    If (CType(InvoiceCollectionView.View.CurrentItem, Invoice).UseMiscCreditor) Then
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber = KingConfiguration.DefaultMiscCreditorSalesInvoice
                    Else
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber = ""
                    End If
                End If

            Else

                ' Same rule as the sales branch: the toggle fills in the configured creditor or
                ' clears the field, but only when a creditor is configured.
                If Not String.IsNullOrWhiteSpace(KingConfiguration.SetMiscCreditor) Then
                    ' if misccreditor is checked get creditor number otherwise set to blank so user has to choose it
                    If (CType(InvoiceCollectionView.View.CurrentItem, Invoice).UseMiscCreditor) Then
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber = KingConfiguration.SetMiscCreditor
                    Else
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber = ""
                    End If
                End If
            End If
        End Sub
        Public ReadOnly Property ExportToKingCommand() As ICommand
            Get

                If _ExportToKingCommand Is Nothing Then
                    ' The CanExecute delegate decides when the export button is enabled; see
                    ' ExportToKingCommand_CanExecute.
                    _ExportToKingCommand = New DevExpress.Mvvm.DelegateCommand(AddressOf ExportToKingCommand_Execute, AddressOf ExportToKingCommand_CanExecute)
                End If
                Return _ExportToKingCommand
            End Get
        End Property


        Private Sub ExportToKingCommand_Execute()
            ' Thumbnail processing is stopped for the export; LoadedCommand_Execute turns it back
            ' on.
            ThumbProcessing.Instance.StopProcessingThumbs = True
            If Logging.IsLoggingEnabled Then _logger.Info("  EXPORT INVOICES TO KING")

            ' only export files which are marked as export
            Dim _exportcollection As New FullyObservableCollection(Of Invoice)

            ' *** EXPORT ACTION *** '''''''''''''''''''''''''''

            If Not SplitRowTotalIsEqualToInvoiceTotal() Then
                ' Each of the three guard checks ends the export before anything is saved, any
                ' window is closed or any handler is removed.
                If Logging.IsLoggingEnabled Then _logger.Info("    Splitrow totals not same as invoicetotal")
                Exit Sub
            End If

            If Not WarehouseTotalsAreEqual() Then
                If Logging.IsLoggingEnabled Then _logger.Info("    Warehouse totals not the same")
                Exit Sub
            End If

            If Not IsWarehouseWindowClosed() Then
                If Logging.IsLoggingEnabled Then _logger.Info("    Warehouse matching window not closed")
                Exit Sub
            End If

            ' Changes are saved in every mode except showing a workflow invoice.
            If (_processType <> ImportProcessType.ShowWorkflowInvoice) Then
                If Logging.IsLoggingEnabled Then _logger.Info("    SAVE CHANGES")
                SaveChanges(True)
            End If


            If Not newSecondScreenWindow Is Nothing Then
                If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE SECOND WINDOW")
                ' An InvalidOperationException from closing the second window is ignored, so the
                ' export goes on.
                Try
                    newSecondScreenWindow.Close()
                Catch ex As InvalidOperationException

                End Try
            End If

            ' ************************************************************** 
            ' test of gebruiker export rechten heeft
            ' ************************************************************** 

            If KingConfigUserRight.SendToKing = True Then

                ' ************************************************************** 
                ' check if user only selected part of invoices to export
                ' by not clicking the last invoice in the collection
                ' we already checked if gereed voor export is checked for this invoice in the IsReadyForExport part below
                ' ************************************************************** 

                If InvoiceCollection.Where(Function(x) x.isReadyForExport).Count <> InvoiceCollection.Count Then

                    ' The prompt appears only when some invoice is not ready and the current item
                    ' is not the last one in the view. Example: with 5 invoices and 3 ready, a
                    ' current position of 2 (last index 4) prompts, while position 4 does not
                    ' prompt.
                    If InvoiceCollectionView.View.CurrentPosition <> InvoiceCollectionView.View.Cast(Of Invoice)().Count() - 1 Then
                        Dim result = MessageBoxService.Show($"De laatste factuur in de batch is nog niet bereikt, alleen de {InvoiceCollection.Where(Function(x) x.isReadyForExport And Not x.SkipInvoice).Count} facturen waarbij{vbCrLf}het vinkje 'gereed voor exporteren' is geplaatst zullen worden geëxporteerd.{vbCrLf}{vbCrLf}Wilt u verder gaan met exporteren?{vbCrLf}De overige facturen kunt u verwerken door opnieuw het factuurverwerkingproces te starten.", "Tussentijds exporteren van facturen?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes)
                        ' Any answer other than Yes stops here, before the handlers are removed,
                        ' so nothing needs to be restored.
                        If result <> MessageBoxResult.Yes Then
                            If Logging.IsLoggingEnabled Then _logger.Info("    User chose to stop export invoices")
                            Exit Sub
                        End If
                    End If
                End If

                If Logging.IsLoggingEnabled Then _logger.Info("    Remove handlers")
                ' The handlers are removed here and are added back on the paths below that
                ' stay on this screen.
                RemoveHandler InvoiceCollection.ItemPropertyChanged, AddressOf Invoicecollection_ItemPropertyChanged
                RemoveHandler SplitInvoiceCollection.ItemPropertyChanged, AddressOf splitInvoicecollection_ItemPropertyChanged

                ' Import and edit modes take invoices that are ready and not skipped. Approve mode
                ' takes approved, not-skipped invoices whether or not they are ready. ZENNEDEX mode
                ' hands over the whole InvoiceCollection instance itself. Any other mode leaves
                ' the collection empty and ends in the "no invoices" message.
                If _processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.ImportSalesInvoice _
                    OrElse _processType = ImportProcessType.ImportUBLInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice OrElse _processType = ImportProcessType.EditWorkflowInvoice Then
                    ' ToList takes a snapshot, and each matching invoice is added to the new
                    ' export collection.
                    If Logging.IsLoggingEnabled Then _logger.Info("    Create export collection")
                    For Each approved As Invoice In (From approved1 As Invoice In InvoiceCollection
                                                     Where Not approved1.SkipInvoice _
                                              AndAlso approved1.isReadyForExport
                                                     Select approved1).ToList

                        _exportcollection.Add(approved)


                    Next

                ElseIf _processType = ImportProcessType.ApproveInvoice Then
                    ' Readiness is not checked here, so an approved, not-skipped invoice is
                    ' exported even when its ready flag is off.
                    If Logging.IsLoggingEnabled Then _logger.Info("    Create approve collection")

                    For Each approved As Invoice In (From approved1 As Invoice In InvoiceCollection
                                                     Where Not approved1.SkipInvoice _
                                              AndAlso approved1.isApproved
                                                     Select approved1).ToList

                        _exportcollection.Add(approved)
                    Next
                ElseIf _processType = ImportProcessType.ValidateZENNEDEXInvoice Then
                    If Logging.IsLoggingEnabled Then _logger.Info("    Create ZENNEDEX collection")
                    ' This replaces the new collection with InvoiceCollection itself, so skipped
                    ' and not-ready invoices are included and the two names refer to one instance
                    ' from here on.
                    _exportcollection = InvoiceCollection
                End If

                ' An empty collection (no matches, or a process type handled by none of the
                ' branches above) takes the warning path.
                If _exportcollection.Count > 0 Then

                    ' release files which are not going to be exported
                    Try
                        Dim selviniaConfig As SELVINIAVersion = SELVINIAVersion.Instance
                        ' Releasing in-use status happens only for the MU installation type.
                        If selviniaConfig.Type = SELVINIAType.MU Then

                            If Logging.IsLoggingEnabled Then _logger.Info("  RELEASE INVOICES NOT BEING EXPORTED")
                            ' The release filter is "skipped or not ready", taken from the full
                            ' InvoiceCollection; each matching invoice gets
                            ' UpdateInvoiceInUseStatus(ID, False, 0L).
                            For Each invoiceDetails In From skipInvoiceDetails In InvoiceCollection
                                                       Where skipInvoiceDetails.SkipInvoice OrElse Not skipInvoiceDetails.isReadyForExport

                                Invoice.UpdateInvoiceInUseStatus(invoiceDetails.ID, False, 0L)

                            Next
                        End If
                    Catch ex As Exception
                        ' A failure while releasing is logged and does not stop the export.
                        If Logging.IsErrorLoggingEnabled Then _logger.Error("ExportToKingCommand_Execute", ex)
                    End Try

                    If Logging.IsLoggingEnabled Then _logger.Info("    Create objects for Kingfeedback screen")
                    ' A False result keeps the user on this screen, and the handlers are added
                    ' back in the Else branch.
                    If CheckWebserviceAvailable(_exportcollection) Then
                        ' show final overview of process results
                        If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE NEW ADOBE READER INSTANCES")
                        SELVINIA.Helpers.CleanUp.ReleaseFromAdobe()

                        ' These four values are written to the shared ExportToKingConfig singleton
                        ' before the feedback view is created below.
                        ExportToKingConfig.Instance.InvoiceCollection = _exportcollection
                        ExportToKingConfig.Instance.KingConfiguration = KingConfiguration
                        ExportToKingConfig.Instance.ImportProcessType = _processType
                        ExportToKingConfig.Instance.UserConfigRights = KingConfigUserRight

                        If Logging.IsLoggingEnabled Then _logger.Info("  LOAD KINGFEEDBACK SCREEN")
                        ' Edit-workflow mode shows the feedback in the first open WorkflowInvoice
                        ' window. If no such window exists, no navigation happens and the handlers
                        ' stay removed.
                        If _processType = ImportProcessType.EditWorkflowInvoice Then

                            Dim workflowInvoiceWindow As WorkflowInvoice = System.Windows.Application.Current.Windows.OfType(Of WorkflowInvoice).FirstOrDefault
                            If Not workflowInvoiceWindow Is Nothing Then
                                workflowInvoiceWindow.Content = New KingFeedback
                            End If
                        Else
                            CType(System.Windows.Application.Current.MainWindow, MainWindow).MainWindowViewNavigation.Content = New KingFeedback
                        End If
                    Else
                        ' The webservice check was declined, so the screen stays and needs its
                        ' item-change handlers again.
                        AddHandler InvoiceCollection.ItemPropertyChanged, AddressOf Invoicecollection_ItemPropertyChanged
                        AddHandler SplitInvoiceCollection.ItemPropertyChanged, AddressOf splitInvoicecollection_ItemPropertyChanged
                    End If


                Else
                    If Logging.IsLoggingEnabled Then _logger.Info("    No invoices to export")
                    ' The handlers are restored before the warning, because the user stays on this
                    ' screen.
                    AddHandler InvoiceCollection.ItemPropertyChanged, AddressOf Invoicecollection_ItemPropertyChanged
                    AddHandler SplitInvoiceCollection.ItemPropertyChanged, AddressOf splitInvoicecollection_ItemPropertyChanged
                    SplashScreenService.HideSplashScreen()
                    Me.MessageBoxService.Show($"Er zijn geen facturen om te exporteren,{vbCrLf}controleer dat de gewenste facturen niet als overslaan zijn gemarkeerd.", "Geen facturen om te exporteren", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK)
                End If
            Else
                ' Users without the SendToKing right get a warning; handlers were never removed on
                ' this path.
                If Logging.IsLoggingEnabled Then _logger.Info("    User " & KingConfigUserRight.UserName & " does not have rights to export")
                SplashScreenService.HideSplashScreen()
                Me.MessageBoxService.Show($"U beschikt niet over de rechten om facturen te exporteren,{vbCrLf}neem contact op met de beheerder van Factuur2King.", "Geen rechten om facturen te exporteren", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK)
            End If
        End Sub

        ''' <summary>
        ''' Returns False only when all of these hold: the installation type is MU, invoice blocking
        ''' is allowed, at least one invoice has BlockInKing set, the webservice check returns a
        ''' non-empty message, and the user does not answer Yes. Every other case returns True.
        ''' </summary>
        Private Function CheckWebserviceAvailable(_exportcollection As FullyObservableCollection(Of Invoice)) As Boolean


            If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then

                ' controleer of de webservice beschikbaar is als er facturen in de batch zitten die geblokkeerd moeten worden
                If ConfigValidation.Instance.AllowBlockInvoices = True Then
                    If _exportcollection.Where(Function(x) x.BlockInKing = True).Count > 0 Then

                        ' The webservice settings are filled with the test password as access
                        ' code, plus the webservice location and administration code from the
                        ' configuration.
                        Dim wsSettings As New WebserviceSettings With
                                                 {
                                                 .AccessCode = KingConfiguration.PasswordTest,
                                                 .KingWebserviceLocation = KingConfiguration.KingWebserviceLocation,
                                                 .AdministratieCode = KingConfiguration.AdministratieCode}

                        ' A non-empty returned string is treated as the webservice being
                        ' unavailable; an empty or whitespace result counts as available.
                        Dim kingWebserviceIsAvailable As String = KingConfiguration.WebService.IsWebServiceValid(wsSettings, KingConfiguration.PasswordOsp, KingConfiguration.PasswordRemoveInvoice, KingConfiguration.EnableWorkflow.Value)
                        If Not String.IsNullOrWhiteSpace(kingWebserviceIsAvailable) Then
                            SplashScreenService.HideSplashScreen()
                            ' The dialog defaults to No, so confirming without a choice declines
                            ' the export.
                            Dim exportToKing = Me.MessageBoxService.Show($"Er kan geen contact worden gemaakt met de King Webservice. Hierdoor kunnen{Environment.NewLine}facturen niet worden geblokkeerd in King.{Environment.NewLine}{Environment.NewLine}Controleer dat de optie Webservices is geactiveerd voor de administratie ""{KingConfiguration.AdministratieCode}"" {Environment.NewLine}en dat de benodigde Windows register instellingen zijn gemaakt op de King server.{Environment.NewLine}{Environment.NewLine}Wilt u toch deze facturen exporteren ondanks dat ze niet worden geblokkeerd in King?", "King Webservice niet gevonden", MessageBoxButton.YesNo, MessageBoxImage.Error, MessageBoxResult.No)
                            If exportToKing = MessageBoxResult.Yes Then
                                Return True
                            Else
                                Return False
                            End If


                        End If
                    End If
                End If
            End If
            Return True

        End Function
        ''' <summary>
        ''' Returns False in design mode, on any exception, and on every path that does not reach an
        ''' explicit True or a validity result.
        ''' </summary>
        Private Function ExportToKingCommand_CanExecute() As Boolean

            If Not Me.IsInDesignMode Then
                Try
                    ' Position -1 means the view has no current invoice.
                    If InvoiceCollectionView.View.CurrentPosition = -1 Then
                        Return False
                    End If


                    ' The current invoice must itself be marked ready before anything else is
                    ' checked.
                    If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice).isReadyForExport Then
                        Return False
                    End If

                    ' can invoice be exported ??

                    ' ***** if the current invoice has splitrows then
                    ' ***** split row info must be valid
                    ' ***** if no splitrows then invoice must be valid
                    ' if current invoice can be exported then every invoice before can only be exported
                    ' if it is approve/declined AND ready for export'
                    If _processType <> ImportProcessType.ValidateZENNEDEXInvoice Then


                        ' Because the current invoice is ready, this count is zero only if it is
                        ' skipped and no other invoice is both ready and not skipped. In that case
                        ' control falls through to the final Return False.
                        If InvoiceCollection.Where(Function(x) x.isReadyForExport AndAlso Not x.SkipInvoice).Count > 0 Then

                            ' With split rows, the current invoice must pass the split-cost check
                            ' and so must every row; one invalid row disables export.
                            If SplitInvoiceCollection.Count > 0 Then
                                ' *** splitted invoice
                                ' invoice must be valid
                                If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice).isInvoiceValidForSplitCost Then
                                    Return False
                                End If

                                ' all split rows must be valid
                                For Each invoiceSplitRow As SplitInvoiceRow In SplitInvoiceCollection
                                    If Not invoiceSplitRow.isInvoiceValidForSplitCost Then
                                        Return False
                                    End If

                                Next

                            Else
                                ' *** not splitted
                                Return CType(InvoiceCollectionView.View.CurrentItem, Invoice).isInvoiceValid
                            End If


                            ' Reached only after every split row passed.
                            Return True
                        End If
                    Else
                        ' In ZENNEDEX mode, export is possible only while the last invoice in the view
                        ' is current.
                        If (InvoiceCollectionView.View.CurrentPosition = InvoiceCollectionView.View.Cast(Of Invoice)().Count() - 1) Then

                            If SplitInvoiceCollection.Count > 0 Then

                                ' *** splitted invoice
                                ' invoice must be valid
                                If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice).isInvoiceValidForSplitCost Then
                                    Return False
                                End If

                                ' all split rows must be valid
                                For Each invoiceSplitRow As SplitInvoiceRow In SplitInvoiceCollection
                                    If Not invoiceSplitRow.isInvoiceValidForSplitCost Then
                                        Return False
                                    End If

                                Next

                            Else
                                ' *** not splitted
                                Return CType(InvoiceCollectionView.View.CurrentItem, Invoice).isInvoiceValid
                            End If

                            ' Reached only after every split row passed in ZENNEDEX mode.
                            Return True
                        Else
                            Return False
                        End If
                    End If

                Catch ex As Exception

                End Try

            End If
            ' Catches the design-mode case, swallowed exceptions and the fall-through from the
            ' non-ZENNEDEX branch.
            Return False
        End Function

        Public ReadOnly Property StopEditCommand() As ICommand
            Get

                If _StopEditCommand Is Nothing Then
                    _StopEditCommand = New DevExpress.Mvvm.DelegateCommand(AddressOf StopEditCommand_Execute)
                End If
                Return _StopEditCommand
            End Get
        End Property


        Private Sub StopEditCommand_Execute()
            ' Delegates entirely to CleanUp with the flags True and False.
            CleanUp(True, False)
        End Sub

    End Class

End Namespace
