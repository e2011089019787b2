Imports Microsoft.Office.Interop.Outlook
Imports SafeguardSendHost
Imports Form = System.Windows.Forms.Form
Imports Application = Microsoft.Office.Interop.Outlook.Application

''' <summary>
''' Each rule condition on a real send through the example program: rule 1 wants the condition and
''' stops the message (StopMessage), so a mail that violates the condition is stopped and one that
''' doesn't goes ahead. Then the rule branches the conditions rest on.
''' </summary>
Public Class SafeguardSendConditionsTests

    ''' <summary>
    ''' xUnit builds a new instance for each test case, so the settings are reset before every case,
    ''' not once for the class.
    ''' </summary>
    Public Sub New()
        ResetSettings()
    End Sub

    ''' <summary>Setting lines for rule 1: the condition wanted, its keys ("Name = value", under
    ''' Rule1Condition) and StopMessage.</summary>
    Private Shared Function Rule(ByVal condition As String, ByVal ParamArray keys As String()) As String
        ' For example, Rule("HavingDomains", "HavingDomains = rival.com") gives four lines joined
        ' by vbLf, the last being "Setting: Rule1ConditionHavingDomains = rival.com"; with no keys
        ' only the three fixed lines remain.
        Return "Setting: RuleCount = 1" & vbLf & "Setting: Rule1ActionStopMessageWanted = True" & vbLf &
            "Setting: Rule1Condition" & condition & "Wanted = True" & String.Concat(keys.Select(Function(k) vbLf & "Setting: Rule1Condition" & k))
    End Function

    ''' <summary>Runs the example program on the rule and the mail's lines; True when the send went ahead.</summary>
    Private Shared Function Sent(ByVal rule As String, ByVal mail As String) As Boolean
        ' Mail lines arrive joined by "|" so that a single InlineData string can hold several of
        ' them; they become vbLf lines, the same separator the setting lines use.
        Dim run As SendRun = Send(rule & vbLf & mail.Replace("|", vbLf))
        ' A StopMessage rule is expected to stop the mail without asking, so any dialog at all
        ' fails the test.
        Assert.Empty(run.Dialogs)
        Return run.WentAhead
    End Function

    ' --- one rule per condition ---

    <Theory>
    <InlineData("To: Bob <bob@rival.com>; carol@example.com", False)>
    <InlineData("To: carol@example.com", True)>
    Public Sub HavingDomains_StopsMailToAListedDomain(ByVal mail As String, ByVal wentAhead As Boolean)
        Assert.Equal(wentAhead, Sent(Rule("HavingDomains", "HavingDomains = rival.com"), mail))
    End Sub

    <Theory>
    <InlineData("example.com;partner.org", "To: carol@example.com; dan@outside.net", False)>
    <InlineData("example.com;partner.org", "To: carol@example.com; erin@partner.org", True)>
    <InlineData("RegExp:[outside\.net$]", "To: carol@example.com; dan@outside.net", False)>
    <InlineData("RegExp:[outside\.net$]", "To: carol@example.com", True)>
    Public Sub NotHavingDomains_StopsMailToAnUnlistedDomainOrOneTheExpressionMatches(ByVal domains As String, ByVal mail As String, ByVal wentAhead As Boolean)
        Assert.Equal(wentAhead, Sent(Rule("NotHavingDomains", "NotHavingDomains = " & domains), mail))
    End Sub

    <Theory>
    <InlineData("To: a@one.com; b@two.com; carol@example.com", False)>
    <InlineData("To: a@one.com; c@one.com; carol@example.com", True)>
    Public Sub SendingToMoreThanOneExternalDomain_CountsDomainsOutsideTheUsersOwn(ByVal mail As String, ByVal wentAhead As Boolean)
        Assert.Equal(wentAhead, Sent(Rule("SendingToMoreThanOneExternalDomain", "UserDomains = example.com"), mail))
    End Sub

    ''' <summary>Sales and a@one.com are 2 recipients, or 2 + 3 with the DL's 4 members counted separately.</summary>
    <Theory>
    <InlineData("True", False)>
    <InlineData("False", True)>
    Public Sub NumberOfRecipients_CountsDistributionListMembersWhenSeparateDLsAreWanted(ByVal separateDLs As String, ByVal wentAhead As Boolean)
        ' The "DL:" line defines the list and its members before the "To:" line names it by
        ' display name. A count of 5 against the threshold 5 is expected to stop the mail, so
        ' reaching the threshold counts as a violation.
        Assert.Equal(wentAhead, Sent(Rule("NumberOfRecipients", "NumberOfRecipients = 5", "SeparateDLsWanted = " & separateDLs),
            "DL: Sales <sales@example.com> = s1@example.com; s2@example.com; s3@example.com; s4@example.com|To: Sales; a@one.com"))
    End Sub

    <Theory>
    <InlineData("Sales Team", False)>
    <InlineData("Staff", True)>
    Public Sub SendingToDistributionLists_StopsMailToAMatchingList(ByVal list As String, ByVal wentAhead As Boolean)
        ' The wildcard Sales* matches the list name "Sales Team" but not "Staff". The same name is
        ' used in both the "DL:" and "To:" lines, so the recipient resolves to that list.
        Assert.Equal(wentAhead, Sent(Rule("SendingToDistributionLists", "SendingToDistributionLists = Sales*"),
            "DL: " & list & " <list@example.com> = s1@example.com; s2@example.com|To: " & list))
    End Sub

    <Theory>
    <InlineData("To: carol@example.com; dan@outside.net", False)>
    <InlineData("To: carol@example.com; erin@partner.org", True)>
    Public Sub DomainMatching_StopsMailOutsideTheSendersDomainAndTheListedOnes(ByVal mail As String, ByVal wentAhead As Boolean)
        Assert.Equal(wentAhead, Sent(Rule("DomainMatching", "DomainToMatch = partner.org"), mail))
    End Sub

    <Theory>
    <InlineData("User: Host User <host.user@example.com>", False)>
    <InlineData("User: Other <other@elsewhere.org>", True)>
    Public Sub FromAddressContains_MatchesTheSender(ByVal user As String, ByVal wentAhead As Boolean)
        Assert.Equal(wentAhead, Sent(Rule("FromAddressContains", "FromAddressContains = *@example.com"), user & "|To: carol@example.com"))
    End Sub

    <Theory>
    <InlineData("Contains", "secret", "Top Secret plan", False)>
    <InlineData("Contains", "secret", "Lunch", True)>
    <InlineData("Does Not Contain", "secret", "Lunch", False)>
    <InlineData("Does Not Contain", "secret", "Top Secret plan", True)>
    <InlineData("Wildcard Match", "*secret*", "Top Secret plan", False)>
    <InlineData("Wildcard Match", "secret", "Top Secret plan", True)>
    Public Sub SubjectContains_MatchesByItsType(ByVal type As String, ByVal phrase As String, ByVal subject As String, ByVal wentAhead As Boolean)
        ' "Contains" is expected to ignore case, since "secret" matches "Top Secret plan". A
        ' "Wildcard Match" phrase without stars must match the whole subject, so "secret" alone
        ' fails against that subject and the mail goes ahead.
        Assert.Equal(wentAhead, Sent(Rule("SubjectContains", "SubjectContainsType = " & type, "SubjectContains = " & phrase), "To: carol@example.com|Subject: " & subject))
    End Sub

    <Theory>
    <InlineData("contains", "secret", "this is Secret stuff", False)>
    <InlineData("contains", "secret", "see you at lunch", True)>
    <InlineData("does not contain", "secret", "see you at lunch", False)>
    <InlineData("does not contain", "secret", "this is Secret stuff", True)>
    <InlineData("Wildcard Match", "*secret*", "this is Secret stuff", False)>
    <InlineData("Wildcard Match", "*secret*", "see you at lunch", True)>
    Public Sub BodyContains_MatchesByItsType(ByVal type As String, ByVal phrase As String, ByVal body As String, ByVal wentAhead As Boolean)
        ' This time the match types are given in lower case. "*secret*" is expected to match "this
        ' is Secret stuff" regardless of case and to find nothing in "see you at lunch".
        Assert.Equal(wentAhead, Sent(Rule("BodyContains", "BodyContainsType = " & type, "BodyContains = " & phrase), "To: carol@example.com|Body: " & body))
    End Sub

    ''' <summary>Both hold for every mail: a plain one is stopped.</summary>
    <Theory>
    <InlineData("AnySend")>
    <InlineData("UserDefinedPrompt")>
    Public Sub AnySendAndUserDefinedPrompt_HoldForAnyMail(ByVal condition As String)
        ' No keys are passed, so the rule consists only of the three fixed lines.
        Assert.False(Sent(Rule(condition), "To: carol@example.com|Subject: Lunch"))
    End Sub

    <Theory>
    <InlineData("RE: lunch", False)>
    <InlineData("FW: lunch", True)>
    Public Sub SendingReplies_StopsAReply(ByVal subject As String, ByVal wentAhead As Boolean)
        ' An "RE:" subject is treated as a reply and stopped, while an "FW:" subject is not a
        ' reply and goes ahead.
        Assert.Equal(wentAhead, Sent(Rule("SendingReplies"), "To: carol@example.com|Subject: " & subject))
    End Sub

    ''' <summary>New means no mail in Sent Items went to the address.</summary>
    <Fact>
    Public Sub SendingToNewRecipient_StopsMailToAnAddressNotSentToBefore()
        Dim earlier As Action(Of Application) = Sub(app)
                                                    Dim m As MailItem = CType(app.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Items.Add(), MailItem)
                                                    m.Recipients.Add("bob@rival.com")
                                                    m.Save()
                                                End Sub
        Assert.Equal({True, False}, SendEach(Rule("SendingToNewRecipient"), earlier, Nothing, "To: BOB@rival.com", "To: bob@rival.com; dave@new.org"))
    End Sub

    ''' <summary>Reply headers ("From:" lines) above the low threshold 2 violate; 2 do not.</summary>
    <Theory>
    <InlineData(3, False)>
    <InlineData(2, True)>
    Public Sub NumberOfReplies_CountsReplyHeadersAboveTheThreshold(ByVal replies As Integer, ByVal wentAhead As Boolean)
        ' With 3 replies the body lines are "ok", "From: p1", "From: p2" and "From: p3". Three
        ' reply headers exceed the low threshold 2, so the mail is stopped, while 2 headers do not
        ' exceed it; both counts stay below the high threshold 5.
        Assert.Equal(wentAhead, Sent(Rule("NumberOfReplies", "ReplyCountLowThreshold = 2", "ReplyCountHighThreshold = 5"),
            "To: carol@example.com|Format: plain|Body: ok" & String.Concat(Enumerable.Range(1, replies).Select(Function(i) "|Body: From: p" & i))))
    End Sub

    ' --- branches the conditions rest on ---

    <Theory>
    <InlineData("dan@outside.net", "secret", False)>
    <InlineData("carol@example.com", "secret", True)>
    <InlineData("dan@outside.net", "lunch", True)>
    Public Sub RuleWithTwoConditions_FiresOnlyWhenBothAreViolated(ByVal recipient As String, ByVal subject As String, ByVal wentAhead As Boolean)
        ' Rule prefixes every key with Rule1Condition, so "NotHavingDomainsWanted = True" becomes
        ' Rule1ConditionNotHavingDomainsWanted and switches on a second condition in the same
        ' rule.
        Dim twoConditions As String = Rule("SubjectContains", "SubjectContainsType = contains", "SubjectContains = secret", "NotHavingDomainsWanted = True", "NotHavingDomains = example.com")
        Assert.Equal(wentAhead, Sent(twoConditions, "To: " & recipient & "|Subject: " & subject))
    End Sub

    <Theory>
    <InlineData("User: Boss <boss@example.com>", True)>
    <InlineData("From: x@exempt.org", True)>
    <InlineData("User: Worker <w@example.com>", False)>
    Public Sub ExcludeFromDLSenders_BypassEveryRule(ByVal sender As String, ByVal wentAhead As Boolean)
        Assert.Equal(wentAhead, Sent(Rule("AnySend") & vbLf & "Setting: ExcludeFromDL = boss@example.com;*@exempt.org" & vbLf & "Setting: ShowPleaseWait = True",
            sender & "|To: carol@example.com"))
        ' ShowPleaseWait is on, so this checks that no wait form is left open once Send returns,
        ' for excluded and checked senders alike.
        Assert.DoesNotContain("frmPleaseWait", System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Select(Function(f) f.Name))
    End Sub

    <Theory>
    <InlineData("IPM.Note.Custom", True)>
    <InlineData("ipm.note.other", True)>
    <InlineData("IPM.Note.Customer", False)>
    Public Sub MessageClassesInFormsList_AreNotChecked(ByVal messageClass As String, ByVal wentAhead As Boolean)
        ' The expected results read the list as follows. The bare entry "Custom" covers
        ' IPM.Note.Custom, the entry "IPM.Note.Other" covers "ipm.note.other" regardless of case,
        ' and IPM.Note.Customer is still checked, so an entry is not a prefix match.
        Assert.Equal(wentAhead, Sent(Rule("AnySend") & vbLf & "Setting: FormsList = Custom; IPM.Note.Other", "Class: " & messageClass & "|To: carol@example.com"))
    End Sub

    ''' <summary>Signed or encrypted by class, or signed by its security flags (0x6E010003 = 2): the
    ''' rule reads the message the encrypted-message wrapper gives.</summary>
    <Theory>
    <InlineData("IPM.Note.SMIME", 0, "secret", False)>
    <InlineData("IPM.Note", 2, "secret", False)>
    <InlineData("IPM.Note.SMIME.MultipartSigned", 0, "lunch", True)>
    Public Sub SignedOrEncryptedMail_IsCheckedThroughTheEncryptedMessage(ByVal messageClass As String, ByVal flags As Integer, ByVal body As String, ByVal wentAhead As Boolean)
        ' The per-mail action sets the security flags before the send. In the two cases that are
        ' signed or encrypted by message class the flags stay 0, so the class alone has to trigger
        ' the wrapper.
        Dim secure As Action(Of MailItem) = Sub(m) m.PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x6E010003", flags)
        ' A "secret" body is stopped in both signed or encrypted forms, which is how the test
        ' shows that the rule read the body through the wrapper. "lunch" goes ahead.
        Assert.Equal({wentAhead}, SendEach(Rule("BodyContains", "BodyContainsType = contains", "BodyContains = secret"), Nothing, secure,
            "Class: " & messageClass & "|To: carol@example.com|Body: " & body))
    End Sub

    ''' <summary>Big holds Sales (4 members) and x: with a@one.com that is 2 + 1 + 3 = 6 recipients.
    ''' The second send of the same mail reads Big from the DL cache and counts the same.</summary>
    <Theory>
    <InlineData(6, False)>
    <InlineData(7, True)>
    Public Sub NestedDistributionListsAreCountedAgainFromTheDLCache(ByVal threshold As Integer, ByVal wentAhead As Boolean)
        Dim lists As Action(Of Application) = Sub(app)
                                                  Dim big As AddressEntry = app.Session.AddressEntries.AddDistributionList("Big", "big@example.com")
                                                  Dim sales As AddressEntry = big.Members.AddDistributionList("Sales", "sales@example.com")
                                                  For Each a As String In {"s1@example.com", "s2@example.com", "s3@example.com", "s4@example.com"}
                                                      sales.Members.Add("SMTP", a, a)
                                                  Next
                                                  big.Members.Add("SMTP", "x@example.com", "x@example.com")
                                              End Sub
        Dim countRule As String = Rule("NumberOfRecipients", "NumberOfRecipients = " & threshold, "SeparateDLsWanted = True")
        ' The same mail is sent twice, and both results must agree. A total of 6 reaches the
        ' threshold 6 and stops the mail, while 7 is not reached and the mail goes ahead.
        Assert.Equal({wentAhead, wentAhead}, SendEach(countRule, lists, Nothing, "To: Big; a@one.com", "To: Big; a@one.com"))
    End Sub

End Class
