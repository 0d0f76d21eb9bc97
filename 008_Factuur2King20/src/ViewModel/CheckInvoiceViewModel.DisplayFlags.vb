' Bindable display state for the invoice-checking view model: flags and Visibility values the view
' binds to, some text and total fields, and two helpers that switch the application-wide wait
' cursor. Each explicit setter goes through SetProperty, which stores the backing field and
' notifies the view only when the value changes. Several setters also raise the notification a
' second time, unconditionally, so bindings read the property again. The WarehouseReceiptTotal
' getter does more than return a value: each read recomputes WarehouseReceiptTotalDifference and
' WarehouseReceiptTotalIsVisible from the current invoice and SplitInvoiceCollection, so forcing a
' re-read is how those derived values get refreshed.
Imports SELVINIA.Model.Service
Imports DevExpress.Mvvm
Imports SELVINIA.Common
Imports SELVINIA.Common.Singletons
Imports log4net
Imports System.Windows
Imports System.Windows.Data
Imports SELVINIA.Common.Model
Imports SELVINIA.Helpers
Imports SELVINIA.King
Imports SELVINIA.Enums.Enums
Imports DevExpress.Docs.Model

Namespace ViewModel
    Partial Public Class CheckInvoiceViewModel
        Inherits NavigationViewModelBase

