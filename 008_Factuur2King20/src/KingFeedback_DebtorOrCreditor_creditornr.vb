' Gives the caption "Debiteurnr." or "Crediteurnr." depending on the process type of the running
' import; the bound value only decides whether "Onbekend" is shown instead.
Imports System.Globalization
Imports SELVINIA.Enums

Public Class KingFeedback_DebtorOrCreditor_creditornr
    Implements System.Windows.Data.IValueConverter

    #Region "IValueConverter Members"

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then Return "Onbekend"

        ' Plain and UBL sales-invoice imports read as debtor-side; any other process type gets the
        ' creditor label.
        Return If(SELVINIA.Common.Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportSalesInvoice OrElse SELVINIA.Common.Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice, "Debiteurnr.", "Crediteurnr.")
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' UnsetValue tells WPF to skip writing back, keeping the binding one-way.
        Return System.Windows.DependencyProperty.UnsetValue
    End Function

    #End Region
End Class
