Imports System.IO

Namespace ElnetoShared

    ''' <summary>
    ''' Appends a line to the log file that the settings name (ElnetoSoftware/LogFilePathName, else
    ''' ElnetoSoftwareLog.txt in the app data folder) when logging is wanted
    ''' (ElnetoSoftware/LoggingWanted) or the message is forced.
    ''' </summary>
    Public Class CLog

        Public Sub SaveMessage(ByVal section As String, ByVal functionName As String, ByVal msg As String, ByVal forceIt As Boolean)
            Dim appTitle As String = CYSUtil.YSUtil_GetAppTitle()
            If Not forceIt AndAlso Not CBool(GetSetting(appTitle, "ElnetoSoftware", "LoggingWanted", "False")) Then
                Exit Sub
            End If

            Dim logFile As String = GetSetting(appTitle, "ElnetoSoftware", "LogFilePathName", "")
            If logFile = "" Then
                logFile = CYSUtil.YSUtil_GetAppDataFolder(False) & "ElnetoSoftwareLog.txt"
            End If

            SyncLock GetType(CLog)
                File.AppendAllText(logFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & section & "." & functionName & ": " & msg & Environment.NewLine)
            End SyncLock
        End Sub

    End Class

End Namespace
