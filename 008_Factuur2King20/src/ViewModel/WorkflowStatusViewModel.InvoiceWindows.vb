' Opens workflow invoices in separate windows, lets a user edit an invoice that is awaiting
' approval by saving a copy of it, and switches the main window between tile screens. Shared state
' goes through singletons. ExportToKingConfig.Instance and ProcessType.Instance are filled with
' the configuration, user rights, process type and invoice collection before a WorkflowInvoice or
' ApproveInvoice window is created and shown. LoadWorkflow.Instance carries the configuration list
' and the selected configuration across navigation, and LoadWorkflowInvoices reads them back. The
' Closed handlers assign SelectedConfiguration to itself so that its setter runs again when a
' window closes.
Imports System.Data
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Threading
Imports DevExpress.Mvvm
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.MatchWarehouse
Imports log4net
Imports SELVINIA.Helpers
Imports DevExpress.Docs
Imports Factuur2King20.Factuur2King2._0

Namespace ViewModel
    Partial Public Class WorkflowStatusViewModel
        Inherits NavigationViewModelBase

        ''' <summary>
        ''' arg is assigned straight to an Invoice, so it must be an Invoice. Users who manage the
        ''' workflow, or who are in a configuration where ApproverEditing is False, get the full
        ''' WorkflowInvoice window. All other users get the ApproveInvoice window. The splash screen
        ''' shown here is hidden by this method only on the refusal path.
        ''' </summary>
        Private Sub ShowWorkflowInvoiceCommand_Execute(arg As Object)
            Dim invoice As Invoice = arg
            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Laden factuur...")
            ' GetUserConfigRights returns an empty rights object when no configuration is
            ' selected, so ConfigRight.ManageWorkflow is read from that object instead of failing.
            Dim ConfigRight As KingConfigUserRight = Me.GetUserConfigRights()
            Dim workflowInvoiceCollection As New FullyObservableCollection(Of Invoice)

            ' These singleton values are set before the branch, so both windows start from the
            ' same configuration, rights and invoice ID.
            ExportToKingConfig.Instance.KingConfiguration = Me.SelectedConfiguration
            ExportToKingConfig.Instance.UserConfigRights = ConfigRight
            ExportToKingConfig.Instance.ShowInvoiceID = invoice.ID
            ' PortalApprovement is True only when the enterprise license and the
            ' custom-development flag are both on. It is passed to the to-approve queries below.
            Dim PortalApprovement As Boolean = False
            If SELVINIALicense.Instance.EnterpriseLicense Then
                If CustomDevSingleton.Instance.IsDalvotorCustomDevActive Then
                    PortalApprovement = True
                End If

            End If

            If ExportToKingConfig.Instance.ApproverEditing = False OrElse ConfigRight.ManageWorkflow = True Then ' Als de gebruiker de fiatteur is, dan toont hij alleen de factuur, dan kan jij de factuur bewerken en fiatteren
                ProcessType.Instance.ImportProcessType = ImportProcessType.ShowWorkflowInvoice
                ExportToKingConfig.Instance.ImportProcessType = ImportProcessType.ShowWorkflowInvoice
                ' The match is on ID alone. A match loads just that invoice. Without a match, the
                ' collection holds every to-approve invoice of the selected configuration.
                If Me.AllInvoicesCollection.Where(Function(x) invoice.ID = x.ID).FirstOrDefault IsNot Nothing Then
                    Dim LInvoice1 = WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigIDAllFieldsByInvoiceID(invoice.ID, False)
                    ' A processed invoice (one in AllInvoicesCollection) is loaded on its own by ID,
                    ' and its status name is set to "Verwerkt" in memory only; nothing here saves
                    ' that change.
                    LInvoice1.FirstOrDefault.ApprovalStatus = "Verwerkt" 'Fiatteermodule, statusnaam verwerkt zetten zodat er geen fiatteurs meer kunnen fiatteren.
                    workflowInvoiceCollection.Add(LInvoice1.FirstOrDefault)
                Else
                    ' The configuration ID is converted with CInt, and the results are added in
                    ' ascending ID order.
                    For Each LInvoice In WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigIDAllFields(CInt(Me.SelectedConfiguration.ID), PortalApprovement).OrderBy(Function(x) x.ID)
                        workflowInvoiceCollection.Add(LInvoice)
                    Next
                End If

                ' The collection is stored on the singleton before the window is constructed.
                ExportToKingConfig.Instance.InvoiceCollection = workflowInvoiceCollection
                Dim newwindow As New WorkflowInvoice
                newwindow.Show()
            Else
                'ApproveInvoiceCollection vanuit 
                'Export to king dll vullen
                ProcessType.Instance.ImportProcessType = ImportProcessType.ApproveInvoice
                ExportToKingConfig.Instance.ImportProcessType = ImportProcessType.ApproveInvoice
                ' This query looks up the invoice's approval rows for the logged-in user, keeping
                ' only those where the previous approver has approved. An empty list means
                ' approvers earlier in the order have not approved yet, and the user gets the
                ' error message instead of a window.
                Dim curApprovement As List(Of Invoice) = WorkflowApproveInvoice.GetApproveInvoiceByInvoiceIDAndUserIDWherePreviousUserApprovedIt(invoice.ID, LoggedInUser.Instance.UserID, PortalApprovement)
                If curApprovement.Count > 0 Then

                    For Each LInvoice In curApprovement
                        workflowInvoiceCollection.Add(LInvoice)
                    Next

                    ExportToKingConfig.Instance.InvoiceCollection = workflowInvoiceCollection
                    Dim newwindow As New ApproveInvoice
                    ' When the approval window closes, ApproveInvoiceClosed refreshes the
                    ' configuration and keeps the current row selected.
                    AddHandler newwindow.Closed, AddressOf Me.ApproveInvoiceClosed
                    newwindow.Show()

                Else
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.ShowMessage("Deze factuur kan niet worden gefiatteerd, deze moet eerst door de fiatteur(s) lager in de volgorde worden gefiatteerd", "Factuur kan nog niet worden gefiatteerd", MessageButton.OK, MessageIcon.Error)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Assigning SelectedConfiguration to itself runs its setter again. SelectedItem is saved
        ''' before that assignment and written back after it, so whatever the setter does to
        ''' SelectedItem, the user's selection is restored.
        ''' </summary>
        Private Sub ApproveInvoiceClosed(sender As Object, e As EventArgs)
            Dim selectedinvoice As Invoice = Me.SelectedItem
            Me.SelectedConfiguration = Me.SelectedConfiguration
            Me.SelectedItem = selectedinvoice
        End Sub

        ''' <summary>
        ''' Looks up the rights of the logged-in user for the selected configuration. With no
        ''' configuration selected, it returns a new, unfilled KingConfigUserRight instead of
        ''' Nothing.
        ''' </summary>
        Private Function GetUserConfigRights() As KingConfigUserRight
            Dim ConfigurationRights As New KingConfigUserRight
            If Not Me.SelectedConfiguration Is Nothing Then
                Return ConfigurationRights.GetConfigUserRightsByID(LoggedInUser.Instance.UserID, CInt(Me.SelectedConfiguration.ID))
            Else
                Return ConfigurationRights
            End If

        End Function

        ''' <summary>
        ''' Closes the shared ODBC connection only if it exists and is open, then replaces the
        ''' navigation content with a new StartScreen. Application.Current.MainWindow must be a
        ''' MainWindow, or the CType cast throws.
        ''' </summary>
        Public Sub BackToMainTileCommand_Execute(arg As Object)
            If Not ODBCSingleton.Instance.KingODBCConnection Is Nothing Then
                If ODBCSingleton.Instance.KingODBCConnection.State = System.Data.ConnectionState.Open Then
                    ODBCSingleton.Instance.KingODBCConnection.Close()
                End If

            End If
            Dim win = CType(System.Windows.Application.Current.MainWindow, MainWindow)
            win.MainWindowViewNavigation.Content = New StartScreen
        End Sub

        ''' <summary>
        ''' Follows the same pattern as the start tile, but first copies the configuration list and
        ''' selection into LoadWorkflow.Instance. LoadWorkflowInvoices reads those two values back
        ''' when the workflow screen loads.
        ''' </summary>
        Public Sub WorkflowMainTileCommand_Execute(arg As Object)
            If Not ODBCSingleton.Instance.KingODBCConnection Is Nothing Then
                If ODBCSingleton.Instance.KingODBCConnection.State = System.Data.ConnectionState.Open Then
                    ODBCSingleton.Instance.KingODBCConnection.Close()
                End If

            End If
            LoadWorkflow.Instance.admincollection = Me.KingConfigCollection
            LoadWorkflow.Instance.selectedadmin = Me.SelectedConfiguration
            Dim win = CType(System.Windows.Application.Current.MainWindow, MainWindow)
            win.MainWindowViewNavigation.Content = New WorkflowStatus
        End Sub

        ''' <summary>
        ''' Stores the same LoadWorkflow state as the workflow tile, then shows a new WorkflowRules
        ''' view in the main window.
        ''' </summary>
        Public Sub WorkflowRulesTileCommand_Execute(arg As Object)
            If Not ODBCSingleton.Instance.KingODBCConnection Is Nothing Then
                If ODBCSingleton.Instance.KingODBCConnection.State = System.Data.ConnectionState.Open Then
                    ODBCSingleton.Instance.KingODBCConnection.Close()
                End If

            End If
            LoadWorkflow.Instance.admincollection = Me.KingConfigCollection
            LoadWorkflow.Instance.selectedadmin = Me.SelectedConfiguration
            Dim win = CType(System.Windows.Application.Current.MainWindow, MainWindow)
            win.MainWindowViewNavigation.Content = New WorkflowRules
        End Sub

        Public Sub WorkflowApproversTileCommand_Execute(arg As Object)


        End Sub

        ''' <summary>
        ''' Editing requires WebserviceVersion "V2" and a Yes to the confirmation, which defaults to
        ''' No. Both early exits skip the HideSplashScreen call at the end, but no splash screen has
        ''' been shown by then.
        ''' </summary>
        Public Sub EditApprovalInvoice(invoice As Invoice)

            If Not SelectedConfiguration.WebserviceVersion = "V2" Then
                MessageBoxService.Show(String.Format("Het bewerken van een te fiatteren factuur is alleen mogelijk als King{0}Webservices 2.0 is ingesteld en actief is.{1}{2}Controleer de configuratie van deze administratie en de instellingen in King.", Environment.NewLine, Environment.NewLine, Environment.NewLine), "Te fiatteren factuur bewerken niet mogelijk", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                Exit Sub
            Else
                Dim res As MessageBoxResult = MessageBoxService.Show(String.Format("Weet u zeker dat u deze te fiatteren factuur wilt bewerken?{0}De oude journaalpost zal na het opnieuw exporteren worden verwijderd uit de{0}boekingsgang in King en opnieuw worden aangemaakt met de wijzigingen.", vbCrLf), "Te fiatteren factuur bewerken?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)

                If res = MessageBoxResult.Yes Then
                    ' invoice?.ID only keeps the log line from failing. EditWorkflowInvoice reads
                    ' invoice.ID without a null check.
                    If Logging.IsLoggingEnabled Then _logger.Info("     EDIT APPROVAL INVOICE ID " & invoice?.ID)

                    Try
                        ' Only the first open WorkflowInvoice window is found. If one exists, it
                        ' is closed and the method returns without editing, so the user has to
                        ' start the edit again.
                        Dim workflowInvoiceWindow = System.Windows.Application.Current.Windows.OfType(Of WorkflowInvoice).FirstOrDefault

                        If Not workflowInvoiceWindow Is Nothing Then
                            If Logging.IsLoggingEnabled Then _logger.Info("     Edit window is still open, closing first")
                            ' A WPF window must be closed on its own dispatcher thread. Invoke
                            ' blocks until the close has run there.
                            If workflowInvoiceWindow.Dispatcher.CheckAccess() Then
                                workflowInvoiceWindow.Close()
                            Else
                                workflowInvoiceWindow.Dispatcher.Invoke(DispatcherPriority.Normal, New ThreadStart(Sub()
                                                                                                                      workflowInvoiceWindow.Close()
                                                                                                                  End Sub))

                            End If


                            If Logging.IsLoggingEnabled Then _logger.Info("     Invoice list should refresh first")
                            Exit Sub

                        End If

                    Catch ex As Exception


                    End Try

                    SplashScreenService.ShowSplashScreen()

                    SplashScreenService.SetSplashScreenState("Laden factuur...")

                    ' EditWorkflowInvoice shows its window with Show, which does not block. The
                    ' splash screen is therefore hidden right after the window opens.
                    EditWorkflowInvoice(invoice)

                End If

            End If

            SplashScreenService.HideSplashScreen()
        End Sub

        ''' <summary>
        ''' Builds an editable copy of the invoice. The ID returned by SaveInvoice is used as the
        ''' copy's ID for every split row, approval row and status row added below. A returned ID of
        ''' 0 stops the method with nothing more written. When there is no SELVINIA admin ID, the
        ''' rows are copied but no window opens.
        ''' </summary>
        Private Sub EditWorkflowInvoice(invoice As Invoice)
            Dim newInvoice As New Invoice


            If Logging.IsLoggingEnabled Then _logger.Info("     Load invoice from database as new copy")
            ' Reads the invoice again from the database by ID, so it depends only on invoice.ID.
            Dim copiedinvoice = newInvoice.GetInvoiceByID(invoice.ID)
            copiedinvoice.FactuurStatus = InvoiceStatus.TijdelijkeFactuur
            If Logging.IsLoggingEnabled Then _logger.Info("     Fill in current itemnumber, so we can replace it in the King db")
            ' FAingelezen is cleared only on the copy. ItemNumber is derived from the original
            ' invoice's FAingelezen, so this order does not affect it.
            copiedinvoice.FAingelezen = Nothing
            ' Takes the trimmed text after the first "/". For example, "A / 42" gives "42". When
            ' FAingelezen is Nothing or holds no "/", ItemNumber stays Nothing.
            copiedinvoice.ItemNumber = invoice.FAingelezen?.Split("/").Skip(1).FirstOrDefault()?.Trim


            If Logging.IsLoggingEnabled Then _logger.Info("     Save copy to database")
            Dim CopiedInvoiceID = newInvoice.SaveInvoice(copiedinvoice)

            If CopiedInvoiceID <> 0 Then
                If Logging.IsLoggingEnabled Then _logger.Info("     Copy splitrows if they're there")
                Dim copiedsplitrow As New SplitInvoiceRow
                ' Each split row of the original is rebuilt field by field on a new
                ' SplitInvoiceRow that points at the copy. No ID is carried over, UserIsEditing is
                ' False, and King checks are switched off for the save.
                For Each splitrow In copiedsplitrow.GetSplitInvoicesByInvoiceID(invoice.ID, False, False, True)
                    Dim splitrowcopy As New SplitInvoiceRow

                    splitrowcopy.UserIsEditing = False
                    splitrowcopy.ScannedInvoiceID = CopiedInvoiceID
                    splitrowcopy.DoNotPerformKingChecks = True
                    splitrowcopy.ExtraLineLedgerNumber = splitrow.ExtraLineLedgerNumber
                    splitrowcopy.LineCurrencyCode = splitrow.LineCurrencyCode
                    splitrowcopy.LineInvoiceReference = splitrow.LineInvoiceReference
                    splitrowcopy.LineKingVATCode = splitrow.LineKingVATCode
                    splitrowcopy.LineLedgerNumber = splitrow.LineLedgerNumber
                    splitrowcopy.LineTotal = splitrow.LineTotal
                    splitrowcopy.LineType = splitrow.LineType
                    splitrowcopy.LineVATTarriff = splitrow.LineVATTarriff
                    splitrowcopy.LineVATTotal = splitrow.LineVATTotal
                    splitrowcopy.RememberForThisCreditor = splitrow.RememberForThisCreditor
                    splitrowcopy.RowBookingDate = splitrow.RowBookingDate
                    splitrowcopy.RowDescription = splitrow.RowDescription
                    splitrowcopy.SkipInvoice = splitrow.SkipInvoice
                    splitrowcopy.VATIncluded = splitrow.VATIncluded

                    copiedsplitrow.UpdateOrCreateSplitInvoice(splitrowcopy, False, 0L)


                Next
                If Logging.IsLoggingEnabled Then _logger.Info("     Copy approvalrows")
                ' The fetched approval rows are reused as objects. ID is set to 0 and both GUIDs
                ' are cleared, so each save gets its own identity under the copy's InvoiceID.
                For Each approvalrow In WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(invoice.ID, False, False, 0L, False)
                    ' The original LastUpdated value is captured before any change and passed to
                    ' SaveApproveInvoice together with the modified row.
                    Dim aprrovalrowlastupdated = approvalrow.LastUpdated

                    approvalrow.ID = 0
                    approvalrow.InvoiceID = CopiedInvoiceID
                    approvalrow.ApproveInvoiceGUID = Nothing
                    approvalrow.PortalApprovalGUID = Nothing
                    ' After this step, every copied approval row is archived, whatever its earlier
                    ' state was.
                    If Not approvalrow.Archived Then
                        approvalrow.Archived = True

                    End If
                    WorkflowApproveInvoice.SaveApproveInvoice(approvalrow, aprrovalrowlastupdated)

                Next

                If Logging.IsLoggingEnabled Then _logger.Info("     GetSELVINIAAdminID")

                Dim SELVINIAAdminID = SELVINIA.Workflow.WorkflowService.GetSELVINIAAdminID(Me.SelectedConfiguration.ID)
                ' With no SELVINIA admin ID, the copy and its rows stay saved, but no status row is
                ' added and no window opens.
                If SELVINIAAdminID <> 0 Then
                    If Logging.IsLoggingEnabled Then _logger.Info("     Add new approval row to write status")
                    ' The status row records the edit. It is archived and inactive, has status
                    ' Nieuw, uses the SELVINIA admin ID as approver, and its comment names the
                    ' user who made the edit.
                    Dim approverow As New WorkflowApproveInvoice With {.ActiveForThisWorkflow = False,
                       .AddedDate = System.DateTime.Now,
                       .ApprovalStatus = ApproveInvoiceStatus.Nieuw,
                       .ApproverID = SELVINIAAdminID,
                       .Archived = True,
                       .Comments = "Factuur bewerkt door " & LoggedInUser.Instance.UserName,
                       .InvoiceID = CopiedInvoiceID}
                    WorkflowApproveInvoice.SaveApproveInvoice(approverow, System.DateTime.Now)


                    If Logging.IsLoggingEnabled Then _logger.Info("     Open the invoice in a new window")
                    Dim ConfigRight As KingConfigUserRight = Me.GetUserConfigRights()
                    Dim workflowInvoiceCollection As New FullyObservableCollection(Of Invoice)
                    ' The configuration is loaded again for the EditWorkflowInvoice process type
                    ' using the shared ODBC connection string, and it replaces the singleton's
                    ' configuration.
                    Dim lwork As New LoadKingConfiguration(Me.MessageBoxService, SplashScreenService)
                    ExportToKingConfig.Instance.KingConfiguration = lwork.loadConfiguration(Me.SelectedConfiguration, ImportProcessType.EditWorkflowInvoice, False, False, True, ODBCSingleton.Instance.ConnectionString)
                    ExportToKingConfig.Instance.ImportProcessType = ImportProcessType.EditWorkflowInvoice
                    ProcessType.Instance.ImportProcessType = ImportProcessType.EditWorkflowInvoice
                    ExportToKingConfig.Instance.InvoiceCorrection = False
                    ExportToKingConfig.Instance.UserConfigRights = ConfigRight
                    ' DeleteThisInvoice is set to the original invoice, while the collection below
                    ' holds only the copy.
                    ExportToKingConfig.Instance.DeleteThisInvoice = invoice

                    For Each LInvoice In WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigIDAllFieldsByInvoiceID(CopiedInvoiceID, False)
                        workflowInvoiceCollection.Add(LInvoice)
                    Next
                    ExportToKingConfig.Instance.InvoiceCollection = workflowInvoiceCollection
                    Dim workflowinvoicewindow = New WorkflowInvoice()
                    ' When the edit window closes, the configuration setter runs again through the
                    ' handler.
                    AddHandler workflowinvoicewindow.Closed, AddressOf workflowInvoiceWindow_WindowClosed
                    workflowinvoicewindow.Show()
                End If


            End If
        End Sub

        ''' <summary>
        ''' Assigning SelectedConfiguration to itself re-runs its setter. Unlike
        ''' ApproveInvoiceClosed, SelectedItem is not saved and restored here.
        ''' </summary>
        Private Sub workflowInvoiceWindow_WindowClosed(sender As Object, e As EventArgs)

            Me.SelectedConfiguration = Me.SelectedConfiguration
        End Sub

        Public Property ApproveInvoiceCollectionView As CollectionViewSource

        Public Property CreditorCollection As FullyObservableCollection(Of Creditor)

        Public Property LedgerCollection As FullyObservableCollection(Of Ledger)

        ''' <summary>
        ''' LoadWorkflowInvoices appends status items to this collection, so it must already exist
        ''' when a configuration is selected.
        ''' </summary>
        Public Property ApprovalStatusCollection As Collection

        Public Property InvoiceCollectionView As CollectionViewSource

        ''' <summary>
        ''' Rebuilds the screen from the LoadWorkflow state that the tile commands stored. It
        ''' refills the configuration list, reuses or creates its view source, and resets the
        ''' filters. It then selects the configuration by ID and, when one is selected, reloads the
        ''' creditor, ledger and approver lists and fills the status list. In design mode, only the
        ''' two flags at the start and end are set.
        ''' </summary>
        Public Sub LoadWorkflowInvoices()
            Me.ApprovalStatusReadOnly = True
            If Not ViewModelBase.IsInDesignMode Then
                Me.KingConfigCollection.Clear()
                For Each config As KingConfig In LoadWorkflow.Instance.admincollection
                    Me.KingConfigCollection.Add(config)
                Next

                If Me.KingConfigCollectionView Is Nothing Then
                    Me.KingConfigCollectionView = New CollectionViewSource With {.Source = Me.KingConfigCollection}
                Else
                    Me.KingConfigCollectionView.Source = Me.KingConfigCollection
                End If

                Me.FilterSelectedConfiguration = True
                Me.ShowAllProcessedInvoices = False
                ' Matching is by ID, not by reference. If no configuration was stored or none
                ' matches, SelectedConfiguration keeps its current value.
                Dim matchedConfiguration = Me.KingConfigCollection.Where(Function(x) LoadWorkflow.Instance.selectedadmin IsNot Nothing AndAlso x.ID = LoadWorkflow.Instance.selectedadmin.ID).FirstOrDefault
                If matchedConfiguration IsNot Nothing Then Me.SelectedConfiguration = matchedConfiguration

                If Me.SelectedConfiguration IsNot Nothing Then
                    Me.KingAdministratieCode = Me.SelectedConfiguration.AdministratieCode
                    ReloadCreditorCollection()
                    ReloadLedgerCollection()
                    ReloadApproverCollection()

                    ' Every ApproveInvoiceStatus value is added except Geannuleerd and Verwerkt.
                    For Each status As ApproveInvoiceStatus In [Enum].GetValues(GetType(ApproveInvoiceStatus))
                        If status <> ApproveInvoiceStatus.Geannuleerd AndAlso Not status = ApproveInvoiceStatus.Verwerkt Then
                            ' The item name is the enum name with underscores turned into spaces,
                            ' for example "A_B" becomes "A B", and the item ID is the enum's
                            ' integer value.
                            Dim statusItem As New ApprovalStatus With {.Name = status.ToString().Replace("_", " "), .ID = CInt(status)}
                            Me.ApprovalStatusCollection.Add(statusItem)
                        End If
                    Next
                End If
            End If

            ' UserIsEditing is set to True on every path, design mode included.
            Me.UserIsEditing = True
        End Sub

    End Class
End Namespace
