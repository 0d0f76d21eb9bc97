Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports DevExpress.Data.Filtering
Imports DevExpress.Data.Filtering.Helpers
Imports SELVINIA.Workflow
Imports Xunit

Namespace Workflow
    ''' <summary>
    ''' An amount rule opened in the rules screen and saved unchanged, twice: EditWorkflowRule parses
    ''' the stored text; WorkflowRulesViewModel names WPF types (Mono cannot load it), so the test
    ''' makes SaveWorkflowRule's InvoiceTotal line as it is written; the stored text is evaluated as
    ''' MatchApproversToInvoice evaluates it.
    ''' </summary>
    Public Class WorkflowRulesTests
        <Theory>
        <InlineData("[InvoiceTotal] Between(5000, 25000)")>
        <InlineData("[InvoiceTotal] In (100, 10000)")>
        <InlineData("[InvoiceTotal] Between('1000,50', '25000')")>
        Public Sub ABetweenRuleSavedTwiceStillMatches(Criteria As String)
            For Each Save In {1, 2}
                Dim Part = CriteriaOperator.Parse(Criteria).ToString.Split("["c)(1)
                Criteria = String.Format("{0}[{1}", "", Regex.Replace(Part, "(\d),(?=\d)", "$1.").Replace("'", ""))
            Next

            Assert.True(New ExpressionEvaluator(TypeDescriptor.GetProperties(GetType(TempInvoiceRule)), Criteria).Fit(New TempInvoiceRule With {.InvoiceTotal = 10000D}))
        End Sub
    End Class
End Namespace
