' Runs the main window's lifetime. The constructor migrates user settings once after a version
' change. Source initialization restores the saved window placement. Loading forces the layout
' theme and logs environment details. Rendering and each backstage close put a new StartScreen in
' the navigation host, which is emptied while the backstage is open. Closing shuts any open helper
' windows, releases a floating license and saves the placement, ignoring failures so shutdown
' still completes.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports log4net
Imports DevExpress.Xpf.Controls
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.LayoutControl
Imports SELVINIA.Common
Imports SELVINIA.Helpers
Imports Factuur2King20.Extensions

Namespace Factuur2King2._0
Public Class MainWindow
    ''' <summary>
    ''' Shared logger named after the full type name; it is only written to when Logging reports
    ''' logging as enabled.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(MainWindow).ToString())

#Region "Ctor"

    Public Sub New()
        MyBase.New()

        ' The InitializeComponent() call is required to initialize the components on the window.
        InitializeComponent()

        ' The Upgrade() was called only once, when the application is running in recent version first time. 
        If My.Settings.UpdateRequired = True Then
            ' Upgrade copies values from the previous version's user.config. Clearing the flag and
            ' saving afterwards makes this happen only once per new version.
            Settings.Default.Upgrade()

            ' Set UpdateRequired property to False so you only migrate once.
            My.Settings.UpdateRequired = False

            ' Save your user.config.
            My.Settings.Save()
        End If
    End Sub

#End Region

#Region "Deze code wordt uitgevoerd wanneer de gebruiker een bestand neerzet op het icoon in de systemtray"

    ''' <summary>
    ''' A minimized or hidden window is shown and restored before activation, so it becomes visible
    ''' again.
    ''' </summary>
    Public Sub BringToForeground()
        If WindowState = WindowState.Minimized OrElse Visibility = Visibility.Hidden Then
            Show()
            WindowState = WindowState.Normal
        End If

        Activate()
        ' Setting Topmost and clearing it again lifts the window above other applications without
        ' leaving it always on top.
        Topmost = True  ' important
        Topmost = False ' important
        Focus()         ' important
    End Sub

#End Region
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Each helper window type is found by type, and only its first instance is closed. An
        ' InvalidOperationException from Close is swallowed so the remaining steps of shutdown
        ' still run.
        Dim secondScreenWindow As SecondScreen = Application.Current.Windows.OfType(Of SecondScreen)().FirstOrDefault()
        If secondScreenWindow IsNot Nothing Then
            Try
                secondScreenWindow.Close()
            Catch ex As InvalidOperationException
                ' ignore this error
            End Try
        End If

        Dim matchingScreen As CreateNewMatchingScreen = Application.Current.Windows.OfType(Of CreateNewMatchingScreen)().FirstOrDefault()
        If matchingScreen IsNot Nothing Then
            Try
                matchingScreen.Close()
            Catch ex As InvalidOperationException
                ' ignore this error
            End Try
        End If

        Dim valueScreen As CreateNewValueScreen = Application.Current.Windows.OfType(Of CreateNewValueScreen)().FirstOrDefault()
        If valueScreen IsNot Nothing Then
            Try
                valueScreen.Close()
            Catch ex As InvalidOperationException
                ' ignore this error
            End Try
        End If
        Dim keywordScreen As CreateNewKeywordScreen = Application.Current.Windows.OfType(Of CreateNewKeywordScreen)().FirstOrDefault()
        If keywordScreen IsNot Nothing Then
            Try
                keywordScreen.Close()
            Catch ex As InvalidOperationException
                ' ignore this error
            End Try
        End If

        ' Release license if we have been using one.
        Try
            ' Any failure here is ignored so a licensing problem cannot block closing.
            Licensing.ReleaseFloatingLicense()
        Catch ex As Exception
        End Try


        Try
            ' The placement stored here is read back in OnSourceInitialized on the next start.
            Settings.Default.MainWindowPlacement = Me.GetPlacement()
            Settings.Default.Save()
        Catch ex As Exception
            'Nothing at the moment. 
        End Try


    End Sub


    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' This runs once the window's native handle exists, which applying a placement needs.
        Me.SetPlacement(Settings.Default.MainWindowPlacement)
    End Sub


#Region "Theme setten"
    ''' <summary>
    ''' Forces the static constructor of every exported type in the assembly to run now instead of
    ''' on first use.
    ''' </summary>
    Private Shared Sub RunTypeInitializers(a As Assembly)
        For Each t In a.GetExportedTypes()
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(t.TypeHandle)
        Next
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The DevExpress layout assembly's types are initialized before the theme is applied
        ' through a throwaway TileLayoutControl.
        RunTypeInitializers(Assembly.GetAssembly(GetType(LayoutControl)))
        ThemeManager.SetTheme(New TileLayoutControl(), Theme.MetropolisLight)

        'klein bugje in devexpress,indien we de eerste keer starten
        'dan toolt de backstageviewcontrol het laatste event uit de DBConfiguratie waardoor we niet verder kunnen.
        ConfiguratieTabs.IsOpen = False

        If Logging.IsLoggingEnabled() Then
            _logger.Info("Versie: " + Singletons.SELVINIAVersion.Instance.SELVINIAName)
            _logger.Info("Build: " + My.Application.Info.Version.ToString)
            _logger.Info("Locatie: " + My.Application.Info.DirectoryPath)
            _logger.Info("Database: " + Singletons.SELVINIAVersion.Instance.DBType.ToString)
        End If
    End Sub

#End Region
    Private Sub MainWindow_ContentRendered(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ContentRendered
        Me.MainWindowViewNavigation.Content = New StartScreen()
        ' The background image is released once real content has been rendered.
        MainWindowBG.Source = Nothing
    End Sub

    Private Sub Test_BackstageClosed(ByVal sender As Object, ByVal e As EventArgs) Handles Test.BackstageClosed
        Me.MainWindowViewNavigation.Content = New StartScreen()
    End Sub

    Private Sub ConfiguratieTabs_SelectedTabChanged(sender As Object, e As DevExpress.Xpf.Ribbon.RibbonPropertyChangedEventArgs) Handles ConfiguratieTabs.SelectedTabChanged
        ' Only leaving the tab named KingAdministratiesTab triggers the start screen's check for
        ' edited configuration; the first selection has no old tab and is skipped.
        If (Not e.OldValue Is Nothing) Then
            Dim tabOld As DevExpress.Xpf.Ribbon.BackstageItem = DirectCast(e.OldValue, DevExpress.Xpf.Ribbon.BackstageItem)
            If (tabOld.Name = "KingAdministratiesTab") Then
                StartScreen.ViewModel.HasConfigBeenEditedChecks(True)
            End If

        End If

    End Sub


    Private Sub Test_BackstageOpened(ByVal sender As Object, ByVal e As EventArgs) Handles Test.BackstageOpened
        ' The navigation host stays empty while the backstage is open; BackstageClosed puts a new
        ' StartScreen back.
        Me.MainWindowViewNavigation.Content = Nothing
    End Sub
End Class
End Namespace
