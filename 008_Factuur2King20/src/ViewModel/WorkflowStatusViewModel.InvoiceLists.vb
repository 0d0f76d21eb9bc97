' Loads invoices for a configuration into the shared InvoiceCollection, fills
' ApproveInvoiceCollection with the non-cancelled approval rows of one invoice, and publishes
' per-status counts for the tabs. Data flows from WorkflowApproveInvoice queries, through a sort
' by ID, into the observable collections. The collection views are created lazily over those same
' collection instances, so later loads only clear and refill them. Both loaders hide the splash
' screen when done, so callers are expected to have shown it first.
Imports System.Windows.Data
Imports DevExpress.Mvvm
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.Workflow
Imports System.ServiceModel

Namespace ViewModel
Partial Public Class WorkflowStatusViewModel
    Inherits NavigationViewModelBase

    ''' <summary>
    ''' Backing fields for the tab counts, written only through the SetProperty setters below so
    ''' bound views are notified.
    ''' </summary>
    Private _countallinvoices As Integer
    Private _countapproved As Integer
    Private _countdisapproved As Integer
    Private _countinprogress As Integer
    Private _countnotstarted As Integer
    Private _countdatepassed As Integer
    Private _countallprocessed As Integer

    ''' <summary>
    ''' A non-empty ApprovalStatus filters both the regular and the UBL invoices to that status,
    ''' while an empty or Nothing value loads everything. UBL invoices are fetched by passing the
    ''' literal type "UBL" to the same query.
    ''' </summary>
    Public Sub GetAllInvoicesByKingConfigID(InvoiceType As String, ApprovalStatus As String, KingConfigID As Long, AlsoIncludeUBL As Boolean, ApproverID As Long)
        If Not String.IsNullOrEmpty(ApprovalStatus) Then
            InvoiceCollection.Clear()
            ' Staging collection that merges the regular and UBL results before the final ID sort,
            ' so the bound collection is filled in one pass.
            Dim updatedinvoicelist As New FullyObservableCollection(Of Invoice)
            Dim tempinvoicelist = WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(KingConfigID, InvoiceType, ApproverID)
            ' Enum.Parse throws ArgumentException unless ApprovalStatus is exactly a member name
            ' of ApproveInvoiceStatus, so a non-empty filter must match an enum name.
            For Each tmpinv In tempinvoicelist.Where(Function(x) x.ApprovalStatus = [Enum].Parse(GetType(SELVINIA.Enums.Enums.ApproveInvoiceStatus), ApprovalStatus).ToString).OrderBy(Function(x) x.ID)
                updatedinvoicelist.Add(tmpinv)
            Next
            If AlsoIncludeUBL Then
                Dim updatedublinvoicelist As List(Of Invoice) = WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(KingConfigID, "UBL", ApproverID)
                For Each tmpublinv In updatedublinvoicelist.Where(Function(x) x.ApprovalStatus = [Enum].Parse(GetType(SELVINIA.Enums.Enums.ApproveInvoiceStatus), ApprovalStatus).ToString).OrderBy(Function(x) x.ID)
                    updatedinvoicelist.Add(tmpublinv)
                Next
            End If
            ' Re-sorting the merged list interleaves both sources by ID, e.g. regular 5 and 9 plus
            ' UBL 7 become 5, 7, 9.
            For Each tmpinv In updatedinvoicelist.OrderBy(Function(x) x.ID)
                InvoiceCollection.Add(tmpinv)
            Next
        Else
            InvoiceCollection.Clear()
            Dim updatedinvoicelist As New FullyObservableCollection(Of Invoice)
            Dim tempinvoicelist = WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(KingConfigID, InvoiceType, ApproverID)
            For Each tmpinv In tempinvoicelist.OrderBy(Function(x) x.ID)
                updatedinvoicelist.Add(tmpinv)
            Next
            If AlsoIncludeUBL Then
                Dim updatedublinvoicelist As List(Of Invoice) = WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(KingConfigID, "UBL", ApproverID)
                ' Unlike the filtered branch, UBL items are appended unsorted here, which is fine
                ' because the loop below sorts the whole merged list.
                For Each tmpublinv In updatedublinvoicelist
                    updatedinvoicelist.Add(tmpublinv)
                Next
            End If
            For Each tmpinv In updatedinvoicelist.OrderBy(Function(x) x.ID)
                InvoiceCollection.Add(tmpinv)
            Next
        End If
        ' The view is built only once; later calls keep working with it because InvoiceCollection
        ' is cleared and refilled, never replaced.
        If InvoiceCollectionView Is Nothing Then
            InvoiceCollectionView = New CollectionViewSource With {.Source = InvoiceCollection}
        End If
        ' Cleared first so that an empty invoice list also leaves the approval-row grid empty.
        ApproveInvoiceCollection.Clear()
        If InvoiceCollection.Count > 0 Then
            ' Needs SelectedConfiguration to be set, otherwise this line throws before any
            ' approval rows are loaded.
            Dim f2kadminid As Long = WorkflowService.GetSELVINIAAdminID(CInt(SelectedConfiguration.ID))
            ' Approval rows are shown for the first invoice in the sorted collection, which is the
            ' one with the lowest ID.
            Dim updatedapproveinvoicelist As List(Of WorkflowApproveInvoice) = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(InvoiceCollection.FirstOrDefault.ID, True, True, f2kadminid, False)
            ' Rows with status Geannuleerd are hidden from the grid.
            For Each tmpapp In updatedapproveinvoicelist.Where(Function(x) Not x.ApprovalStatus = SELVINIA.Enums.Enums.ApproveInvoiceStatus.Geannuleerd)
                ApproveInvoiceCollection.Add(tmpapp)
            Next
        End If
        If ApproveInvoiceCollectionView Is Nothing Then
            ApproveInvoiceCollectionView = New CollectionViewSource With {.Source = ApproveInvoiceCollection}
        End If
        ' The splash screen is hidden before the counts are computed.
        SplashScreenService.HideSplashScreen()
        ' Counts are taken over the loaded list only, so with a status filter active they describe
        ' the filtered set rather than the whole configuration.
        CountAllInvoices = InvoiceCollection.Count
        CountNotStarted = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "Nieuw").Count
        CountApproved = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "Goedgekeurd").Count
        CountDisapproved = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "Afgekeurd").Count
        CountInProgress = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "In proces").Count
        CountDatePassed = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "Verlopen").Count
    End Sub
    ''' <summary>
    ''' Loads processed invoices for the configuration, with no status filter and without updating
    ''' any tab counts.
    ''' </summary>
    Public Sub GetAllProcessedInvoicesByKingConfigID(InvoiceType As String, KingConfigID As Integer, AlsoIncludeUBL As Boolean, ApproverID As Long)
        InvoiceCollection.Clear()
        Dim updatedinvoicelist = WorkflowApproveInvoice.GetAllProcessedInvoicesByKingConfigID(InvoiceType, KingConfigID, ApproverID)
        If AlsoIncludeUBL Then
            ' UBL results are added into the list returned by the first query, so that list object
            ' is extended in place.
            Dim updatedublinvoicelist = WorkflowApproveInvoice.GetAllProcessedInvoicesByKingConfigID("UBL", KingConfigID, ApproverID)
            For Each invoice In updatedublinvoicelist
                updatedinvoicelist.Add(invoice)
            Next
        End If
        If updatedinvoicelist.Count > 0 Then
            For Each tmpinv In updatedinvoicelist.OrderBy(Function(x) x.ID)
                InvoiceCollection.Add(tmpinv)
            Next
        End If
        ' Same lazy creation as in GetAllInvoicesByKingConfigID, reusing the view when it already
        ' exists.
        If InvoiceCollectionView Is Nothing Then
            InvoiceCollectionView = New CollectionViewSource With {.Source = InvoiceCollection}
        End If
        ApproveInvoiceCollection.Clear()
        If InvoiceCollection.Count > 0 Then
            Dim f2kadminid As Long = WorkflowService.GetSELVINIAAdminID(CInt(SelectedConfiguration.ID))
            ' Again shows the approval rows of the lowest-ID invoice, leaving out Geannuleerd
            ' rows.
            Dim updatedapproveinvoicelist As List(Of WorkflowApproveInvoice) = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(InvoiceCollection.FirstOrDefault.ID, True, True, f2kadminid, False)
            For Each tmpapp In updatedapproveinvoicelist.Where(Function(x) Not x.ApprovalStatus = SELVINIA.Enums.Enums.ApproveInvoiceStatus.Geannuleerd)
                ApproveInvoiceCollection.Add(tmpapp)
            Next
        End If
        If ApproveInvoiceCollectionView Is Nothing Then
            ApproveInvoiceCollectionView = New CollectionViewSource With {.Source = ApproveInvoiceCollection}
        End If
        SplashScreenService.HideSplashScreen()
    End Sub
    ''' <summary>
    ''' With ClearList True this only empties the approval-row grid. Otherwise it reloads the
    ''' non-cancelled rows for the given invoice. It does not create ApproveInvoiceCollectionView,
    ''' so it relies on a loader having run first if a view is needed.
    ''' </summary>
    Public Sub GetApproveInvoiceRows(InvoiceID As Long, ClearList As Boolean)
        ApproveInvoiceCollection.Clear()
        If Not ClearList Then
            Dim f2kadminid As Long = WorkflowService.GetSELVINIAAdminID(CInt(SelectedConfiguration.ID))
            Dim updatedapproveinvoicelist As List(Of WorkflowApproveInvoice) = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(InvoiceID, True, True, f2kadminid, False)
            For Each tmpapp In updatedapproveinvoicelist.Where(Function(x) Not x.ApprovalStatus = SELVINIA.Enums.Enums.ApproveInvoiceStatus.Geannuleerd)
                ApproveInvoiceCollection.Add(tmpapp)
            Next
        End If
    End Sub
