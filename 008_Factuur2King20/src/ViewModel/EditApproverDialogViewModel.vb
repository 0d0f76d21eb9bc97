' Backs a dialog for editing one workflow approver. When a parameter arrives, it loads that
' approver (or a blank one), copies its fields into a shared singleton, loads the approver groups
' for its KingConfigID into a shared list, and exposes the single record through a shared
' CollectionViewSource. Edits to that record are copied back to the singleton through item
' property-change notifications. Adding a group goes through a shared function that saves it and
' reloads the group list onto the current record.
Imports DevExpress.Mvvm
Imports System.ComponentModel
Imports System.Windows.Data

Imports SELVINIA.Common.Converters
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Helpers

Imports SELVINIA.Enums.Enumerations

Namespace ViewModel
    Public Class EditApproverDialogViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Shared, so every instance writes into the same singleton object.
        ''' </summary>
        Private Shared approver As WorkflowApprover

#Region "Properties"

        ''' <summary>
        ''' Shared so the shared group-adding function can reach the current record through its
        ''' View.
        ''' </summary>
        Public Shared Property WorkflowApproverCollectionView As CollectionViewSource

        ''' <summary>
        ''' Holds exactly one approver after OnParameterChanged, because that method clears the
        ''' collection before adding.
        ''' </summary>
        Public WithEvents WorkflowApproverCollection As FullyObservableCollection(Of WorkflowApprover)

        ''' <summary>
        ''' Shared group list, cleared and refilled after each parameter change and after each group
        ''' add.
        ''' </summary>
        Public Shared WithEvents WorkflowApproverGroupCollection As FullyObservableCollection(Of WorkflowApproverGroup) = New FullyObservableCollection(Of WorkflowApproverGroup)

        Public Sub New()
            WorkflowApproverCollection = New FullyObservableCollection(Of WorkflowApprover)

            approver = WorkflowApproverSigleton.Instance

            Dim myWorkflowApproverCollectionView As New CollectionViewSource()
            myWorkflowApproverCollectionView.Source = WorkflowApproverCollection
            WorkflowApproverCollectionView = myWorkflowApproverCollectionView
        End Sub

#End Region

#Region "Workflow Approvers Interface Methods"

        ''' <summary>
        ''' Only the parameter's ID is used. A fresh copy is fetched from the database, and Nothing
        ''' yields a new blank approver instead.
        ''' </summary>
        Protected Overrides Sub OnParameterChanged(parameter As Object)
            MyBase.OnParameterChanged(parameter)

            Dim myWorkflowApprover As WorkflowApprover = parameter

            Dim myWorkflowApproverFromDB As WorkflowApprover

            If parameter IsNot Nothing Then
                myWorkflowApproverFromDB = WorkflowApprover.GetWorkflowApproverByID(CInt(myWorkflowApprover.ID))
            Else
                myWorkflowApproverFromDB = New WorkflowApprover
            End If

            ' Fields are copied one by one so the singleton keeps its identity for any code that
            ' already holds it.
            approver.ID = myWorkflowApproverFromDB.ID
            approver.KingConfigID = myWorkflowApproverFromDB.KingConfigID
            approver.WorkflowApproverApproverGroup = myWorkflowApproverFromDB.WorkflowApproverApproverGroup
            approver.WorkflowApproverEmail = myWorkflowApproverFromDB.WorkflowApproverEmail
            approver.WorkflowApproverName = myWorkflowApproverFromDB.WorkflowApproverName

            WorkflowApproverGroupCollection.Clear()
            For Each myApproverGroup As WorkflowApproverGroup In WorkflowApproverGroup.GetWorkflowApproverGroupsByKingConfigID(myWorkflowApproverFromDB.KingConfigID)
                WorkflowApproverGroupCollection.Add(myApproverGroup)
            Next

            ' The record gets the shared list by reference, so later reloads of that list show up
            ' on it without reassigning it.
            myWorkflowApproverFromDB.WorkflowApproverGroupCollection = WorkflowApproverGroupCollection

            WorkflowApproverCollection.Clear()
            WorkflowApproverCollection.Add(myWorkflowApproverFromDB)

            If WorkflowApproverCollectionView Is Nothing Then
                Dim myWorkflowApproverCollectionView As New CollectionViewSource()
                myWorkflowApproverCollectionView.Source = WorkflowApproverCollection
                WorkflowApproverCollectionView = myWorkflowApproverCollectionView
            Else
                WorkflowApproverCollectionView.Source = WorkflowApproverCollection
            End If

            ' MoveCurrentToFirst makes the single record the CurrentItem. Both the group-adding
            ' function and the property-changed handler read CurrentItem.
            WorkflowApproverCollectionView.View.Refresh()
            WorkflowApproverCollectionView.View.MoveCurrentToFirst()
        End Sub

        ''' <summary>
        ''' OnParameterChanged must have run first, so that CurrentItem is a WorkflowApprover.
        ''' Groups are reloaded by the KingConfigID of the group returned from the add call.
        ''' </summary>
        Public Shared Function AddWorkflowApproverGroupForKingConfigID(ByVal approvergroup As WorkflowApproverGroup) As WorkflowApproverGroup
            approvergroup = WorkflowApproverGroup.AddWorkflowApproverGroupForKingConfigID(approvergroup)

            WorkflowApproverGroupCollection.Clear()
            For Each myApproverGroup As WorkflowApproverGroup In WorkflowApproverGroup.GetWorkflowApproverGroupsByKingConfigID(approvergroup.KingConfigID)
                WorkflowApproverGroupCollection.Add(myApproverGroup)
            Next

            CType(WorkflowApproverCollectionView.View.CurrentItem, WorkflowApprover).WorkflowApproverGroupCollection = WorkflowApproverGroupCollection
            WorkflowApproverCollectionView.View.Refresh()

            Return approvergroup
        End Function

        ''' <summary>
        ''' Copies each edited field to the singleton by matching the property name. Property names
        ''' not listed here are ignored. The value is read from CurrentItem rather than sender,
        ''' which matches because the collection holds one item.
        ''' </summary>
        Private Sub WorkflowApproverCollection_ItemPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles WorkflowApproverCollection.ItemPropertyChanged

            If e.PropertyName = "ID" Then
                approver.ID = CType(WorkflowApproverCollectionView.View.CurrentItem, WorkflowApprover).ID
            End If

            If e.PropertyName = "KingConfigID" Then
                approver.KingConfigID = CType(WorkflowApproverCollectionView.View.CurrentItem, WorkflowApprover).KingConfigID
            End If

            If e.PropertyName = "WorkflowApproverApproverGroup" Then
                approver.WorkflowApproverApproverGroup = CType(WorkflowApproverCollectionView.View.CurrentItem, WorkflowApprover).WorkflowApproverApproverGroup
            End If

            If e.PropertyName = "WorkflowApproverEmail" Then
                approver.WorkflowApproverEmail = CType(WorkflowApproverCollectionView.View.CurrentItem, WorkflowApprover).WorkflowApproverEmail
            End If

            If e.PropertyName = "WorkflowApproverName" Then
                approver.WorkflowApproverName = CType(WorkflowApproverCollectionView.View.CurrentItem, WorkflowApprover).WorkflowApproverName
            End If

        End Sub

#End Region

    End Class
End Namespace
