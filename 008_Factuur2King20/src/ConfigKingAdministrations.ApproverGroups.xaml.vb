' Code-behind handlers remove and add workflow approver groups on the administration selected in
' the ConfigKingAdministrationsViewModel held as DataContext, editing
' SelectedAdmin.WorkflowApproverGroupList directly.
#Region "Usings"

Imports System.Windows
Imports System.Windows.Controls

Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.LayoutControl
Imports log4net
Imports SELVINIA.Common.Model

#End Region

''' <summary>
''' Config screen for adding/configuring Exact King Administration links
''' </summary>
''' <remarks></remarks>
Partial Public Class ConfigKingAdministrations
    Inherits System.Windows.Controls.UserControl


    Private Sub RemoveApproverGroup_Click(sender As Object, e As RoutedEventArgs)

        Dim vm As ViewModel.ConfigKingAdministrationsViewModel = CType(Me.DataContext, ViewModel.ConfigKingAdministrationsViewModel)
        ' The clicked button's Tag holds the group ID as text, so Tag "7" selects the first group
        ' whose ID is 7.
        Dim RemoveItem = vm.AdministrationCollection.SelectedAdmin.WorkflowApproverGroupList.FirstOrDefault(Function(x) x.ID = CInt(CType(e.Source, System.Windows.Controls.Button).Tag.ToString))
        vm.AdministrationCollection.SelectedAdmin.WorkflowApproverGroupList.Remove(RemoveItem)
        ' IsDirty is set only on removal; adding a group below leaves it unchanged.
        vm.AdministrationCollection.SelectedAdmin.IsDirty = True

    End Sub

    Private Sub MyComboBox_ProcessNewValue(sender As Object, e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs)

        Dim vm As ViewModel.ConfigKingAdministrationsViewModel = CType(Me.DataContext, ViewModel.ConfigKingAdministrationsViewModel)


        ' A name that already exists is ignored without setting Handled, so no duplicate group is
        ' added.
        If vm.AdministrationCollection.SelectedAdmin.WorkflowApproverGroupList.Any(Function(x) x.Name = e.DisplayText) Then
            Exit Sub
        End If

        Dim Note As New WorkflowApproverGroup
        ' Each new group gets a fresh GUID string as GroupId and is tied to the selected admin's
        ' workflow through WFGUID.
        Note.GroupId = Guid.NewGuid.ToString()
        Note.WorkflowGuid = vm.AdministrationCollection.SelectedAdmin.WFGUID
        Note.Name = e.DisplayText
        vm.AdministrationCollection.SelectedAdmin.WorkflowApproverGroupList.Add(Note)

        e.Handled = True

    End Sub

End Class
