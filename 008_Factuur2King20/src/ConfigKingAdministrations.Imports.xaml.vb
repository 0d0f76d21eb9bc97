Imports Infralution.Licensing
Imports System.Data.OleDb
Imports System.Windows.Threading
Imports System.Windows.Controls
Imports SELVINIA.Common
Imports log4net
Imports SELVINIA.Views.Extensions
Imports Microsoft.ApplicationInsights

Partial Public Class ConfigKingAdministrations
    Inherits UserControl

End Class
