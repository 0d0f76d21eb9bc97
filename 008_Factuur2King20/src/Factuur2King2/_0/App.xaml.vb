' Makes the application single-instance per user session. A named mutex tells a later launch that
' an instance already runs. That later launch sets a shared auto-reset event and shuts down, while
' the first instance's background thread waits on the event and brings its main window forward.
' Startup then applies the theme, the Dutch culture and the Dutch grid and editor localizers,
' fills the logging fields and enables file logging. Exceptions that escape on any thread or on
' the UI dispatcher follow one sequence: event log and message, license release, telemetry, then
' shutdown.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports SELVINIA.Helpers
Imports SELVINIA.Common.Singletons
Imports System.IO
Imports System.Threading.Thread
Imports System.Threading
Imports SELVINIA.Enums
Imports System.Reflection
Imports System.Security.Cryptography

Namespace Factuur2King2._0
Public Class App

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The "Local\" prefix keeps these kernel objects inside the current session. Backslashes in
    ''' the user name become slashes because a backslash after the prefix would be read as a
    ''' namespace separator.
    ''' </summary>
    Private UniqueEventName As String = $"Local\LanvaNo.SELVINIA.Factuur2King20#event#{Environment.UserName.Replace("\", "/")}"
    Private UniqueMutexName As String = $"Local\LanvaNo.SELVINIA.Factuur2King20#mutex#{Environment.UserName.Replace("\", "/")}"
    ''' <summary>
    ''' Shared between the starting instance, which sets it, and the listener thread of the running
    ''' instance, which waits on it.
    ''' </summary>
    Private eventWaitHandle As EventWaitHandle
    Private mutex As Mutex

    Protected Overrides Sub OnStartup(ByVal e As System.Windows.StartupEventArgs)
        MyBase.OnStartup(e)
        Dim createdNew As Boolean
        ' Create (i.e. get a reference to) a mutex. 

        ' If the mutex was created by this call, createdNew is set to 
        ' true; if the mutex already existed (in other words, this is
        ' _not_ the first instance of this application), createdNew is
        ' false. The mutex is created with initial ownership being taken
        ' by this thread, so there is no race condition with other
        ' instances when initially creating the mutex. 
        mutex = New Mutex(True, UniqueMutexName, createdNew)

        ' Create (i.e. get a reference to) an event.
        eventWaitHandle = New EventWaitHandle(False, EventResetMode.AutoReset, UniqueEventName)


        ' prevent the mutex from being  garbage collected.
        ' The mutex will be released (because it is owned
        ' by this thread) when this thread exits.
        GC.KeepAlive(mutex)

        If Not createdNew Then
            ' We are not the first instance, signal the waiting thread
            ' and shutdown.

            eventWaitHandle.[Set]()
            ' Shutdown only requests the exit and returns, so the setup code below still runs in
            ' this instance before it closes.
            Shutdown()

        ElseIf createdNew Then
            ' WaitOne blocks until another launch sets the event. Because the event is auto-reset,
            ' each signal wakes the loop once. BeginInvoke moves the window call onto the UI
            ' thread, since WPF windows may only be touched there.
            Dim listenThread As New Thread(New ThreadStart(
                Sub()
                    While eventWaitHandle.WaitOne()
                        Application.Current.Dispatcher _
                                  .BeginInvoke(
                                       Sub() CType(Application.Current.MainWindow, MainWindow).BringToForeground())
                    End While
                End Sub))
            ' The wait loop never ends on its own. Marking the thread as background keeps it from
            ' holding the process open after the UI exits.
            listenThread.IsBackground = True
            listenThread.Start()
        End If
        ThemeManager.ApplicationThemeName = "Office2013"
        ' The converters format numbers through this thread culture, so amounts show with Dutch
        ' separators.
        CurrentThread.CurrentCulture = New Globalization.CultureInfo("nl-NL")
        CurrentThread.CurrentUICulture = New Globalization.CultureInfo("nl-NL")

        Dim currentDomain = AppDomain.CurrentDomain
        ' Covers exceptions on any thread. UI-thread exceptions are also caught by
        ' App_DispatcherUnhandledException below.
        AddHandler currentDomain.UnhandledException, AddressOf Me.CurrentDomain_UnhandledException
        DevExpress.Utils.Localization.XtraLocalizer(Of DevExpress.Xpf.Core.DXMessageBoxStringId).Active = New DutchMessageBox()
        DevExpress.Xpf.Editors.EditorLocalizer.Active = New DutchFilterControl()
        DevExpress.Utils.Localization.XtraLocalizer(Of DevExpress.Xpf.Grid.GridControlStringId).Active =
            New DutchFilterGrid()

        ' These fields are filled before EnableFileLogging runs, so file logging starts with
        ' version, build, location and database type already set.
        Logging.version = SELVINIAVersion.Instance.SELVINIAName
        Logging.build = My.Application.Info.Version.ToString()
        Logging.location = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)
        Logging.database = SELVINIAVersion.Instance.DBType.ToString

        ' The setting takes precedence. The /LOG argument is checked only when the setting is off.
        ' An empty string is passed when no location is configured.
        If My.Settings.LoggingEnabled Then
            If Not String.IsNullOrWhiteSpace(My.Settings.LoggingLocation) Then
                Logging.EnableFileLogging(My.Settings.LoggingLocation)
            Else
                Logging.EnableFileLogging("")
            End If
        Else
            For Each item In e.Args
                If item = ("/LOG") Then
                    Logging.EnableFileLogging("")
                End If
            Next
        End If
    End Sub

    Private Sub SendCrashLogToApplicationInsights(ByVal unhandledexception As Exception)
        ' Nothing is sent when anonymized logging is on. Any failure during sending is swallowed
        ' so the crash handlers still reach the license release and shutdown.
        If unhandledexception IsNot Nothing AndAlso Not SupportSettings.AnonimizeLogging() Then
            Try
                Dim ti As New Dictionary(Of String, String)
                ti.Add("version", SELVINIAVersion.Instance.SELVINIAName)
                ti.Add("build", My.Application.Info.Version.ToString())
                ' Each call runs its own WMI query, so four queries are made here.
                ti.Add("windows", GetWindowsInformation("Caption"))
                ti.Add("windowsversion", GetWindowsInformation("Version"))
                ti.Add("architecture", GetWindowsInformation("OSArchitecture"))
                ti.Add("memoryfree", GetWindowsInformation("FreePhysicalMemory"))
                ti.Add("dbtype", SELVINIAVersion.Instance.DBType.ToString())
                ti.Add("location", Path.GetDirectoryName(Assembly.GetEntryAssembly().Location))
                ti.Add("license", GetLicenseCode())
                ti.Add("licenseoptions", GetLicenseOptions())

                Dim tc As New Microsoft.ApplicationInsights.TelemetryClient()
                tc.InstrumentationKey = "YOUR-INSTRUMENTATION-KEY"
                tc.TrackException(unhandledexception, ti, Nothing)

                ' Flush pushes buffered telemetry out right away, because the process shuts down
                ' straight after the handlers call this.
                tc.Flush()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads one property of the first Win32_OperatingSystem object; the name is used both in the
    ''' query and in the lookup. For "Caption", an empty result falls back to Environment.OSVersion.
    ''' Other properties may come back as Nothing. Any exception yields "".
    ''' </summary>
    Private Function GetWindowsInformation(PropertyValue As String) As String
        Try
            Dim result = (From x In New Management.ManagementObjectSearcher(
                $"SELECT {PropertyValue} FROM Win32_OperatingSystem").Get().OfType(Of Management.ManagementObject)()
                Select x.GetPropertyValue(PropertyValue)).FirstOrDefault()
            If PropertyValue = "Caption" Then
                Return If(String.IsNullOrWhiteSpace(result?.ToString), Environment.OSVersion.ToString(),
                          result?.ToString)
            Else
                Return result?.ToString
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns "unknown" unless a Licensing instance exists. It returns that instance's
    ''' LicenseUserName even when the name is empty, and exceptions leave "unknown".
    ''' </summary>
    Private Function GetLicenseCode() As String
        Dim result = "unknown"

        Try
            Dim lic = Licensing.Instance
            If lic IsNot Nothing Then
                result = lic.LicenseUserName
            End If
        Catch ex As Exception
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns the shared LicenseOptions only when an instance exists and the options are not
    ''' blank. Otherwise it returns "unknown".
    ''' </summary>
    Private Function GetLicenseOptions() As String
        Dim result = "unknown"

        Try
            Dim lic = Licensing.Instance
            If lic IsNot Nothing Then
                If Not String.IsNullOrWhiteSpace(Licensing.LicenseOptions) Then
                    Return Licensing.LicenseOptions
                End If
            End If
        Catch ex As Exception
        End Try

        Return result
    End Function

    Private Sub OnAppStartup_UpdateThemeName(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs)

        ApplicationThemeHelper.UpdateApplicationThemeName()
    End Sub

    ''' <summary>
    ''' This handler can run on a worker thread. The user sees the detailed message only when the
    ''' event log source exists; if the source check or the write throws, a fallback message shows
    ''' the full exception text instead. The license release and the telemetry follow either way.
    ''' </summary>
    Public Async Sub CurrentDomain_UnhandledException(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        ' ExceptionObject is typed Object. This assignment assumes it holds an Exception.
        Dim Exception As Exception = args.ExceptionObject
        Dim errorMessage As String = Exception.ToString

        Try
            If EventLog.SourceExists("Factuur2King 2.0") Then
                EventLog.WriteEntry("Factuur2King 2.0", errorMessage, EventLogEntryType.Error, 1)

                MessageBox.Show(
                    String.Format(
                        "Er heeft zich een onbekende fout voorgedaan in Factuur2King met de omschrijving ""{0}"".{1}{1}Deze fout is vastgelegd in het Toepassing logboek van Windows. Maak een screenshot van de foutmelding of kopieer de inhoud van de foutmelding met de CTRL+C sneltoets en plak deze in een e-mail of tekstdocument.{1}{1}Neem contact op met uw systeembeheerder of de King helpdesk voor verdere hulp.",
                        Exception.Message, vbNewLine), "Onbekende fout", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(
                String.Format(
                    "Er heeft zich een onbekende fout voorgedaan in Factuur2King. Neem contact op met uw systeembeheerder of de King helpdesk. Maak een screenshot van de foutmelding of kopieer de inhoud van deze foutmelding met de CTRL+C sneltoets en plak deze in een e-mail of tekstdocument.{0}{0}{1}",
                    vbNewLine, errorMessage), "Onbekende fout", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Try
            ' Failures here are swallowed so that telemetry and shutdown still happen.
            Licensing.ReleaseFloatingLicense()
        Catch ex As Exception
        End Try

        SendCrashLogToApplicationInsights(Exception)

        ' Dispatcher.Invoke runs Shutdown on the UI thread, because this handler may have been
        ' raised elsewhere.
        Dispatcher.Invoke(Sub() Shutdown())
    End Sub

    ''' <summary>
    ''' Handles exceptions thrown on the UI thread with the same sequence as the domain handler.
    ''' </summary>
    Private Async Sub App_DispatcherUnhandledException(ByVal sender As Object,
                                                       ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        Dim exc As Exception = e.Exception

        Dim errorMessage As String = exc.ToString()

        Try
            If EventLog.SourceExists("Factuur2King 2.0") Then
                EventLog.WriteEntry("Factuur2King 2.0", errorMessage, EventLogEntryType.Error, 1)

                MessageBox.Show(
                    String.Format(
                        "Er heeft zich een onbekende fout voorgedaan in Factuur2King met de omschrijving ""{0}"".{1}{1}Deze fout is vastgelegd in het Toepassing logboek van Windows. Maak een screenshot van de foutmelding of kopieer de inhoud van de foutmelding met de CTRL+C sneltoets en plak deze in een e-mail of tekstdocument.{1}{1}Neem contact op met uw systeembeheerder of de King helpdesk voor verdere hulp.",
                        exc.Message, vbNewLine), "Onbekende fout", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(
                String.Format(
                    "Er heeft zich een onbekende fout voorgedaan in Factuur2King. Neem contact op met uw systeembeheerder of de King helpdesk. Maak een screenshot van de foutmelding of kopieer de inhoud van deze foutmelding met de CTRL+C sneltoets en plak deze in een e-mail of tekstdocument.{0}{0}{1}",
                    vbNewLine, exc), "Onbekende fout", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Try
            Licensing.ReleaseFloatingLicense()
        Catch ex As Exception
        End Try

        SendCrashLogToApplicationInsights(exc)

        ' Setting Handled stops WPF's default crash behaviour, so the explicit Shutdown that
        ' follows ends the application.
        e.Handled = True
        Shutdown()
    End Sub

End Class
End Namespace
