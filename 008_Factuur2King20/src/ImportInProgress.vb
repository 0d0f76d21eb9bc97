Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
''' <summary>
''' Stops two imports into one administration at once. Only the MU type takes part; for other types
''' nothing is saved and no import is reported as running.
''' </summary>
Public Class ImportInProgress
    Public Shared Property importinprogress As String

    ''' <summary>
    ''' Kijk of ImportInProgress voor deze administratie al is geset.
    ''' </summary>
    ''' <param name="KingConfiguration"></param>
    ''' <returns></returns>
    Public Shared Function CheckImportInProgress(KingConfiguration As KingConfig) As Boolean
        ' Holds the message for the caller; cleared first so text from an earlier check never
        ' survives a check that returns False.
        importinprogress = ""

        Dim SELVINIAVersion = SELVINIA.Common.Singletons.SELVINIAVersion.Instance
        If SELVINIAVersion.Type = Enums.SELVINIAType.MU Then
            If (KingConfiguration.ImportStartDateTime <> Nothing) Then
                If KingConfiguration.ImportInProgress Then
                    ' Blocks only within one minute of the start. Started at 10:00:00, a check at
                    ' 10:00:45 is refused and one at 10:01:00 passes, so a flag left set expires
                    ' on its own.
                    If KingConfiguration.ImportStartDateTime.AddMinutes(1) > Date.Now Then
                        Try
                            importinprogress = String.Format(String.Format("Er worden op dit moment voor deze administratie al facturen ingelezen,{0}wacht met het opnieuw proberen in te lezen tot {1}.", Environment.NewLine, KingConfiguration.ImportStartDateTime.AddMinutes(1)))
                        Catch ex As Exception
                            importinprogress = String.Format("Er worden op dit moment voor deze administratie al facturen ingelezen,{0}wacht met het opnieuw proberen in te lezen tot deze inlees actie is voltooid.", Environment.NewLine)
                        End Try
                        Return True
                    End If
                End If
            End If
            Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Als de import gereed is wordt ImportInProgress weer vrijgegeven.
    ''' </summary>
    ''' <param name="KingConfiguration"></param>
    Public Shared Sub ResetImportInProgress(KingConfiguration As KingConfig)
        Dim SELVINIAVersion = SELVINIA.Common.Singletons.SELVINIAVersion.Instance
        If SELVINIAVersion.Type = Enums.SELVINIAType.MU Then
            If KingConfiguration.ImportInProgress Then
                KingConfiguration.ImportInProgress = False
                ' Saves only when the in-memory flag is still set. The start time is cleared with
                ' SqlDateTime.MinValue because Date's default lies below the range a SqlDateTime
                ' can hold.
                KingConfig.SaveImportInProgressStatus(KingConfiguration.ID, KingConfiguration.ImportInProgress, CDate(System.Data.SqlTypes.SqlDateTime.MinValue))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Alvorens de inlees actie te starten, worden sourcefiles gekopieerd naar de importfolders. 
    ''' Om te voorkomen dat er meerdere instanties van Factuur2King gestart kunnen worden voor dezelfde administratie wordt ImportInProgress gezet.
    ''' </summary>
    ''' <param name="KingConfiguration"></param>
    Public Shared Sub SetImportInProgress(KingConfiguration As KingConfig)
        Dim SELVINIAVersion = SELVINIA.Common.Singletons.SELVINIAVersion.Instance
        If SELVINIAVersion.Type = Enums.SELVINIAType.MU Then
            ' Sets the flag without checking it, so CheckImportInProgress has to be called first.
            KingConfiguration.ImportInProgress = True
            KingConfiguration.ImportStartDateTime = Date.Now
            KingConfig.SaveImportInProgressStatus(KingConfiguration.ID, KingConfiguration.ImportInProgress, KingConfiguration.ImportStartDateTime)
        End If
    End Sub
End Class
