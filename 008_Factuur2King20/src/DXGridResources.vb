Namespace Resources
    ''' <summary>
    ''' Field names the grids of the views use (WorkflowRules.xaml groups the approvers by group name).
    ''' </summary>
    Public Class DXGridResources

        Public Shared ReadOnly Property GroupBy As String = "ApproverGroupName"

    End Class
End Namespace
