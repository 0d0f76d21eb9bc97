Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums.Enums
Imports SELVINIA.King
Imports SELVINIA.Workflow
Imports Xunit

Namespace King
    ''' <summary>
    ''' An exported invoice's open item in King kept up to date through King's webservice (the
    ''' stand-in), as the export, the workflow and the approval do it, and read back by the
    ''' program's own lookups.
    ''' </summary>
    Public Class KingWebserviceTests
        ''' <summary>
        ''' Each test starts with a fresh application database and a freshly filled King database.
        ''' </summary>
        Private ReadOnly Data As New KingTestData

        <Fact>
        Public Sub AnInvoiceToApproveIsBlockedWithItsCommentsAndUnblockedWhenApproved()
            Dim Invoice = Data.Invoice("F-100", 121D, 21D)
            ' Exporting first gives King the journal entry whose open item the webservice blocks;
            ' without it King reports the item unknown, as the test for an unknown open item
            ' shows.
            Data.Export(Invoice)
            ' Disposing the host at the end of Using stops the webservice; StartWebservice points
            ' Config at a free loopback port, version V2 and the three access codes.
            Using Data.StartWebservice("V2")
                Dim King = Data.Config.WebService
                ' LoadKingConfiguration tests the settings with the test access code.
                Assert.Equal("", King.IsWebServiceValid(New WebserviceSettings With {.AccessCode = Data.Config.PasswordTest, .KingWebserviceLocation = Data.Config.KingWebserviceLocation, .AdministratieCode = Data.Config.AdministratieCode},
                                                        Data.Config.PasswordOsp, Data.Config.PasswordRemoveInvoice, True))

                ' The export places the invoice's comment and blocks it (KingFeedbackViewModel).
                Dim ToApprove = Data.Settings(Invoice, True)
                ' A (True, True) tuple is what each successful webservice call here returns; an
                ' open item King does not know gives (True, False).
                Assert.Equal(Tuple.Create(True, True), King.UpdateCommentInKing(ToApprove, Invoice.ID, Nothing, Nothing, "Ter fiattering", False))
                Assert.Equal(Tuple.Create(True, True), King.BlockInvoiceInKing(ToApprove))
                ' ConfirmInvoiceBlocked and GetKingInvoiceComments read King's database directly
                ' rather than through the webservice, so the assertions see what the webservice
                ' actually stored.
                Assert.True(KingDatabase.ConfirmInvoiceBlocked(Invoice, Data.Config, "INK"))
                Assert.Equal("Ter fiattering", KingDatabase.GetKingInvoiceComments("1001", "F-100"))

                ' An approver's decision reaches King through the workflow.
                Dim UserID = User.SaveUser(New User With {.UserName = "Anna", .UserEmail = "anna@example.nl", .Password = "", .WorkflowUser = True}, True)
                ' Anna becomes an approver in this administration, tied to the workflow user just
                ' saved.
                Call New WorkflowApprover().SaveWorkflowApprover(New WorkflowApprover With {.WorkflowApproverName = "Anna", .WorkflowApproverEmail = "anna@example.nl", .UserID = UserID, .isActive = True, .KingConfigID = Data.Config.ID})
                Dim Anna = WorkflowApprover.GetWorkflowApproversByKingConfigID(CInt(Data.Config.ID)).Single
                ' One approval, order 1, status Goedgekeurd with comment "akkoord" is recorded for
                ' the invoice.
                MatchApproversToInvoice.SaveOrUpdateWorkflowApproveInvoice(New WorkflowApproveInvoice With {.InvoiceID = Invoice.ID, .ApproverID = Anna.ID, .ApprovalStatus = ApproveInvoiceStatus.Goedgekeurd, .Comments = "akkoord", .ApproveOrder = 1, .MatchingRules = 1})
                ' The single approval record for the invoice is pushed to King, which rewrites the
                ' open item's comment.
                WorkflowService.UpdateApprovalCommentsInKingPost(WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(Invoice.ID, False, False, 0, False).Single, Data.Config, Nothing, Nothing)
                ' The workflow replaces the earlier "Ter fiattering" with "Fiattering; " followed
                ' by each approver's name, status and comment; the block is left in place.
                Assert.Equal("Fiattering; Anna Goedgekeurd: akkoord", KingDatabase.GetKingInvoiceComments("1001", "F-100"))
                Assert.True(KingDatabase.ConfirmInvoiceBlocked(Invoice, Data.Config, "INK"))

                ' The approved invoice is made payable (WorkflowStatusViewModel).
                Dim Approved = Data.Settings(Invoice, False)
                ' With ApproveInvoiceInKing set and BlockInvoiceInKing False, the settings
                ' describe making the item payable.
                Approved.ApproveInvoiceInKing = True
                ' Passing the status change Nieuw to Goedgekeurd with the manual flag puts
                ' "Fiattering: Goedgekeurd (handmatig)" in front of the approver's part of the
                ' comment, as the last assertion shows.
                Assert.Equal(Tuple.Create(True, True), King.UpdateCommentInKing(Approved, Invoice.ID, "Nieuw", "Goedgekeurd", Nothing, True))
                Assert.Equal(Tuple.Create(True, True), King.UnblockInvoiceInKing(Approved))
                Assert.False(KingDatabase.ConfirmInvoiceBlocked(Invoice, Data.Config, "INK"))
                Assert.Equal("Fiattering: Goedgekeurd (handmatig); Anna Goedgekeurd: akkoord", KingDatabase.GetKingInvoiceComments("1001", "F-100"))
            End Using
        End Sub

        <Fact>
        Public Sub AnApprovedInvoiceIsUnblockedAfterTheDashboardsCheckWithTheOpenItemCode()
            Dim Exported = Data.Invoice("F-100", 121D, 21D)
            Data.Export(Exported)
            Dim UserID = User.SaveUser(New User With {.UserName = "Anna", .UserEmail = "anna@example.nl", .Password = "", .WorkflowUser = True}, True)
            Call New WorkflowApprover().SaveWorkflowApprover(New WorkflowApprover With {.WorkflowApproverName = "Anna", .WorkflowApproverEmail = "anna@example.nl", .UserID = UserID, .isActive = True, .KingConfigID = Data.Config.ID})
            ' The approval is saved before the webservice starts, without a comment, so the
            ' dashboard row carries only the status.
            MatchApproversToInvoice.SaveOrUpdateWorkflowApproveInvoice(New WorkflowApproveInvoice With {.InvoiceID = Exported.ID, .ApproverID = WorkflowApprover.GetWorkflowApproversByKingConfigID(CInt(Data.Config.ID)).Single.ID, .ApprovalStatus = ApproveInvoiceStatus.Goedgekeurd, .ApproveOrder = 1, .MatchingRules = 1})
            Using Data.StartWebservice("V2")
                Dim King = Data.Config.WebService
                ' The open item is blocked first, so the unblocking below has something to undo.
                Assert.Equal(Tuple.Create(True, True), King.BlockInvoiceInKing(Data.Settings(Exported, True)))
                ' The dashboard's list (SendToKing) and its check: WebserviceSettingsValid with the
                ' open-item code that the unblocking uses.
                Dim Approved = WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(Data.Config.ID, "INKOOP", 0).Single(Function(x) x.SendToKing)
                ' The validity check here uses the open-item access code, not the test code used
                ' when loading the configuration.
                Assert.Equal("", King.IsWebServiceValid(New WebserviceSettings With {.AccessCode = Data.Config.PasswordOsp, .KingWebserviceLocation = Data.Config.KingWebserviceLocation, .AdministratieCode = Data.Config.AdministratieCode},
                                                        Data.Config.PasswordOsp, Data.Config.PasswordRemoveInvoice, True))

                ' UnblockInvoiceAndCheckStatus.
                Dim Unblock As New WebserviceSettings With {.AccessCode = Data.Config.PasswordOsp, .AdministratieCode = Data.Config.AdministratieCode, .ApproveInvoiceInKing = True, .BlockInvoiceInKing = False,
                    .CreditorNumber = Approved.CreditorNumber, .ExternalInvoiceID = Approved.ExternalInvoiceID, .InvoiceDate = Approved.InvoiceDate, .KingWebserviceLocation = Data.Config.KingWebserviceLocation, .MessageBoxService = Data.Messages}
                ' The comment update takes its status change from the dashboard row, from
                ' OriginalApprovalStatus to ApprovalStatus.
                Assert.Equal(Tuple.Create(True, True), King.UpdateCommentInKing(Unblock, Approved.ID, Approved.OriginalApprovalStatus, Approved.ApprovalStatus, Nothing, False))
                Assert.Equal(Tuple.Create(True, True), King.UnblockInvoiceInKing(Unblock))
                Assert.False(KingDatabase.ConfirmInvoiceBlocked(Exported, Data.Config, "INK"))
            End Using
        End Sub

        <Fact>
        Public Sub AnExportedInvoiceKeepsItsBlockCommentWhenItIsBlocked()
            Dim Invoice = Data.Invoice("F-100", 121D, 21D)
            Data.Export(Invoice)
            Using Data.StartWebservice("V2")
                Dim King = Data.Config.WebService
                Dim ToBlock = Data.Settings(Invoice, True)
                ' KingFeedbackViewModel: UpdateCommentInKingAsync places BlockInKingComments, then
                ' UpdateCommentAndBlockInvoiceInKing passes no comment and blocks.
                Assert.Equal(Tuple.Create(True, True), King.UpdateCommentInKing(ToBlock, Invoice.ID, Nothing, Nothing, "Wacht op pakbon", False))
                ' A call with no comment must leave the comment already placed in King unchanged.
                Assert.Equal(Tuple.Create(True, True), King.UpdateCommentInKing(ToBlock, Invoice.ID, Nothing, Nothing, Nothing, False))
                Assert.Equal(Tuple.Create(True, True), King.BlockInvoiceInKing(ToBlock))

                Assert.True(KingDatabase.ConfirmInvoiceBlocked(Invoice, Data.Config, "INK"))
                ' The block comment survives both the empty comment update and the block.
                Assert.Equal("Wacht op pakbon", KingDatabase.GetKingInvoiceComments("1001", "F-100"))
            End Using
        End Sub

        <Fact>
        Public Sub AWrongAccessCodeFailsTheSettingsTest()
            Using Data.StartWebservice("V2")
                ' The settings carry the access code "fout", which matches none of the codes the
                ' webservice was started with.
                Dim Message = Data.Config.WebService.IsWebServiceValid(New WebserviceSettings With {.AccessCode = "fout", .KingWebserviceLocation = Data.Config.KingWebserviceLocation, .AdministratieCode = Data.Config.AdministratieCode},
                                                                        Data.Config.PasswordOsp, Data.Config.PasswordRemoveInvoice, True)
                Assert.Contains("Ongeldige toegangscode", Message)
            End Using
        End Sub

        <Fact>
        Public Sub KingWebservices1BlocksTheOpenItemButKeepsNoComment()
            Dim Invoice = Data.Invoice("F-100", 121D, 21D)
            Data.Export(Invoice)
            Using Data.StartWebservice("V1")
                ' The settings ask for a block, so the V1 comment update blocks the open item even
                ' though V1 stores no comment text.
                Dim ToApprove = Data.Settings(Invoice, True)
                Assert.Equal(Tuple.Create(True, True), Data.Config.WebService.UpdateCommentInKing(ToApprove, Invoice.ID, Nothing, Nothing, "Ter fiattering", False))

                Assert.True(KingDatabase.ConfirmInvoiceBlocked(Invoice, Data.Config, "INK"))
                ' Under V1 the comment in King stays empty, although the call reports success.
                Assert.Equal("", KingDatabase.GetKingInvoiceComments("1001", "F-100"))
            End Using
        End Sub

        <Fact>
        Public Sub AnOpenItemKingDoesNotKnowIsReportedAndTriedAgainOnlyWhenTheUserAsks()
            Dim Invoice = Data.Invoice("F-100", 121D, 21D)
            ' The invoice is saved but not exported, so King has no open item for it.
            Using Data.StartWebservice("V2")
                ' The call returns (True, False) for an unknown item; Answering replies No to the
                ' retry question, so exactly one message is shown and nothing is retried.
                Assert.Equal(Tuple.Create(True, False), Data.Config.WebService.BlockInvoiceInKing(Data.Settings(Invoice, True)))
                Assert.Contains("King kent deze post niet", Data.Messages.Shown.Single)
            End Using
        End Sub

        <Fact>
        Public Sub AnEditedWorkflowInvoiceReplacesItsJournalEntryInKing()
            Dim Original = Data.Invoice("F-100", 121D, 21D)
            Data.Export(Original)
            ' The copy keeps the original's external invoice ID "F-100" but doubles the amounts.
            Dim Copy = Data.Invoice("F-100", 242D, 42D)
            ' The copy takes over the original's item number: "1 / 1".Split("/"c)(1) is " 1", and
            ' Trim gives "1".
            Copy.ItemNumber = Original.FAingelezen.Split("/"c)(1).Trim
            ' Exported in a second booking run, the copy's journal entry becomes "2 / 1".
            Data.Export(Copy)
            Using Data.StartWebservice("V2")
                ' The original's journal entry is removed in King through the webservice, and the
                ' original invoice is removed from the application database.
                ExportToKingService.DeleteOldInvoiceInKing(Data.Config, Original.ID, Original.ExternalInvoiceID, Original.FAingelezen, Original.InvoiceDate, Nothing, Data.Messages, True)
            End Using

            ' No error or question was shown while deleting.
            Assert.Empty(Data.Messages.Shown)
            ' Entry 1 / 1 no longer exists in King.
            Assert.Equal("", KingDatabase.GetJournaalpostNumber("1", "1"))
            ' A lookup by the original's creditor and external ID now finds the copy's entry, "2 /
            ' 1".
            Assert.Equal("2 / 1", ExportToKingService.CheckIfJournaalpostExists(Original, Data.Config, DateTime.Today.ToString("yyyy-MM-dd")).FAingelezen)
            Assert.Null(New Invoice().GetInvoiceByID(Original.ID))
        End Sub
    End Class
End Namespace
