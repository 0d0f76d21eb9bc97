' Keeps invoice status counts current and runs the checks around unblocking approved invoices in
' King through a webservice. It also refills the bound lookup collections. When an invoice's
' ApprovalStatus changes, its SendToKing flag is set and the per-status counters are recalculated.
' IsBlockingInvoicesActive and WebserviceSettingsValid hide the splash screen and show an error
' box before returning False, so a caller can stop without further UI work.
' UnblockInvoiceAndCheckStatus updates the King comment until that call reports success, unblocks
' the invoice, then confirms the block state in the King database.
Imports System.Windows
Imports DevExpress.Mvvm
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Helpers
Imports log4net

Namespace ViewModel

    Partial Public Class WorkflowStatusViewModel
        Inherits NavigationViewModelBase


        Private Sub InvoiceCollection_ItemPropertyChanged(sender As Object, e As ItemPropertyChangedEventArgs) Handles InvoiceCollection.ItemPropertyChanged
            ' The event comes from the collection, not from the invoice, so sender is replaced
            ' with the item at e.CollectionIndex before it is cast to Invoice below.
            sender = CType(sender, FullyObservableCollection(Of Invoice))(e.CollectionIndex)
            If (e.PropertyName = "ApprovalStatus") Then
                Try

                    ' Only "Goedgekeurd" sets SendToKing; any other status clears it, so moving an
                    ' invoice away from approved also withdraws it.
                    If CType(sender, Invoice).ApprovalStatus = "Goedgekeurd" Then
                        CType(sender, Invoice).SendToKing = True
                    Else
                        CType(sender, Invoice).SendToKing = False
                    End If

                    ' All counters are recomputed over the whole collection on every status
                    ' change. A status outside the five listed values counts only toward
                    ' CountAllInvoices.
                    CountAllInvoices = InvoiceCollection.Count
                    CountNotStarted = (From x In InvoiceCollection Where x.ApprovalStatus = "Nieuw").Count()
                    CountApproved = (From x In InvoiceCollection Where x.ApprovalStatus = "Goedgekeurd").Count()
                    CountDisapproved = (From x In InvoiceCollection Where x.ApprovalStatus = "Afgekeurd").Count()
                    CountInProgress = (From x In InvoiceCollection Where x.ApprovalStatus = "In proces").Count()
                    CountDatePassed = (From x In InvoiceCollection Where x.ApprovalStatus = "Verlopen").Count()


                Catch ex As Exception
                    ' Failures are only written to the console, so the counters can stay at their
                    ' previous values.
                    Console.WriteLine(ex.Message)
                End Try

            End If
        End Sub


        Public Shared Property KingConfig As SELVINIA.Common.Model.KingConfig

        Private Function IsBlockingInvoicesActive(Default_KingConfiguration As SELVINIA.Common.Model.KingConfig, AdministratieCode As String) As Boolean
            ' The first KingConfigCollection entry with a matching AdministratieCode wins; the
            ' null-conditional yields Nothing when no entry matches.
            Dim CurrentKingConfig As Boolean? = KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = AdministratieCode)?.AllowBlockInvoices
            ' A per-administration value takes precedence. Otherwise the default configuration's
            ' value is used, and if that is also Nothing the result is False. Example: no matching
            ' entry and a default of Nothing gives False, so the error is shown.
            If Not If(CurrentKingConfig, If(Default_KingConfiguration.AllowBlockInvoices, False)) Then
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show($"Controleer de configuratie, het deblokkeren van facturen is niet actief voor de administratie ""{AdministratieCode}"".",
                            "King webservice niet geconfigureerd", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If
            Return True
        End Function
        Private Function WebserviceSettingsValid(webservicelocation As String, administratiecode As String, accesscode As String, webservice As SELVINIA.Model.IWebservice) As Boolean
            Try
                ' A missing location is rejected before any settings are built, so the webservice
                ' is never called with an empty address.
                If String.IsNullOrWhiteSpace(webservicelocation) Then
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show($"Controleer de configuratie, er is geen webservicelocatie opgegeven voor de administratie ""{administratiecode}"".",
                        "King webservice niet geconfigureerd", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If
                Dim w As New WebserviceSettings With {
                     .AccessCode = accesscode,
                     .KingWebserviceLocation = webservicelocation,
                     .AdministratieCode = administratiecode
                 }
                ' IsWebServiceValid returns an error text, and empty or whitespace means the
                ' settings are usable. The passwords come from SelectedConfiguration.
                Dim result As String = webservice.IsWebServiceValid(w, SelectedConfiguration.PasswordOsp, SelectedConfiguration.PasswordRemoveInvoice, True)

                If Not String.IsNullOrWhiteSpace(result) Then
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show(result, "King Webservice niet gevonden", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                    Return False
                End If
                Return True
            Catch ex As Exception
                ' Exceptions from the check are logged, shown to the user and turned into False
                ' instead of propagating.
                If Logging.IsErrorLoggingEnabled() Then _logger.Error("WebserviceSettingsValid", ex)
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show("Fout bij benaderen webservice: " & ex.Message, "King Webservice niet gevonden", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                Return False
            End Try
        End Function
        Private Function UnblockInvoiceAndCheckStatus(ApprovedInvoice As Invoice, CreditorNumber As String, WorkflowKeepBlockWhenApproved As Boolean, TemporaryPDFLocation As String, webservicelocation As String, AdministratieCode As String, WebservicesV2AccessCode As String) As System.Tuple(Of Boolean, Boolean)
            ' BlockInvoiceInKing follows WorkflowKeepBlockWhenApproved. The message box and splash
            ' screen services are passed along so the webservice calls can use them.
            Dim ws As New WebserviceSettings With {
                    .AccessCode = WebservicesV2AccessCode,
                    .AdministratieCode = AdministratieCode,
                    .ApproveInvoiceInKing = True,
                    .BlockInvoiceInKing = WorkflowKeepBlockWhenApproved,
                    .CreditorNumber = CreditorNumber,
                    .DeletedInvoiceInSELVINIA = False,
                    .ExternalInvoiceID = ApprovedInvoice.ExternalInvoiceID,
                    .InvoiceDate = ApprovedInvoice.InvoiceDate,
                    .KingWebserviceLocation = webservicelocation,
                    .MessageBoxService = MessageBoxService,
                    .SplashScreenService = SplashScreenService
                }

            ' Starting with Item1 = False makes the loop below call the webservice at least once.
            Dim result As Tuple(Of Boolean, Boolean) = New Tuple(Of Boolean, Boolean)(False, False)
            'Retry until invoice is updated in King
            Do While result.Item1 = False
                ' The final argument is True only when the invoice's status was changed to
                ' "Goedgekeurd" from a different original status.
                If ApprovedInvoice.OriginalApprovalStatus <> ApprovedInvoice.ApprovalStatus AndAlso
                    ApprovedInvoice.ApprovalStatus = "Goedgekeurd" Then
                    result = SelectedConfiguration.WebService.UpdateCommentInKing(ws, ApprovedInvoice.ID, ApprovedInvoice.OriginalApprovalStatus, ApprovedInvoice.ApprovalStatus, Nothing, True)
                Else
                    result = SelectedConfiguration.WebService.UpdateCommentInKing(ws, ApprovedInvoice.ID, ApprovedInvoice.OriginalApprovalStatus, ApprovedInvoice.ApprovalStatus, Nothing, False)
                End If
            Loop
            ' Item2 of the comment update decides whether unblocking is attempted. A failed
            ' comment update and a failed unblock both return (False, True).
            If result.Item2 Then
                'Comment in King is bijgewerkt
                Dim r As Tuple(Of Boolean, Boolean) = SelectedConfiguration.WebService.UnblockInvoiceInKing(ws)
                ' Only Item2 of the unblock result is checked; Item1 is ignored.
                If r.Item2 = False Then
                    'Error updating invoice in King
                    Return Tuple.Create(False, True)
                End If
            Else
                'Error updating comment in King
                Return Tuple.Create(False, True)
            End If
            Dim KingDagboekCode As String = SelectedConfiguration.KingDagboekCode
            Try
                Dim svm As New SplitInvoiceRow
                ' If any split row has line type MAGFAC, MAGTUS or MAGGRP, the method returns
                ' (True, True) and skips the database block confirmation.
                Dim SplitRows = svm.GetSplitInvoicesByInvoiceID(ApprovedInvoice.ID, False, False, True)
                If SplitRows.Any(Function(x) x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP") Then
                    Return Tuple.Create(True, True)
                End If
            Catch ex As Exception
                ' If loading split rows fails, the exception is logged and the method falls
                ' through to the database check.
                If Logging.IsErrorLoggingEnabled() Then _logger.Info($"     ERROR: Loading splitrows Invoice {ApprovedInvoice.ExternalInvoiceID}")
            End Try

            ' A still-blocked invoice is only questioned when the workflow should not keep the
            ' block. When the block is meant to stay, a blocked result is expected and no prompt
            ' appears.
            If KingDatabase.ConfirmInvoiceBlocked(ApprovedInvoice, ExportToKingConfig.Instance.KingConfiguration, KingDagboekCode) Then
                If WorkflowKeepBlockWhenApproved = False Then
                    If Logging.IsLoggingEnabled() Then _logger.Info($"     ERROR: Invoice {ApprovedInvoice.ExternalInvoiceID} not unblocked in King")
                    ' Answering Yes returns (True, False), which the caller can tell apart from
                    ' the final (True, True). Answering No falls through to (True, True), and the
                    ' user must unblock the entry manually.
                    Dim r As MessageResult = MessageBoxService.ShowMessage($"Factuur {ApprovedInvoice.ExternalInvoiceID} van crediteur {ApprovedInvoice.CreditorNumber} die gedeblokkeerd moet worden in King is niet gedeblokkeerd in King.{Environment.NewLine}{Environment.NewLine}Deblokkeren nogmaals proberen? Als u nee antwoordt moet u de openstaande post handmatig deblokkeren.", "Factuur niet geblokkeerd in King", MessageButton.YesNo, MessageIcon.Error, MessageResult.Yes)
                    If r = MessageResult.Yes Then
                        Return Tuple.Create(True, False)
                    End If
                End If
            End If

            Return Tuple.Create(True, True)
        End Function
        Public Sub ReloadCreditorCollection()
            ' Clearing and adding row by row keeps the same collection instance, so existing
            ' bindings see the fresh list.
            CreditorCollection.Clear()
            Dim creditorlist As List(Of Creditor) = KingDatabase.LoadCreditors(True)
            For Each row In creditorlist
                CreditorCollection.Add(row)
            Next

        End Sub

        Public Sub ReloadLedgerCollection()
            LedgerCollection.Clear()
            ' Only ledger numbers loaded with the "FAC" argument are shown.
            Dim ledgerlist As List(Of Ledger) = KingDatabase.LoadLedgerNumbers("FAC", Nothing, Nothing)
            For Each row In ledgerlist
                LedgerCollection.Add(row)
            Next
        End Sub

        Public Sub ReloadApproverCollection()
            WorkflowApproverCollection.Clear()
            WorkflowApproverFilterCollection.Clear()
            ' Approvers for the selected configuration go into both lists. This requires
            ' SelectedConfiguration to be set.
            Dim list As List(Of WorkflowApprover) = WorkflowApprover.GetWorkflowApproversByKingConfigID(SelectedConfiguration.ID)
            For Each row In list
                WorkflowApproverCollection.Add(row)
                WorkflowApproverFilterCollection.Add(row)
            Next
            ' The admin approvers from configuration "1" are added only to the main list, not to
            ' the filter list.
            Dim list2 As List(Of WorkflowApprover) = WorkflowApprover.GetF2KADMINApproverByKingConfigID("1")
            For Each row In list2
                WorkflowApproverCollection.Add(row)
            Next
            ' An empty entry with ID 0 is placed first in the filter list, giving a blank
            ' selectable item.
            WorkflowApproverFilterCollection.Insert(0, New WorkflowApprover With {.ID = 0, .WorkflowApproverName = ""})
        End Sub
        Private _DeleteApproverRowCommand As Commands.DelegateCommand(Of Object)
        Private _SaveApproverRowCommand As Commands.DelegateCommand(Of Object)
        Public ReadOnly Property DeleteApproverRowCommand() As Commands.DelegateCommand(Of Object)
            Get
                Return _DeleteApproverRowCommand
            End Get
        End Property
        Public ReadOnly Property SaveApproverRowCommand() As Commands.DelegateCommand(Of Object)
            Get
                Return _SaveApproverRowCommand
            End Get
        End Property

        Public Async Function RefreshInvoicesCommand_Execute(arg As Object) As Task(Of Boolean)
            ' Assigning the current value runs the SelectedConfiguration setter again, and any
            ' refresh comes from that setter. The function contains no Await and always returns
            ' True.
            SelectedConfiguration = SelectedConfiguration
            Return True
        End Function


    End Class
End Namespace