#Region "Tab counts"
    ''' <summary>
    ''' SetProperty stores the value and raises the change notification for the property named by
    ''' the lambda.
    ''' </summary>
    Public Property CountAllInvoices As Integer
        Get
            Return _countallinvoices
        End Get
        Set
            SetProperty(_countallinvoices, Value, Function() CountAllInvoices)
        End Set
    End Property
    Public Property CountApproved As Integer
        Get
            Return _countapproved
        End Get
        Set
            SetProperty(_countapproved, Value, Function() CountApproved)
        End Set
    End Property
    Public Property CountDisapproved As Integer
        Get
            Return _countdisapproved
        End Get
        Set
            SetProperty(_countdisapproved, Value, Function() CountDisapproved)
        End Set
    End Property
    Public Property CountInProgress As Integer
        Get
            Return _countinprogress
        End Get
        Set
            SetProperty(_countinprogress, Value, Function() CountInProgress)
        End Set
    End Property
    Public Property CountNotStarted As Integer
        Get
            Return _countnotstarted
        End Get
        Set
            SetProperty(_countnotstarted, Value, Function() CountNotStarted)
        End Set
    End Property
    Public Property CountDatePassed As Integer
        Get
            Return _countdatepassed
        End Get
        Set
            SetProperty(_countdatepassed, Value, Function() CountDatePassed)
        End Set
    End Property
    ''' <summary>
    ''' Nothing in this file assigns CountAllProcessed, so its value comes only from other callers.
    ''' </summary>
    Public Property CountAllProcessed As Integer
        Get
            Return _countallprocessed
        End Get
        Set
            SetProperty(_countallprocessed, Value, Function() CountAllProcessed)
        End Set
    End Property
#End Region
End Class
End Namespace
