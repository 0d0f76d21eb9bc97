Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Data.Filtering

''' <summary>
''' Filter editor of the workflow rules: the criteria are edited as text (e.g. [InvoiceTotal] &gt; 70
''' And [CreditorNumber] = '1001'); ApplyFilter parses the text into FilterCriteria, which views
''' bind to their view model's criteria. The mapping names, the field source, the level and the
''' filter path are kept as the views set or bind them.
''' </summary>
Public Class MyFilterControl
    Inherits TextBox

    Public Shared ReadOnly FilterCriteriaProperty As DependencyProperty = DependencyProperty.Register("FilterCriteria", GetType(CriteriaOperator), GetType(MyFilterControl),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnFilterCriteriaChanged))
    Public Shared ReadOnly SourceCollectionProperty As DependencyProperty = DependencyProperty.Register("SourceCollection", GetType(Object), GetType(MyFilterControl))
    Public Shared ReadOnly LevelProperty As DependencyProperty = DependencyProperty.Register("Level", GetType(Object), GetType(MyFilterControl))
    Public Shared ReadOnly CurrentFilterPathProperty As DependencyProperty = DependencyProperty.Register("CurrentFilterPath", GetType(Object), GetType(MyFilterControl),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Property MappingType As String
    Public Property FieldNamePropertyName As String
    Public Property DisplayNamePropertyName As String
    Public Property CriteriaPropertyName As String

    Public Property FilterCriteria As CriteriaOperator
        Get
            Return CType(GetValue(FilterCriteriaProperty), CriteriaOperator)
        End Get
        Set(value As CriteriaOperator)
            SetValue(FilterCriteriaProperty, value)
        End Set
    End Property

    Public Property SourceCollection As Object
        Get
            Return GetValue(SourceCollectionProperty)
        End Get
        Set(value As Object)
            SetValue(SourceCollectionProperty, value)
        End Set
    End Property

    Public Property Level As Object
        Get
            Return GetValue(LevelProperty)
        End Get
        Set(value As Object)
            SetValue(LevelProperty, value)
        End Set
    End Property

    Public Property CurrentFilterPath As Object
        Get
            Return GetValue(CurrentFilterPathProperty)
        End Get
        Set(value As Object)
            SetValue(CurrentFilterPathProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Empty text gives no criteria; text that is no valid criteria throws.
    ''' </summary>
    Public Sub ApplyFilter()
        FilterCriteria = CriteriaOperator.Parse(Text)
    End Sub

    Private Shared Sub OnFilterCriteriaChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, MyFilterControl).Text = If(e.NewValue Is Nothing, "", e.NewValue.ToString())
    End Sub

End Class
