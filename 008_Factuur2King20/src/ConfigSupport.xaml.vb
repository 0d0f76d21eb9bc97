' Shows the logging options when the page loads and applies them when it unloads. On unload it
' saves the enable flag and folder to application settings and passes the anonymise choice to
' Model.KingConfig. It then starts or stops file logging to match the saved flag. Starting logging
' writes a short header with the product name, build, install folder and database type.
Imports System.Windows
Imports log4net
Imports System.Windows.Controls
Imports SELVINIA.Common
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Helpers

Public Class ConfigSupport

    ''' <summary>
    ''' A shared logger named after the type's full name; it is used only to write the header when
    ''' file logging is switched on.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(ConfigSupport).ToString)


    Private Sub ConfigSupport_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The controls are filled from My.Settings and SupportSettings here and read back on
        ' unload, so changes take effect only when the page is left.
        chkEnableLogging.IsChecked = My.Settings.LoggingEnabled
        txtLoggingLocation.Text = My.Settings.LoggingLocation

        chkAnonimizeLogging.IsChecked = SupportSettings.AnonimizeLogging

    End Sub

    Private Sub ConfigSupport_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

        ' IsChecked is a nullable Boolean, so .Value requires the checkbox to hold True or False;
        ' a three-state Nothing would throw InvalidOperationException.
        My.Settings.LoggingEnabled = chkEnableLogging.IsChecked.Value
        My.Settings.LoggingLocation = txtLoggingLocation.Text
        ' Settings are saved before the logging switch below, which reads LoggingEnabled and
        ' LoggingLocation back from the values just written.
        My.Settings.Save()

        ' log anonomyliztion
        Dim kc As New Model.KingConfig
        kc.SetAnonimizeLogging(chkAnonimizeLogging.IsChecked.Value)

        If My.Settings.LoggingEnabled Then
            'enable logging
            If Not Logging.IsLoggingEnabled() Then
                ' A blank or whitespace-only folder falls back to the parameterless overload
                ' rather than passing an empty path.
                If Not String.IsNullOrWhiteSpace(My.Settings.LoggingLocation) Then
                    Logging.EnableFileLogging(My.Settings.LoggingLocation)
                Else
                    Logging.EnableFileLogging()
                End If

                ' The header is written only when logging goes from off to on, so leaving the page
                ' while logging already runs does not repeat it.
                _logger.Info("Versie: " & SELVINIAVersion.Instance.SELVINIAName)
                _logger.Info("Build: " & My.Application.Info.Version.ToString)
                _logger.Info("Locatie: " & My.Application.Info.DirectoryPath)
                _logger.Info("Database: " & SELVINIAVersion.Instance.DBType.ToString)


            End If
        Else
            'disable logging
            If Not My.Settings.LoggingEnabled Then
                ' Disabling is skipped when logging is not active, and the same folder rule as for
                ' enabling picks the overload.
                If Logging.IsLoggingEnabled() Then
                    If Not String.IsNullOrWhiteSpace(My.Settings.LoggingLocation) Then
                        Logging.DisableFileLogging(My.Settings.LoggingLocation)
                    Else
                        Logging.DisableFileLogging()
                    End If

                End If
            End If
        End If

    End Sub
End Class
