''' <summary>
''' Holds three process-wide singletons, each built by Lazy on first access to Instance or
''' GetInstance; Lazy is thread-safe by default. The first holds database settings and builds a SQL
''' Server connection string from them. The second carries state for creating a new relation of type
''' Cred, Deb or Ledger. The third holds an export configuration object. Private constructors force
''' callers onto the shared instance, so values set in one place are seen everywhere.
''' </summary>
Public NotInheritable Class SetSQLDatabaseLocationDialog

    Private Shared ReadOnly lazy As Lazy(Of SetSQLDatabaseLocationDialog) _
        = New Lazy(Of SetSQLDatabaseLocationDialog)(Function() New SetSQLDatabaseLocationDialog())

    Public Shared ReadOnly Property Instance() As SetSQLDatabaseLocationDialog
        Get
            Return lazy.Value
        End Get
    End Property

    Private Sub New()
    End Sub

    Public Property DatabaseServer As String
    Public Property DatabaseUsername As String
    Public Property DatabasePassword As String
    Public Property DatabaseName As String

    ''' <summary>
    ''' The SQL Server connection string of these values. The builder quotes a value that holds a
    ''' separator, such as a password with a semicolon.
    ''' </summary>
    Public ReadOnly Property ConnectionString As String
        Get
            ' Nothing becomes an empty string because the builder's setters reject null. With
            ' PersistSecurityInfo True, the password stays in the string after a connection opens.
            Return New System.Data.SqlClient.SqlConnectionStringBuilder With {
                .DataSource = If(DatabaseServer, ""),
                .InitialCatalog = If(DatabaseName, ""),
                .PersistSecurityInfo = True,
                .UserID = If(DatabaseUsername, ""),
                .Password = If(DatabasePassword, "")
            }.ConnectionString
        End Get
    End Property
End Class

Public NotInheritable Class CreateNewRelation

    Private Shared ReadOnly lazy As Lazy(Of CreateNewRelation) _
        = New Lazy(Of CreateNewRelation)(Function() New CreateNewRelation())

    Public Shared ReadOnly Property Instance() As CreateNewRelation
        Get
            Return lazy.Value
        End Get
    End Property

    Private Sub New()
        ' Because the instance is shared, ScreenClosed starts False and then keeps whatever a
        ' caller last set.
        ScreenClosed = False
    End Sub

    Public Property CreateType As CreateTypeEnum
    Public Property NewlyCreatedValue As String
    Public Property UBLLocation As String

    Public Property ScreenClosed As Boolean

    Public Enum CreateTypeEnum
        Cred
        Deb
        Ledger
    End Enum
End Class

Public NotInheritable Class WorkflowKingConfig

    Private Shared ReadOnly lazy As Lazy(Of WorkflowKingConfig) _
        = New Lazy(Of WorkflowKingConfig)(Function() New WorkflowKingConfig())

    Public Shared ReadOnly Property GetInstance() As WorkflowKingConfig
        Get
            Return lazy.Value
        End Get
    End Property

    Private Sub New()
    End Sub

    Public Property ExportToKingConfig As SELVINIA.Common.Singletons.ExportToKingConfig
End Class
