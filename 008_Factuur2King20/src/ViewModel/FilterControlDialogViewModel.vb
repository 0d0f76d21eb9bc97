' Holds a DevExpress filter criterion for a filter dialog to bind to, with changes announced
' through SetProperty; the constructor seeds it with a fixed preset.
Imports DevExpress.Data.Filtering
Imports DevExpress.Mvvm


Namespace ViewModel

    Public Class FilterControlDialogViewModel
        Inherits DevExpress.Mvvm.ViewModelBase

#Region " Properties "
        Private _FilterCriteria As CriteriaOperator
        Public Property FilterCriteria As CriteriaOperator
            Get
                Return _FilterCriteria
            End Get
            Set(value As CriteriaOperator)
                SetProperty(_FilterCriteria, value, Function() FilterCriteria)
            End Set
        End Property
#End Region

#Region " Ctor "

        Sub New()
            Dim criteriastring As String = "[CreditorNumber] = '17004032' And [InvoiceTotal] > '70'"
            Dim parameters As OperandValue() = Nothing
            ' Parsing turns the text into a criteria tree of two conditions joined by And; because
            ' no parameters are passed, the values must sit inline as literals.
            FilterCriteria = CriteriaOperator.Parse(criteriastring, parameters)
        End Sub

#End Region

    End Class

End Namespace
