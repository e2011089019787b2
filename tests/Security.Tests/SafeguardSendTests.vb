Imports System.IO
Imports ElnetoShared

''' <summary>SafeguardSend started by the example program: settings import, the send hook, tallies
''' and reporting.</summary>
Public Class SafeguardSendTests

    ''' <summary>
    ''' Turns on the outside-domain prompt with two listed domains. Every test that imports it gets
    ''' exactly one rule, and mail is prompted as soon as one recipient falls outside both domains.
    ''' </summary>
    Private Const OutsideRule As String = "<PromptForOutsideDomainsWanted>1</PromptForOutsideDomainsWanted>" &
        "<ListOfOutsideDomains><D>example.com</D><D>example.org</D></ListOfOutsideDomains>"
    ''' <summary>
    ''' Rule text as it appears in tally lines: the domains of OutsideRule joined with "; ",
    ''' matching Rule1ConditionNotHavingDomains.
    ''' </summary>
    Private Const Model As String = "Rule 1: If sending to recipients not having these specific domains: example.com; example.org"
    ''' <summary>
    ''' Start of a tally line for the sending user: quoted name, then quoted address, each followed
    ''' by a comma, so Model comes next.
    ''' </summary>
    Private Const Ann As String = """Ann Author"",""ann@example.com"","

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from reset settings and no
    ''' imported rule leaks into the next.
    ''' </summary>
    Public Sub New()
        ResetSettings()
    End Sub

    ''' <summary>Ann's mail, with the settings file imported at start.</summary>
    Private Function Input(ByVal settingsFile As String, ByVal ParamArray lines As String()) As String
        ' Puts the settings-file line first so the import happens at start, before any recipient
        ' line. The extra lines are joined with vbLf after the body.
        Return "Setting: FetchSettingsNetworkLocation = " & settingsFile & vbLf & "User: Ann Author <ann@example.com>" & vbLf &
            "Subject: Figures" & vbLf & "Body: The figures." & vbLf & String.Join(vbLf, lines)
    End Function

    <Fact>
    Public Sub ImportFromFileMakesNumberedRulesAndCopiesTheRegistrySections()
        ' Besides the rule, the file carries a machine-wide registry section and a per-profile
        ' section, to check that both are copied on import.
        Dim file As String = SettingsFile(OutsideRule &
            "<ElnetoSoftwareRegistryEntries><SgsTestMachine>m</SgsTestMachine></ElnetoSoftwareRegistryEntries>" &
            "<ProfileElnetoSoftwareRegistryEntries><SgsTestProfile>p</SgsTestProfile></ProfileElnetoSoftwareRegistryEntries>",
            "<TalliesWanted>True</TalliesWanted>")
        Try
            Dim run As SendRun = Send(Input(file, "To: bob@example.com"))
            Assert.Empty(run.Dialogs)
            Assert.Equal("1", GetSafeguardSetting("RuleCount"))
            Assert.Equal("True", GetSafeguardSetting("Rule1ConditionNotHavingDomainsWanted"))
            Assert.Equal("example.com; example.org", GetSafeguardSetting("Rule1ConditionNotHavingDomains"))
            Assert.Equal("OutsideDomains", GetSafeguardSetting("Rule1ActionDisplayPromptText"))
            Assert.Equal("True", GetSafeguardSetting("TalliesWanted"))
            ' The machine entries land under app and section ElnetoSoftware. The profile entries
            ' land under the app title.
            Assert.Equal("m", GetSetting("ElnetoSoftware", "ElnetoSoftware", "SgsTestMachine", ""))
            Assert.Equal("p", GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "SgsTestProfile", ""))
        Finally
            ' The copied keys are removed even when an assertion fails, so later tests don't see
            ' them.
            DeleteSetting("ElnetoSoftware", "ElnetoSoftware", "SgsTestMachine")
            DeleteSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "SgsTestProfile")
        End Try
    End Sub

    ''' <summary>Keywords (rules 1 to 4), recipient count (5) and any send (6, with its message).</summary>
    <Fact>
    Public Sub RulesAreNumberedWithoutGapsWhenOnlySomePromptsAreOn()
        ' The keywords prompt makes four rules (subject, body, attachment name, attachment
        ' contents), all on the same keyword. The recipient count makes one rule and any-send
        ' makes one, so 4 + 1 + 1 gives RuleCount 6.
        Dim file As String = SettingsFile("<PromptForKeywordsWanted>1</PromptForKeywordsWanted><ListOfKeywords><K>secret</K></ListOfKeywords>" &
            "<PromptForNumberOfRecipientsWanted>1</PromptForNumberOfRecipientsWanted><NumberOfRecipients>3</NumberOfRecipients>" &
            "<PromptForAnySendWanted>1</PromptForAnySendWanted>")
        ' The any-send rule prompts on every mail, so the dialog is answered Yes.
        Send(Input(file, "To: bob@example.com"), DialogResult.Yes)
        Assert.Equal("6", GetSafeguardSetting("RuleCount"))
        Dim wanted As String() = {"SubjectContains", "BodyContains", "AttachmentNameContains", "AttachmentContains", "NumberOfRecipients"}
        For n As Integer = 1 To 5
            Assert.Equal("True", GetSafeguardSetting("Rule" & n & "Condition" & wanted(n - 1) & "Wanted"))
            ' None of these rules checks domains, so the domain condition is stored as "False"
            ' rather than left out.
            Assert.Equal("False", GetSafeguardSetting("Rule" & n & "ConditionNotHavingDomainsWanted"))
        Next
        Assert.Equal("secret", GetSafeguardSetting("Rule2ConditionBodyContains"))
        Assert.Equal("3", GetSafeguardSetting("Rule5ConditionNumberOfRecipients"))
        Assert.Equal("True", GetSafeguardSetting("Rule6ConditionAnySendWanted"))
        Assert.Equal("AnySend", GetSafeguardSetting("Rule6ActionDisplayPromptText"))
    End Sub

    <Fact>
    Public Sub ImportFromExchangePublicFolderReadsTheSettingsItem()
        Dim folder As String = "\\Public Folders - ann@example.com\All Public Folders\Company"
        Dim run As SendRun = Send("Setting: FetchSettingsExchangePublicFolder = " & folder & vbLf & "PublicFolder: " & folder & vbLf &
            "PublicFolderSettings: " & SettingsFile(OutsideRule) & vbLf & "To: carol@partner.test", DialogResult.Yes)
        Assert.Equal("1", GetSafeguardSetting("RuleCount"))
        Assert.Equal("OutsideDomains", Assert.Single(run.Dialogs).Text)
    End Sub

    <Fact>
    Public Sub StartWritesTheXmlPromptPage()
        ' The HTML prompt setting is written out at start as a page in the app data folder.
        Send("Setting: HTMLWarningPrompt = <p>Mind the recipients</p>" & vbLf & "To: bob@example.com")
        Dim page As String = File.ReadAllText(CYSUtil.YSUtil_GetAppDataFolder(False) & "EditorContents.xml")
        Assert.StartsWith("<?xml version=""1.0"" encoding=""utf-8""?>", page)
        ' The setting's HTML is placed inside body, then two spaces, and a CRLF comes before the
        ' closing html tag.
        Assert.Contains("<body><p>Mind the recipients</p>  </body>" & vbCrLf & "</html>", page)
    End Sub

    <Fact>
    Public Sub SettingsMissingAnElementAreReportedAndNothingPastItIsImported()
        ' One required element is removed. The import reports the line where it stops, and
        ' RuleCount staying empty shows that no rule from the file was stored.
        Dim xml As String = SettingsXml("<PromptForAnySendWanted>1</PromptForAnySendWanted>").Replace("<MessageForKeywords>Keywords</MessageForKeywords>", "")
        Dim file As String = NewFolder() & "settings.xml"
        IO.File.WriteAllText(file, xml)
        ' The error dialog is answered OK. The mail still goes out because no rule was imported to
        ' stop it.
        Dim run As SendRun = Send(Input(file, "To: carol@partner.test"), DialogResult.OK)
        Assert.Contains("Error occurred at line 36.", Assert.Single(run.Dialogs).Text)
        Assert.Equal("", GetSafeguardSetting("RuleCount"))
        Assert.True(run.WentAhead)
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes, True)>
    <InlineData(DialogResult.No, False)>
    Public Sub MailBreakingARuleIsPromptedAndTheAnswerDecides(ByVal answer As DialogResult, ByVal sent As Boolean)
        ' One recipient is inside and one is outside, and the outside one alone triggers the
        ' prompt. Yes sends the mail, No holds it back.
        Dim run As SendRun = Send(Input(SettingsFile(OutsideRule), "To: bob@example.com; carol@partner.test"), answer)
        Assert.Equal("OutsideDomains", Assert.Single(run.Dialogs).Text)
        Assert.Equal(sent, run.WentAhead)
        Assert.Equal(sent, run.Mail.Sent)
    End Sub

    <Fact>
    Public Sub MailBreakingNoRuleGoesOutUntouched()
        Dim attachment As String = NewFolder() & "plan.txt"
        File.WriteAllText(attachment, "plan")
        ' The CC entry is a distribution list. Its own address and both members are in listed
        ' domains, so the expanded list breaks no rule either.
        Dim run As SendRun = Send(Input(SettingsFile(OutsideRule), "To: Bob <bob@example.com>", "CC: Team",
            "DL: Team <team@example.org> = dan@example.com; erin@example.org", "Attach: " & attachment))
        Assert.Empty(run.Dialogs)
        Assert.True(run.WentAhead)
        ' The expected result shows the list kept as one entry marked as a distribution list, the
        ' plain body sent as HTML, and the attachment size: 4 bytes for "plan".
        Assert.Equal(String.Join(Environment.NewLine, {"Send: went ahead", "From: ann@example.com", "Subject: Figures", "Class: IPM.Note",
            "To: Bob <bob@example.com>", "CC: Team <team@example.org> (distribution list)",
            "Body (HTML):", "<html><body>The figures.</body></html>", "Attachment: plan.txt (4 bytes)", ""}), run.Result.ToString())
    End Sub

    <Fact>
    Public Sub TalliesAddTheUsersLineForTheRuleTheFirstTime()
        Dim tallies As String = NewFolder() & "tallies.csv"
        Send(Input(SettingsFile(OutsideRule, "<TalliesWanted>True</TalliesWanted><TalliesFilePath>" & tallies & "</TalliesFilePath>"),
            "To: carol@partner.test"), DialogResult.Yes)
        ' On a new file, the user's line for the rule is added after a leading CRLF. The first
        ' count is 1 for this prompt and the second is 0 because the send was accepted.
        Assert.Equal(vbCrLf & Ann & Model & ",1,0", File.ReadAllText(tallies))
    End Sub

    <Fact>
    Public Sub TallyLineIsUpdatedInPlaceAndADeclinedSendCounted()
        Dim tallies As String = NewFolder() & "tallies.csv"
        ' Another user's line follows Ann's and must come through unchanged and in the same place.
        Dim zed As String = """Zed"",""zed@example.com""," & Model & ",4,4"
        File.WriteAllText(tallies, vbCrLf & Ann & Model & ",2,0" & vbCrLf & zed)
        Dim settings As String = SettingsFile(OutsideRule, "<TalliesWanted>True</TalliesWanted><TalliesFilePath>" & tallies & "</TalliesFilePath>")
        Send(Input(settings, "To: carol@partner.test"), DialogResult.No)
        ' A declined prompt raises both counts: 2,0 becomes 3,1.
        Assert.Equal(vbCrLf & Ann & Model & ",3,1" & vbCrLf & zed, File.ReadAllText(tallies))
        Send(Input(settings, "To: carol@partner.test"), DialogResult.Yes)
        ' An accepted prompt raises only the first count: 3,1 becomes 4,1. The line is rewritten
        ' in place, not appended.
        Assert.Equal(vbCrLf & Ann & Model & ",4,1" & vbCrLf & zed, File.ReadAllText(tallies))
    End Sub

    <Fact>
    Public Sub ReportingAppendsOneLinePerViolation()
        Dim folder As String = NewFolder()
        File.WriteAllText(folder & "SafeguardSendReporting.log", "earlier line" & vbCrLf)
        File.WriteAllText(folder & "plan.txt", "plan")
        Send(Input(SettingsFile(OutsideRule, "<ReportingWanted>True</ReportingWanted><ReportingLogDirectory>" & folder & "</ReportingLogDirectory>"),
            "To: carol@partner.test", "Attach: " & folder & "plan.txt"), DialogResult.No)
        Dim lines As String() = File.ReadAllLines(folder & "SafeguardSendReporting.log")
        ' The earlier line is kept and one line is appended for the single broken rule.
        Assert.Equal(2, lines.Length)
        ' Fields are separated by ";" and a tab. The details name the attachment, then the outside
        ' recipient. Asked and Declines record the prompt and the No answer.
        Assert.EndsWith(";" & vbTab & "UserName=Ann Author;" & vbTab & "Email=ann@example.com;" & vbTab & "Rule 1;" & vbTab &
            "ViolationDetails=Attachments plan.txt Text Domains Not Violation carol@partner.test;" & vbTab & "Asked=True;" & vbTab & "Declines=True;", lines(1))
    End Sub

End Class