#Region "Properties"

        ''' <summary>
        ''' Plain notifying flag; nothing in this part reads it, so its effect comes from the
        ''' bindings and the code that sets it.
        ''' </summary>
        Public Property ShowControls As Boolean
            Get
                Return _ShowControls
            End Get
            Set(value As Boolean)
                SetProperty(_ShowControls, value, Function() ShowControls)
            End Set
        End Property

        Public Property HideBecauseNoneVATCompany As Boolean
            Get
                Return _HideBecauseNoneVATCompany
            End Get
            Set(value As Boolean)
                SetProperty(_HideBecauseNoneVATCompany, value, Function() HideBecauseNoneVATCompany)
            End Set
        End Property

        Public Property HideCheckInvoiceFieldsColumn As Boolean
            Get
                Return _HideCheckInvoiceFieldsColumn
            End Get
            Set(value As Boolean)
                SetProperty(_HideCheckInvoiceFieldsColumn, value, Function() HideCheckInvoiceFieldsColumn)
            End Set
        End Property

        ''' <summary>
        ''' Exposed as Visibility rather than Boolean so the view can bind an element's Visibility
        ''' to it directly, without a converter; the same holds for the two properties below.
        ''' </summary>
        Public Property AllowedToForwardInvoice As Visibility
            Get
                Return _AllowedToForwardInvoice
            End Get
            Set(value As Visibility)
                SetProperty(_AllowedToForwardInvoice, value, Function() AllowedToForwardInvoice)
            End Set
        End Property

        Public Property ShowWorkflowRemarks As Visibility
            Get
                Return _ShowWorkflowRemarks
            End Get
            Set(value As Visibility)
                SetProperty(_ShowWorkflowRemarks, value, Function() ShowWorkflowRemarks)
            End Set
        End Property

        Public Property ExtraApprovalOptionsVisibility As Visibility
            Get
                Return _ExtraApprovalOptionsVisibility
            End Get
            Set(value As Visibility)
                SetProperty(_ExtraApprovalOptionsVisibility, value, Function() ExtraApprovalOptionsVisibility)
            End Set
        End Property

        Public Property ReadOnlyBecauseNoneVATCompany As Boolean
            Get
                Return _ReadOnlyBecauseNoneVATCompany
            End Get
            Set(value As Boolean)
                SetProperty(_ReadOnlyBecauseNoneVATCompany, value, Function() ReadOnlyBecauseNoneVATCompany)
            End Set
        End Property

        Public Property EnabledBecauseVATSet As Boolean
            Get
                Return _EnabledBecauseVATSet
            End Get
            Set(value As Boolean)
                SetProperty(_EnabledBecauseVATSet, value, Function() EnabledBecauseVATSet)
            End Set
        End Property

        Public Property SplitRowsContainWarehouseBooking As Boolean
            Get
                Return _SplitRowsContainWarehouseBooking
            End Get
            Set(value As Boolean)
                SetProperty(_SplitRowsContainWarehouseBooking, value, Function() SplitRowsContainWarehouseBooking)
                ' Raises a second notification even when SetProperty found the value unchanged, so
                ' bindings read the property again on every assignment.
                RaisePropertyChanged("SplitRowsContainWarehouseBooking")
            End Set
        End Property

        Public Property ShowProjectColumns As Boolean
            Get
                Return _ShowProjectColumns
            End Get
            Set(value As Boolean)
                SetProperty(_ShowProjectColumns, value, Function() ShowProjectColumns)
                RaisePropertyChanged("ShowProjectColumns")
            End Set
        End Property

        ''' <summary>
        ''' Reading this property has side effects, described in the steps below, but the stored
        ''' value is returned untouched.
        ''' </summary>
        Public Property WarehouseReceiptTotal As Decimal
            Get
                'Om te voorkomen dat we met de oude waarde een "IsVisible" controleren,
                'maken we de oude waarde, zo snel mogelijk leeg.
                WarehouseReceiptTotalDifference = ""

                ' With no current invoice the getter returns Nothing, which for Decimal is 0. The
                ' difference stays empty and WarehouseReceiptTotalIsVisible keeps its previous
                ' value.
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice) Is Nothing Then
                    Return Nothing
                End If
                'Verschil berekenen
                Dim receiptTotal = Me.SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGFAC").Sum(Function(x) If(x.VATIncluded, x.LineTotal - x.LineVATTotal, x.LineTotal))
                ' An exact match leaves the difference string empty. With a stored total of 250
                ' and receipt lines summing to 240 the text is "(+10.00)", and with 230 it is
                ' "(-10.00)", the minus sign coming from the number format. N2 uses the current
                ' culture's separators.
                If _WarehouseReceiptTotal - receiptTotal = 0 Then

                ElseIf CDbl(_WarehouseReceiptTotal) - receiptTotal > 0 Then
                    WarehouseReceiptTotalDifference = String.Format("(+{0})", Format(_WarehouseReceiptTotal - receiptTotal, "N2"))
                Else
                    WarehouseReceiptTotalDifference = String.Format("({0})", Format(_WarehouseReceiptTotal - receiptTotal, "N2"))
                End If

                ' The total is shown only for the MU version type with order matching enabled, and
                ' only when at least one line is a MAGFAC, MAGTUS or MAGGRP line. The sum above
                ' uses MAGFAC lines alone.
                If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso KingConfiguration.EnableOrderMatching Then
                    If Me.SplitInvoiceCollection.Any(Function(x) x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP") Then
                        WarehouseReceiptTotalIsVisible = True
                    Else
                        WarehouseReceiptTotalIsVisible = False
                    End If
                Else
                    WarehouseReceiptTotalIsVisible = False
                End If

                Return _WarehouseReceiptTotal
            End Get
            Set(value As Decimal)
                SetProperty(_WarehouseReceiptTotal, value, Function() WarehouseReceiptTotal)
                ' The extra notification makes the view call the getter again, which recomputes
                ' the difference and visibility even when the value itself has not changed.
                RaisePropertyChanged("WarehouseReceiptTotal")
            End Set
        End Property

        Public Property WarehouseReceiptTotalDifference() As String
            Get
                Return _WarehouseReceiptTotalDifference
            End Get
            Set(ByVal value As String)
                SetProperty(_WarehouseReceiptTotalDifference, value, Function() WarehouseReceiptTotalDifference)
            End Set
        End Property

        Public Property InvoiceTotalDifference() As String
            Get
                Return _InvoiceTotalDifference
            End Get
            Set(ByVal value As String)
                SetProperty(_InvoiceTotalDifference, value, Function() InvoiceTotalDifference)
                ' Unconditional second notification, as in SplitRowsContainWarehouseBooking.
                RaisePropertyChanged("InvoiceTotalDifference")
            End Set
        End Property

        Public Property InvoiceVATTotal() As Decimal
            Get
                Return _InvoiceVATTotal
            End Get
            Set(ByVal value As Decimal)
                SetProperty(_InvoiceVATTotal, value, Function() InvoiceVATTotal)
            End Set
        End Property

        Public Property KingAdministratieCode() As String
            Get
                Return _KingAdministratieCode
            End Get
            Set(ByVal value As String)
                SetProperty(_KingAdministratieCode, value, Function() KingAdministratieCode)
            End Set
        End Property


        Public Property GebruikersNaam() As String
            Get
                Return _GebruikersNaam
            End Get
            Set(ByVal value As String)
                SetProperty(_GebruikersNaam, value, Function() GebruikersNaam)
            End Set
        End Property

        Public Property MatchWarehouseReceiptLoadingTitle() As String
            Get
                Return _MatchWarehouseReceiptLoadingTitle
            End Get
            Set(ByVal value As String)
                SetProperty(_MatchWarehouseReceiptLoadingTitle, value, Function() MatchWarehouseReceiptLoadingTitle)
            End Set
        End Property

        ''' <summary>
        ''' Auto-property with no change notification, so a binding is not told when this value
        ''' changes.
        ''' </summary>
        Public Property LoadingFinished As Boolean

        ''' <summary>
        ''' Shared so it can be checked without an instance. Any application domain whose friendly
        ''' name contains "DefaultDomain" counts as design mode.
        ''' </summary>
        Public Shared ReadOnly Property IsDesignMode() As [Boolean]
            Get
                Return AppDomain.CurrentDomain.FriendlyName.Contains("DefaultDomain")
            End Get
        End Property
#End Region

#Region "Methods"

        ''' <summary>
        ''' OverrideCursor applies to the whole application until it is reset. Each call therefore
        ''' needs a matching SetMouseNormalCursor, including on error paths, or the wait cursor
        ''' stays.
        ''' </summary>
        Private Sub SetMouseWaitCursor()
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
        End Sub

        ''' <summary>
        ''' Setting Nothing removes the override, so each element shows its own cursor again.
        ''' </summary>
        Private Sub SetMouseNormalCursor()
            System.Windows.Input.Mouse.OverrideCursor = Nothing
        End Sub

#End Region
    End Class
End Namespace
