Imports System.IO

Namespace ElnetoShared

    ''' <summary>
    ''' The maker's shared helpers that every module and Tutis call: the current settings profile
    ''' (the application title under which GetSetting/SaveSetting keep their values), message
    ''' boxes, form theming and placement, and the app data folder.
    ''' </summary>
    Partial Public Class CYSUtil

        Private Shared m_appTitle As String = "ElnetoSoftware"
        Private Shared m_productName As String = "ElnetoSoftware"

        ''' <summary>Sets the profile that settings are read from and written to.</summary>
        Public Shared Sub YSUtil_Initialize(ByVal appTitle As String, ByVal productName As String)
            If appTitle <> "" Then m_appTitle = appTitle
            If productName <> "" Then m_productName = productName
        End Sub

        Public Shared Function YSUtil_GetAppTitle() As String
            Return m_appTitle
        End Function

        ''' <summary>Shows the message (logging it first) and returns the button the user chose.</summary>
        Public Shared Function YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "") As MsgBoxResult
            Dim logger As New CLog
            logger.SaveMessage(m_productName, title, prompt, False)
            Return MsgBox(prompt, buttons, title)
        End Function

        ''' <summary>The type name of an Outlook or Redemption object, such as MailItem or RDOMail.</summary>
        Public Shared Function OutlookTypeName(ByVal item As Object) As String
            Return TypeName(item)
        End Function

        ''' <summary>Gives the form the maker's colours and font.</summary>
        Public Shared Sub YSUtil_SetTheme(ByVal theForm As Form)
            theForm.BackColor = Color.FromArgb(234, 241, 250)
            theForm.Font = New Font("Microsoft Sans Serif", 8.25!)
        End Sub

        Public Shared Sub YSUtil_CenterForm(ByVal theForm As Form)
            Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
            theForm.StartPosition = FormStartPosition.Manual
            theForm.Location = New Point(area.Left + Math.Max(0, (area.Width - theForm.Width) \ 2),
                                         area.Top + Math.Max(0, (area.Height - theForm.Height) \ 2))
        End Sub

        ''' <summary>
        ''' The folder (ending in a separator) where logs and module data are kept: the AppDataFolder
        ''' setting, else "Elneto Software" under the user's application data. wasFound tells
        ''' whether the setting was there.
        ''' </summary>
        Public Shared Function YSUtil_GetAppDataFolder(ByRef wasFound As Boolean) As String
            Dim folder As String = GetSetting(m_appTitle, "ElnetoSoftware", "AppDataFolder", "")
            wasFound = (folder <> "")
            If Not wasFound Then
                folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Elneto Software")
            End If
            If Not folder.EndsWith(Path.DirectorySeparatorChar) AndAlso Not folder.EndsWith("\") Then
                folder &= Path.DirectorySeparatorChar
            End If
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            Return folder
        End Function

    End Class

End Namespace
