Imports System.IO
Imports System.Net
Imports XDMessaging

Namespace ElnetoShared

    ''' <summary>
    ''' Talks to the upgrade server, whose address is the setting ElnetoSoftware/UpgradeServerURL
    ''' (by default the upgrade server on this machine).
    ''' </summary>
    Public Class CUpgrade

        Public Const DefaultUpgradeServerURL As String = "http://localhost:8470/"

        ''' <summary>
        ''' Sends the engine's version ("ElnetoSoftwareEngine-v" and its version) and the add-ins with
        ''' their versions (the engine's "; "-separated list) to the server and returns its answer: "No",
        ''' or "|"-separated Key=Value pairs starting with UpgradeAvailable=.
        ''' </summary>
        Public Function IsNewUpgradeAvailableEx(ByVal engineVersion As String, ByVal displayString As String) As String
            Dim url As String = UpgradeServerURL() & "upgrade?engine=" & Uri.EscapeDataString(engineVersion) &
                "&addins=" & Uri.EscapeDataString(displayString)
            Using client As New WebClient
                client.Encoding = System.Text.Encoding.UTF8
                Return client.DownloadString(url).Trim()
            End Using
        End Function

        ''' <summary>
        ''' Fetches the installer at url into the temp folder and starts it. With showProgress the
        ''' caller's "please wait" window is kept painted while the file comes.
        ''' </summary>
        Public Sub InstallUpdate(ByVal engine As IXDBroadcaster, ByVal url As String, ByVal showProgress As Boolean)
            Dim folder As String = Path.Combine(Path.GetTempPath(), "ElnetoSoftware Upgrades")
            Directory.CreateDirectory(folder)
            Dim installer As String = Path.Combine(folder, Path.GetFileName(New Uri(url).LocalPath))

            Using client As New WebClient
                If showProgress Then
                    Dim failure As Exception = Nothing
                    Dim done As Boolean = False
                    AddHandler client.DownloadFileCompleted, Sub(sender, e)
                                                                 failure = e.Error
                                                                 done = True
                                                             End Sub
                    client.DownloadFileAsync(New Uri(url), installer)
                    Do While Not done
                        Application.DoEvents()
                        Threading.Thread.Sleep(20)
                    Loop
                    If failure IsNot Nothing Then Throw failure
                Else
                    client.DownloadFile(url, installer)
                End If
            End Using

            Dim logger As New CLog
            logger.SaveMessage(m_section, "InstallUpdate", "Starting " & installer, False)
            Process.Start(New ProcessStartInfo(installer) With {.UseShellExecute = True, .WorkingDirectory = folder})
        End Sub

        Private Const m_section As String = "ElnetoSoftware"

        Private Function UpgradeServerURL() As String
            Dim url As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "UpgradeServerURL", DefaultUpgradeServerURL)
            If Not url.EndsWith("/") Then url &= "/"
            Return url
        End Function

    End Class

End Namespace
