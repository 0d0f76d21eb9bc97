' Backs a support command that, after a Yes confirmation, clears the in-use mark on every invoice
' returned by Invoice.GetInUseInvoiceIDList and shows progress in a splash screen. Services are
' resolved through GetService on each property read. The command is built on first access. A
' Finally block hides the splash screen even if fetching or updating throws.
Imports DevExpress.Mvvm
Imports System.Windows.Input
Imports System.Threading
Imports SELVINIA.Common.Model

Namespace ViewModel
Public Class ConfigSupportViewModel
    Inherits NavigationViewModelBase

#Region " Private Fields "

#End Region

#Region " Protected Properties "
    Friend ReadOnly Property MessageBoxService() As IMessageBoxService
        Get
            Return GetService(Of IMessageBoxService)()
        End Get
    End Property

    Private ReadOnly Property SplashScreenService() As ISplashScreenService
        Get
            Return GetService(Of ISplashScreenService)()
        End Get
    End Property
#End Region

#Region " Constructors "

    Public Sub New()

    End Sub


#End Region

#Region " Public Properties "
#End Region

#Region " Commands "
    Private _ReleaseInUseInvoicesCommand As ICommand
    Public ReadOnly Property ReleaseInUseInvoicesCommand() As ICommand
        Get

            ' Built on the first read and reused afterwards, so every binding shares one command.
            If _ReleaseInUseInvoicesCommand Is Nothing Then _ReleaseInUseInvoicesCommand = New DelegateCommand(AddressOf ReleaseInUseInvoicesCommand_Execute)

            Return _ReleaseInUseInvoicesCommand
        End Get
    End Property

    Private Sub ReleaseInUseInvoicesCommand_Execute()
        Dim sbox As MessageResult = MessageBoxService.ShowMessage("Weet u zeker dat u alle ""in gebruik"" zijnde facturen voor alle administraties wilt vrijgeven?", "Facturen vrijgeven?", MessageButton.YesNo, MessageIcon.Question)
        ' Only Yes does anything; No or closing the box leaves every invoice unchanged.
        Select Case sbox
            Case MessageResult.Yes
                SplashScreenService.ShowSplashScreen()
                Try
                SplashScreenService.SetSplashScreenState("Ophalen facturen die in gebruik zijn...")

                Dim invs As List(Of Invoice) = Invoice.GetInUseInvoiceIDList()
                ' The count serves as the progress maximum. For example, 40 invoices report
                ' progress 1 through 40 of 40.
                Dim invscount As Double = invs.Count

                SplashScreenService.SetSplashScreenState("Bijwerken facturen die in gebruik zijn...")
                Dim i = 0
                For Each inv As Invoice In invs
                    inv.isUsed = False
                    inv.isUsedByID = Nothing
                    ' Each invoice is saved in its own call, so a failure partway leaves earlier
                    ' invoices released. Converting Nothing gives 0 as the user ID.
                    Invoice.UpdateInvoiceInUseStatus(inv.ID, inv.isUsed, Convert.ToInt32(inv.isUsedByID))
                    i += 1
                    SplashScreenService.SetSplashScreenProgress(i, invscount)
                Next

                SplashScreenService.SetSplashScreenState("Bijwerken facturen die in gebruik zijn... Voltooid.")
                ' Keeps the completion text visible for one second, blocking this thread, before
                ' Finally hides the splash screen.
                Thread.Sleep(1000)

                Finally
                SplashScreenService.HideSplashScreen()
                End Try
        End Select
    End Sub

#End Region

End Class
End Namespace
