Imports System.Text
Imports Microsoft.Office.Interop.Outlook
Imports SafeguardSendHost

''' <summary>
''' Each rule action on a real send through the example program: rule 1 fires on any send (AnySend)
''' and does the action. Then how AllowedToSend reads AlwaysSendWanted and ShowMultiplePromptsWanted.
''' </summary>
Public Class SafeguardSendActionTests

    Public Sub New()
        ResetSettings()
    End Sub

    ''' <summary>Setting lines ("Name = value") for rule 1 on any send, then more settings.</summary>
    Private Shared Function Rule(ByVal ParamArray settings As String()) As String
        Return String.Join(vbLf, {"RuleCount = 1", "Rule1ConditionAnySendWanted = True"}.Concat(settings).Select(Function(s) "Setting: " & s))
    End Function

    ''' <summary>Ann's mail to Carol, in the body format given, sent under the rule.</summary>
    Private Shared Function Run(ByVal rule As String, ByVal format As String, ByVal ParamArray answers As DialogResult()) As SendRun
        Return Send(rule & vbLf & "User: Ann Author <ann@example.com>" & vbLf & "To: carol@partner.org" & vbLf &
            "Subject: Figures" & vbLf & "Format: " & format & vbLf & "Body: Hello", answers, AddressOf SafeguardSendPromptTests.MessageBoxNoIsNo)
    End Function

    <Theory>
    <InlineData(2, OlMailRecipientType.olCC)>
    <InlineData(3, OlMailRecipientType.olBCC)>
    Public Sub CCBCC_AddsTheRecipientsWithTheirType(ByVal ccbcc As Integer, ByVal type As OlMailRecipientType)
        Dim r As SendRun = Run(Rule("Rule1ActionCCBCCWanted = True", "Rule1ActionCCBCC = " & ccbcc,
            "Rule1ActionCCBCCRecipients = audit@example.com;legal@example.com;"), "plain")
        Assert.Empty(r.Dialogs)
        Assert.True(r.WentAhead)
        Dim added As String() = Enumerable.Range(1, r.Mail.Recipients.Count).Select(Function(i) r.Mail.Recipients(i)).
            Select(Function(x) CType(x.Type, OlMailRecipientType).ToString() & " " & x.Address).ToArray()
        Assert.Equal({"olTo carol@partner.org", type.ToString() & " audit@example.com", type.ToString() & " legal@example.com"}, added)
    End Sub

    <Theory>
    <InlineData("Prepend", "[EXT]Figures")>
    <InlineData("Append", "Figures[EXT]")>
    <InlineData("Substitute", "[EXT]")>
    Public Sub AddTextToSubject_PutsTheTextWhereTheStyleSays(ByVal style As String, ByVal subject As String)
        Dim r As SendRun = Run(Rule("Rule1ActionAddToSubjectWanted = True", "Rule1ActionAddTextToSubject = [EXT]",
            "Rule1ActionAddTextToSubjectStyle = " & style), "plain")
        Assert.True(r.WentAhead)
        Assert.Equal(subject, r.Mail.Subject)
    End Sub

    <Theory>
    <InlineData("plain", "Top", "Sent outside||Hello")>
    <InlineData("plain", "Bottom", "Hello||Sent outside")>
    <InlineData("html", "Top", "<html><Body><p>Sent outside</p>Hello</body></html>")>
    <InlineData("html", "Bottom", "<html><body>Hello<p>Sent outside</p></Body></html>")>
    <InlineData("rtf", "Bottom", "{\rtf1\ansi\deff0 Hello\par|Sent outside\par}")>
    Public Sub AddTextToBody_InsertsTheTextInTheBodysOwnFormat(ByVal format As String, ByVal style As String, ByVal body As String)
        Dim r As SendRun = Run(Rule("Rule1ActionAddToBodyWanted = True", "Rule1ActionAddTextToBody = Sent outside",
            "Rule1ActionAddTextToBodyStyle = " & style), format)
        Assert.True(r.WentAhead)
        Dim m As MailItem = r.Mail
        Dim left As String = If(format = "html", m.HTMLBody, If(format = "rtf", Encoding.GetEncoding(28591).GetString(m.RTFBody), m.Body))
        Assert.Equal(body.Replace("|", vbCrLf), left)
    End Sub

    <Fact>
    Public Sub StopMessage_KeepsTheMailBack()
        Dim r As SendRun = Run(Rule("Rule1ActionStopMessageWanted = True"), "plain")
        Assert.Empty(r.Dialogs)
        Assert.False(r.WentAhead)
        Assert.False(r.Mail.Sent)
    End Sub

    ''' <summary>The mail's window has two add-in buttons on its ribbon; only the one named by
    ''' ActionShareFileButtonText is pressed, and a caption that no button has presses nothing.</summary>
    <Theory>
    <InlineData("Share with ShareFile", "Pressed: Share with ShareFile")>
    <InlineData("Send Securely", Nothing)>
    Public Sub ShareFile_PressesTheNamedRibbonButton(ByVal caption As String, ByVal pressed As String)
        Dim r As SendRun = Run(Rule("Rule1ActionShareFileWanted = True", "Rule1ActionShareFileButtonText = " & caption) & vbLf &
            "Button: Encrypt" & vbLf & "Button: Share with ShareFile", "plain")
        Assert.Empty(r.Dialogs)
        Assert.True(r.WentAhead)
        Assert.Equal(pressed, r.Result.ToString().Split({vbCrLf, vbLf}, StringSplitOptions.None).SingleOrDefault(Function(l) l.StartsWith("Pressed:")))
    End Sub

    ''' <summary>Another compose window comes to the front as the mail is sent: the button is still
    ''' pressed on the mail's own window.</summary>
    <Fact>
    Public Sub ShareFile_PressesTheButtonOnTheSentMailsOwnWindow()
        Dim sent As MailItem = Nothing
        Dim otherWindowInFront As Action(Of Microsoft.Office.Interop.Outlook.Application) =
            Sub(app)
                app.RibbonButtons.Add("Share")
                AddHandler app.ItemSend, Sub(item As Object, ByRef cancel As Boolean) CType(app.CreateItem(OlItemType.olMailItem), MailItem).Display()
            End Sub
        Assert.Equal({True}, SendEach(Rule("Rule1ActionShareFileWanted = True", "Rule1ActionShareFileButtonText = Share"), otherWindowInFront,
            Sub(mail) sent = mail, "To: carol@partner.org"))
        Assert.Equal({"Share"}, sent.GetInspector.ExecutedButtons)
    End Sub

    ''' <summary>AlwaysSendWanted sends a mail the rule stopped or the user declined, unless the user
    ''' cancelled the Standard prompt.</summary>
    <Theory>
    <InlineData("Rule1ActionStopMessageWanted = True", DialogResult.None, True)>
    <InlineData("Rule1ActionDisplayWanted = True", DialogResult.No, True)>
    <InlineData("Rule1ActionDisplayWanted = True", DialogResult.Cancel, False)>
    Public Sub AlwaysSendWanted_SendsUnlessThePromptWasCancelled(ByVal action As String, ByVal answer As DialogResult, ByVal sent As Boolean)
        Dim r As SendRun = Run(Rule("AlwaysSendWanted = True", action, "Rule1ActionDisplayStyleWanted = Standard",
            "Rule1ActionDisplayButtons = 3", "Rule1ActionDisplayPromptText = Send it?"), "plain", answer)
        Assert.Equal(If(answer = DialogResult.None, 0, 1), r.Dialogs.Count)
        Assert.Equal(sent, r.WentAhead)
    End Sub

    ''' <summary>Two rules prompt on any send; once the first is answered Yes, the second prompts
    ''' only while ShowMultiplePromptsWanted is on (its default).</summary>
    <Theory>
    <InlineData("True", 2)>
    <InlineData("False", 1)>
    Public Sub ShowMultiplePromptsWanted_DecidesWhetherLaterRulesPrompt(ByVal multiple As String, ByVal prompts As Integer)
        Dim rules As New List(Of String) From {"RuleCount = 2", "ShowMultiplePromptsWanted = " & multiple}
        For n As Integer = 1 To 2
            rules.AddRange({"Rule" & n & "ConditionAnySendWanted = True", "Rule" & n & "ActionDisplayWanted = True",
                "Rule" & n & "ActionDisplayStyleWanted = Standard", "Rule" & n & "ActionDisplayButtons = 4", "Rule" & n & "ActionDisplayPromptText = Rule " & n})
        Next
        Dim r As SendRun = Run(Rule(rules.ToArray()), "plain", DialogResult.Yes, DialogResult.Yes)
        Assert.Equal({"Rule 1", "Rule 2"}.Take(prompts), r.Dialogs.Select(Function(d) d.Text))
        Assert.True(r.WentAhead)
    End Sub

End Class
