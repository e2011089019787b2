Imports System.IO
Imports System.IO.Compression
Imports C1.Win.C1FlexGrid
Imports Microsoft.Office.Interop.Outlook
Imports SafeguardSendHost
Imports Form = System.Windows.Forms.Form

''' <summary>
''' The attachment conditions (AttachmentContains, AttachmentNameContains, HasNumberOfAttachments)
''' and the attachment filter on real sends through the example program, with attachment files made
''' in a temp folder: plan.txt holds "secret", notes.txt holds no keyword, bundle.zip holds
''' payroll.xlsx and readme.txt, logo.png is attached as a hidden (inline) picture.
''' </summary>
Public Class SafeguardSendAttachmentTests

    Private ReadOnly m_folder As String = NewFolder()

    Public Sub New()
        ResetSettings()
        File.WriteAllText(m_folder & "plan.txt", "Quarterly plan." & vbLf & "This is SECRET material.")
        File.WriteAllText(m_folder & "notes.txt", "Nothing to see here.")
        File.WriteAllBytes(m_folder & "logo.png", {137, 80, 78, 71})
        Using zip As New ZipArchive(File.Create(m_folder & "bundle.zip"), ZipArchiveMode.Create)
            For Each name As String In {"payroll.xlsx", "readme.txt"}
                Using w As New StreamWriter(zip.CreateEntry(name).Open())
                    w.Write(name)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Input lines: the settings ("Name = value"), then a mail to bob@example.org with the files attached.</summary>
    Private Function Input(ByVal settings As String(), ByVal ParamArray files As String()) As String
        Return String.Join(vbLf, settings.Select(Function(s) "Setting: " & s).Concat({"To: Bob <bob@example.org>", "Subject: Plan", "Body: see attached"}).
            Concat(files.Select(Function(f) "Attach: " & m_folder & f)))
    End Function

    ''' <summary>Rule 1 wanting the condition (and its keys under Rule1Condition) and stopping the message.</summary>
    Private Shared Function StopRule(ByVal condition As String, ByVal ParamArray keys As String()) As String()
        Return {"RuleCount = 1", "Rule1ActionStopMessageWanted = True", "Rule1Condition" & condition & "Wanted = True"}.
            Concat(keys.Select(Function(k) "Rule1Condition" & k)).ToArray()
    End Function

    ''' <summary>Rule 1 wanting the condition and showing the Basic prompt that lists keywords and attachments.</summary>
    Private Shared Function PromptRule(ByVal condition As String, ByVal ParamArray keys As String()) As String()
        Return {"RuleCount = 1", "Rule1ActionDisplayWanted = True", "Rule1ActionDisplayStyleWanted = Basic", "Rule1ActionDisplayButtons = 4",
            "WhatToDisplay = %KeywordsOnePerLine% %AttachmentNamesOnePerLine%", "Rule1Condition" & condition & "Wanted = True"}.
            Concat(keys.Select(Function(k) "Rule1Condition" & k)).ToArray()
    End Function

    ''' <summary>Sends, answering the Basic prompt with No; returns its grid rows ("Type Value"), Nothing when none opened.</summary>
    Private Shared Function PromptRows(ByVal input As String) As String()
        Dim rows As String() = Nothing
        Dim run As SendRun = Send(input, {DialogResult.No}, Sub(f) rows = GridRows(f))
        Assert.False(run.WentAhead)
        Return rows
    End Function

    Private Shared Function GridRows(ByVal parent As Control) As String()
        For Each c As Control In parent.Controls
            Dim g As C1FlexGridBase = TryCast(c, C1FlexGridBase)
            If g IsNot Nothing Then Return Enumerable.Range(1, g.RowCount).Select(Function(r) CStr(g.GetData(r, 1)) & " " & CStr(g.GetData(r, 2))).ToArray()
            Dim inner As String() = GridRows(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Private Shared Function Sent(ByVal input As String) As Boolean
        Dim run As SendRun = Send(input)
        Assert.Empty(run.Dialogs)
        Return run.WentAhead
    End Function

    <Fact>
    Public Sub AttachmentContains_ListsTheAttachmentHoldingTheKeywordAndTheKeyword()
        Assert.Equal({"Keyword secret", "Attachment plan.txt", "Attachment notes.txt"},
            PromptRows(Input(PromptRule("AttachmentContains", "AttachmentContains = secret"), "notes.txt", "plan.txt")))
    End Sub

    ''' <summary>No keyword in the attachment; OptimizeAttachmentContainsRuleWanted scanning only when
    ''' NotHavingDomains is wanted and violated; a second rule's keyword leaves rule 1 alone.</summary>
    <Theory>
    <InlineData("notes.txt", "secret", "", True)>
    <InlineData("plan.txt", "secret", "OptimizeAttachmentContainsRuleWanted = True", True)>
    <InlineData("plan.txt", "secret", "OptimizeAttachmentContainsRuleWanted = True|Rule1ConditionNotHavingDomainsWanted = True|Rule1ConditionNotHavingDomains = example.com", False)>
    <InlineData("plan.txt", "budget", "RuleCount = 2|Rule2ConditionAttachmentContainsWanted = True|Rule2ConditionAttachmentContains = secret", True)>
    Public Sub AttachmentContains_ScansForTheRulesKeywordWhenItShould(ByVal file As String, ByVal keyword As String, ByVal more As String, ByVal wentAhead As Boolean)
        Dim settings As String() = StopRule("AttachmentContains", "AttachmentContains = " & keyword).Concat(more.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)).ToArray()
        Assert.Equal(wentAhead, Sent(Input(settings, file)))
    End Sub

    <Fact>
    Public Sub AttachmentNameContains_ListsANameInsideAZip()
        Assert.Equal({"Attachment payroll.xlsx(in bundle.zip)", "Attachment bundle.zip"},
            PromptRows(Input(PromptRule("AttachmentNameContains", "AttachmentNameContains = payroll*"), "bundle.zip")))
    End Sub

    <Theory>
    <InlineData("plan*", False)>
    <InlineData("budget*; *.doc", True)>
    Public Sub AttachmentNameContains_MatchesAttachmentNames(ByVal keywords As String, ByVal wentAhead As Boolean)
        Assert.Equal(wentAhead, Sent(Input(StopRule("AttachmentNameContains", "AttachmentNameContains = " & keywords), "bundle.zip", "plan.txt")))
    End Sub

    <Fact>
    Public Sub FilterAttachment_LeavesTheNamedAttachmentOutOfThePrompt()
        Assert.Equal({"Attachment payroll.xlsx(in bundle.zip)", "Attachment bundle.zip"},
            PromptRows(Input(PromptRule("AttachmentNameContains", "AttachmentNameContains = payroll*").
                Concat({"FilterAttachmentWanted = True", "FilterAttachmentName = notes.txt"}).ToArray(), "bundle.zip", "notes.txt")))
    End Sub

    ''' <summary>Sends plan.txt, notes.txt and logo.png marked hidden (an inline picture) under a
    ''' HasNumberOfAttachments rule; a dialog fails the test.</summary>
    Private Function SentWithHiddenPicture(ByVal matchType As Integer, ByVal count As Integer) As Boolean
        Dim text As String = Input(StopRule("HasNumberOfAttachments", "HasAttachmentMatchType = " & matchType,
            "HasNumberOfAttachmentsCount = " & count), "plan.txt", "notes.txt", "logo.png")
        Return SendEach(text, Nothing,
            Sub(mail) mail.Attachments(3).PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x7FFE000B", True), text)(0)
    End Function

    <Fact>
    Public Sub HasNumberOfAttachments_CountsOnlyTheAttachmentsAUserSees()
        Assert.False(SentWithHiddenPicture(CInt(SafeguardSend.SafeguardSendShared.CConditions.AttachmentCountMatchType.EqualTo), 2))
    End Sub

    ''' <summary>Match types: 0 LessThanOrEqualTo, 1 EqualTo, 2 GreaterThanOrEqualTo; two real attachments.</summary>
    <Theory>
    <InlineData(0, 1, True)>
    <InlineData(0, 2, False)>
    <InlineData(1, 3, True)>
    <InlineData(2, 3, True)>
    <InlineData(2, 2, False)>
    Public Sub HasNumberOfAttachments_ComparesByItsMatchType(ByVal matchType As Integer, ByVal count As Integer, ByVal wentAhead As Boolean)
        Assert.Equal(wentAhead, SentWithHiddenPicture(matchType, count))
    End Sub

    ''' <summary>GreaterThanOrEqualTo 0 reads "any attachments": a mail without one goes ahead.</summary>
    <Fact>
    Public Sub HasNumberOfAttachments_AnyAttachments_LetsAMailWithoutOneGo()
        Assert.True(Sent(Input(StopRule("HasNumberOfAttachments", "HasAttachmentMatchType = 2", "HasNumberOfAttachmentsCount = 0"))))
    End Sub

End Class
