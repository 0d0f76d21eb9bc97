''' <summary>
''' Exposes this WPF view's view model through a shared field and, on load, fills its location from
''' the stored database connection string.
''' </summary>
Public Class ConfigDatabaseConfiguration

    Public Shared ViewModel As ViewModel.ConfigDatabaseConfigurationViewModel

    Sub New()
        InitializeComponent()
        ViewModel = Me.DataContext
    End Sub

    Private Sub ConfigDatabaseConfiguration_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Dim databaseLocations = SetDatabaseLocationDialog.GetInstance
        ' Removes the prefix and either file name, so "Data Source=C:\x\Factuur2King.sdf" becomes
        ' "C:\x".
        DirectCast(Me.DataContext, ViewModel.ConfigDatabaseConfigurationViewModel).DatabaseLocation = databaseLocations.DatabaseLocation.Replace("Data Source=", "").Replace("\Factuur2King.sdf", "").Replace("\Factuur2KingMU.sdf", "")
    End Sub

End Class
