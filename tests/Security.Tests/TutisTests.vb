Imports System.IO
Imports System.Threading

''' <summary>
''' Tutis's jobs, driven as the engine drives them: commands on TutisCommand, answers on OutlookCommand
''' (through the XDMessaging stand-in). Tutis runs as a program (Tutis.exe under Mono) where its
''' program folder matters, else frmMain runs in this process so the test can answer its dialogs.
''' </summary>
Public Class TutisTests

    ''' <summary>
    ''' Engine entry that leads each upgrade-check command: display name, settings key, then the
    ''' engine's version. Its trailing "; " lets a module entry follow directly.
    ''' </summary>
    Private Const m_engine As String = "ElnetoSoftwareEngine; ElnetoSoftware; AddInVersion1=2.0.0; "
    ''' <summary>
    ''' Three modules, each given as display name, settings key and version, all separated by "; ".
    ''' </summary>
    Private Const m_modules As String = "Safeguard Send; SafeguardSend; 5.0.0; Delete Stale Emails; DeleteStaleEmails; 1.0.0; Quick Print; QuickPrint; 1.0.0"

    ' --- Tutis as a program ---

    <Fact>
    Public Sub Start_SendsFocusBackThenReadyWithItsHandle()
        ' The engine side is created first, so its listener is registered before Tutis starts and
        ' sends its first messages. Using disposes in reverse order, so the process is killed
        ' before the listener closes.
        Using engine As New TutisEngineSide, tutis As New TutisProcess
            Assert.Equal("7", engine.NextMessage(30))
            Dim ready As String = engine.NextMessage()
            ' The ready message is "0" followed by a positive number with no leading zero.
            Assert.Matches("^0[1-9][0-9]*$", ready)
        End Using
    End Sub

    <Fact>
    Public Sub ReadyCommand_IsAnsweredWithTheHandle()
        Using engine As New TutisEngineSide, tutis As New TutisProcess
            Dim ready As String = engine.WaitForStart()
            engine.Send("0")
            ' Tutis answers "0" with the same ready message. SendAndCollect relies on this echo to
            ' know when a command is finished.
            Assert.Equal(ready, engine.NextMessage())
        End Using
    End Sub

    <Fact>
    Public Sub ExitCommand_EndsTheProgram()
        Using engine As New TutisEngineSide, tutis As New TutisProcess
            engine.WaitForStart()
            engine.Send("5")
            Assert.True(tutis.Process.WaitForExit(20000))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownCommand_IsLoggedAndChangesNothing()
        ' Settings come first so logging to the test's log file is on before Tutis starts.
        Using settings As New TutisSettings, engine As New TutisEngineSide, tutis As New TutisProcess
            Dim ready As String = engine.WaitForStart()
            ' An empty list means Tutis sent nothing before echoing the ready message.
            Assert.Empty(engine.SendAndCollect("Z", ready))
            Assert.Contains("MessageReceived: Unknown command", settings.Log())
            Assert.False(tutis.Process.HasExited)
        End Using
    End Sub

    ' --- Tutis as a program: what its program folder holds ---

    <Fact>
    Public Sub DuplicateLicFiles_SaveTheIdsTheirContentsMapToAndDisableTheRefused()
        ' One licence file ends with a line break and the other doesn't. Both must still map to
        ' their ids.
        Dim files As New Dictionary(Of String, String) From {
            {"DuplicateEmail.lic", "Duplicate Email Eliminator" & vbCrLf},
            {"DuplicateTasks.lic", "Duplicate Tasks Eliminator"}}
        ' Both AddInId keys are restored after the test, because the command writes them.
        Using settings As New TutisSettings("DuplicateEmail/AddInId", "DuplicateTasks/AddInId"),
                engine As New TutisEngineSide, tutis As New TutisProcess(files)
            settings.Save("Eliminator Bundle", "AddInId", "32")
            Dim ready As String = engine.WaitForStart()

            ' The bundle command yields a "6" message for each module it covers whose licence is
            ' refused, in file order.
            Dim sent As List(Of String) = engine.SendAndCollect("3Eliminator Bundle; DuplicateEliminators; 1.0", ready)

            Assert.Equal("10", GetSetting("ElnetoSoftware", "DuplicateEmail", "AddInId"))
            Assert.Equal("15", GetSetting("ElnetoSoftware", "DuplicateTasks", "AddInId"))
            Assert.Equal({"6DuplicateEmail", "6DuplicateTasks"}, sent.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub VolumeLicx_SkipsTheUpgradeCheck()
        ' Only the presence of this file in the program folder matters here; its contents are not
        ' checked.
        Dim files As New Dictionary(Of String, String) From {{"Volume.licx", "<licence/>"}}
        Using settings As New TutisSettings, engine As New TutisEngineSide, tutis As New TutisProcess(files)
            ' With the key removed, any upgrade check would write it. An empty value afterwards
            ' shows that no check ran.
            settings.Remove("ElnetoSoftware", "LastUpdateCheck")
            Dim ready As String = engine.WaitForStart()

            Assert.Empty(engine.SendAndCollect("1" & m_engine & "Safeguard Send; SafeguardSend; AddInVersion2=5.0.0", ready))

            Assert.Contains("Do Not Check For Upgrades Has Volume LICX: 1ElnetoSoftwareEngine", settings.Log())
            Assert.Equal("", GetSetting("ElnetoSoftware", "ElnetoSoftware", "LastUpdateCheck"))
        End Using
    End Sub

    ' --- frmMain in this process: security check ---

    <Fact>
    Public Sub SecurityCheck_DisablesTheRefusedModulesAndOpensTheTrialScreen()
        ' The answer callback runs on the form thread while assertions run here, so the titles go
        ' into a thread-safe bag.
        Dim titles As New Concurrent.ConcurrentBag(Of String)
        Using settings As New TutisSettings, engine As New TutisEngineSide
            ' Safeguard Send has an id but no enabling key, and Delete Stale Emails has an id with
            ' its key "False". Quick Print has no id, so it is only logged with a warning, never
            ' refused.
            settings.Save("Safeguard Send", "AddInId", "61")
            settings.Save("Delete Stale Emails", "AddInId", "52")
            settings.Remove("Quick Print", "AddInId")
            settings.Remove("ElnetoSoftware", "SafeguardSend")
            settings.Save("ElnetoSoftware", "DeleteStaleEmails", "False")
            ' The callback only records titles and closes nothing, so a form may be recorded many
            ' times. The assertion uses Contains for that reason.
            Using New TutisInProcess(engine, Sub(openForm) titles.Add(openForm.Text))
                Dim ready As String = engine.WaitForStart()

                ' Only the refused modules come back, as "6" plus the display name, in list order.
                Dim sent As List(Of String) = engine.SendAndCollect("3" & m_modules, ready)

                Assert.Equal({"6Safeguard Send", "6Delete Stale Emails"}, sent.ToArray())
                Assert.Contains("Delete Stale Emails - Trial Ended", titles)
                Assert.Contains("Warning: No valid addInId for QuickPrint", settings.Log())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SecurityCheck_ModuleWithItsScreenOpen_ReturnsWithoutAskingAgain()
        Using settings As New TutisSettings, engine As New TutisEngineSide
            settings.Save("Delete Stale Emails", "AddInId", "52")
            settings.Save("ElnetoSoftware", "DeleteStaleEmails", "False")
            ' The empty answer leaves the trial screen open for the second check.
            Using New TutisInProcess(engine, Sub(openForm)
                                             End Sub)
                Dim ready As String = engine.WaitForStart()
                Assert.Equal({"6Delete Stale Emails"}, engine.SendAndCollect("3Delete Stale Emails; DeleteStaleEmails; 1.0.0", ready).ToArray())

                settings.Save("ElnetoSoftware", "DeleteStaleEmails", "True")
                ' Even though the module is now enabled, the open screen is found and nothing is
                ' sent.
                Assert.Empty(engine.SendAndCollect("3Delete Stale Emails; DeleteStaleEmails; 1.0.0", ready).ToArray())
                Assert.Contains("Found already displayed: Delete Stale Emails - Trial Ended", settings.Log())
            End Using
        End Using
    End Sub

    ' --- frmMain in this process: upgrade check against the upgrade server ---

    <Fact>
    Public Sub UpgradeCheckWithProgress_NoAnswer_ShowsCheckCompleteFromTheLanguageStrings()
        ' Set on the form thread and polled here, because the dialog may appear after
        ' SendAndCollect returns.
        Dim shown As String = Nothing
        ' The server holds 5.1.0 and the module reports 5.1.0, so no upgrade is offered.
        Using server As New TutisUpgradeServer("Safeguard Send|5.1.0|StandInSetup.exe"),
                settings As New TutisSettings("ElnetoSoftware/LastUpdateCheck"), engine As New TutisEngineSide
            settings.Save("ElnetoSoftware", "UpgradeServerURL", server.URL)
            Using New TutisInProcess(engine, Sub(openForm)
                                                 Dim complete = TryCast(openForm, ElnetoShared.frmUpgradeCheckComplete)
                                                 If complete Is Nothing Then Exit Sub
                                                 shown = complete.Text & "|" & complete.lblInstructions.Text
                                                 complete.Close()
                                             End Sub)
                Dim ready As String = engine.WaitForStart()

                Assert.Empty(engine.SendAndCollect("2" & m_engine & "Safeguard Send; SafeguardSend; AddInVersion2=5.1.0", ready))

                ' Waits up to 10 seconds for the dialog to be seen and closed.
                Assert.True(SpinWait.SpinUntil(Function() shown IsNot Nothing, 10000))
                Assert.Equal("No Upgrade Available|You have the latest versions of your add-ins: no new upgrade is available.", shown)
                ' A completed check saves today's date under LastUpdateCheck.
                Assert.Equal(Today, CDate(GetSetting("ElnetoSoftware", "ElnetoSoftware", "LastUpdateCheck")))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub UpgradeCheck_UpgradeAvailableNo_ShowsTheUserMessageOnItsLines()
        Dim shown As String = Nothing
        ' The server's 2.0.0 against the installed 1.0.0 is a major version change, so the dialog
        ' only tells the user where to get it.
        Using server As New TutisUpgradeServer("Delete Stale Emails|2.0.0|StandInSetup.exe"),
                settings As New TutisSettings("ElnetoSoftware/LastUpdateCheck", "ElnetoSoftware/UpgradUserMsg"), engine As New TutisEngineSide
            settings.Save("ElnetoSoftware", "UpgradeServerURL", server.URL)
            Using New TutisInProcess(engine, Sub(openForm)
                                                 Dim available = TryCast(openForm, ElnetoShared.frmUpgradeAvailableEx)
                                                 If available Is Nothing Then Exit Sub
                                                 shown = available.txtMessage.Text
                                                 ' Searches child controls too, because the button
                                                 ' may sit inside a container.
                                                 CType(available.Controls.Find("btnNo", True)(0), Button).PerformClick()
                                             End Sub)
                Dim ready As String = engine.WaitForStart()

                Assert.Empty(engine.SendAndCollect("1" & m_engine & "Delete Stale Emails; DeleteStaleEmails; AddInVersion2=1.0.0", ready))

                ' The message lines are joined by CRLF in the text box.
                Assert.Equal("Delete Stale Emails 2.0.0 is out. It is a new major version, which version 1.0.0 does not upgrade to by itself." &
                             vbCrLf & "Please get it from the web site.", shown)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SecurityThenUpgrades_UpgradeAvailableYes_SavesTheNameAndStartsTheFetchedInstaller()
        Dim asked As String = Nothing
        ' The installer writes this log when it runs. Any old copy is deleted first so it can't
        ' make the test pass by itself.
        Dim installerLog As String = Path.Combine(Path.GetTempPath(), "ElnetoSoftware Upgrades", "StandInSetup.log")
        If File.Exists(installerLog) Then File.Delete(installerLog)
        ' The engine is already at 2.0.0, so only Safeguard Send, 5.0.0 against 5.1.0, is offered.
        Using server As New TutisUpgradeServer("ElnetoSoftwareEngine|2.0.0|StandInSetup.exe", "Safeguard Send|5.1.0|StandInSetup.exe"),
                settings As New TutisSettings("ElnetoSoftware/LastUpdateCheck", "ElnetoSoftware/UpgradUserMsg", "ElnetoSoftware/UpgradingName"),
                engine As New TutisEngineSide
            settings.Save("ElnetoSoftware", "UpgradeServerURL", server.URL)
            settings.Save("Safeguard Send", "AddInId", "61")
            settings.Remove("ElnetoSoftware", "SafeguardSend")
            Using New TutisInProcess(engine, Sub(openForm)
                                                 Dim available = TryCast(openForm, ElnetoShared.frmUpgradeAvailableEx)
                                                 If available Is Nothing Then Exit Sub
                                                 asked = available.txtMessage.Text
                                                 CType(available.Controls.Find("btnYes", True)(0), Button).PerformClick()
                                             End Sub)
                Dim ready As String = engine.WaitForStart()

                ' The licence check refuses the module; with no volume licence read, upgrades are still checked.
                Assert.Equal({"6Safeguard Send"}, engine.SendAndCollect("4" & m_engine & "Safeguard Send; SafeguardSend; AddInVersion2=5.0.0", ready).ToArray())

                Assert.Equal("Safeguard Send 5.1.0 is available." & vbCrLf & "You have version 5.0.0.", asked)
                ' Saying Yes stores the name of the module being upgraded.
                Assert.Equal("Safeguard Send", GetSetting("ElnetoSoftware", "ElnetoSoftware", "UpgradingName"))
                ' The installer runs after the fetch, so the test polls for its log for up to 20
                ' seconds.
                Assert.True(SpinWait.SpinUntil(Function() File.Exists(installerLog), 20000), "The installer was not started")
                File.Delete(installerLog)
            End Using
        End Using
    End Sub

End Class
