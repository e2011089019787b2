Imports System.IO
Imports System.Reflection
Imports C1.Win.C1FlexGrid
Imports Form = System.Windows.Forms.Form

''' <summary>
''' Each prompt style (ActionDisplayStyleWanted) on a real send through the example program: rule 1
''' fires on any send whose subject holds "secret" or "figures" and shows the prompt, which the test
''' answers with the form's own buttons. Then the placeholders and the progress form the prompts rest on.
''' </summary>
Public Class SafeguardSendPromptTests

    ''' <summary>
    ''' The prompt text once %EmailAddresses% is filled: the To addresses as the To line writes
    ''' them, joined with "; ", with Carol's capitals kept.
    ''' </summary>
    Private Const Message As String = "Untick what must not go to bob@example.com; Carol@Partner.org."
    ''' <summary>
    ''' Each test gets a fresh temp folder, because xUnit builds a new instance of the class per
    ''' test. The path ends in a separator, so file names are simply appended to it.
    ''' </summary>
    Private ReadOnly m_folder As String = NewFolder()

    ''' <summary>
    ''' Runs before each test. Stored module settings are cleared so that values saved by an earlier
    ''' test cannot change this one.
    ''' </summary>
    Public Sub New()
        ResetSettings()
        ' figures.txt holds "Q3", the text that the attachment scan in the progress-form test
        ' looks for.
        File.WriteAllText(m_folder & "figures.txt", "Q3 figures")
        File.WriteAllText(m_folder & "plan.txt", "plan")
    End Sub

    ''' <summary>Rule 1 with the prompt style, then more settings ("Name = value"; a later one wins),
    ''' and Ann's mail to Bob and Carol with two attachments.</summary>
    Private Function Input(ByVal style As String, ByVal ParamArray settings As String()) As String
        ' The subject "secret figures" contains both keywords, so the condition matches and both
        ' keywords end up in the prompt. The settings passed in are appended after these, so a
        ' test can override any of them.
        Dim rule As String() = {"RuleCount = 1", "Rule1ConditionAnySendWanted = True", "Rule1ConditionSubjectContainsWanted = True",
            "Rule1ConditionSubjectContains = secret; figures", "Rule1ConditionSubjectContainsType = Contains",
            "Rule1ActionDisplayWanted = True", "Rule1ActionDisplayStyleWanted = " & style, "Rule1ActionDisplayButtons = 4",
            "Rule1ActionDisplayPromptTitle = Check what leaves", "Rule1ActionDisplayPromptText = Untick what must not go to %EmailAddresses%."}
        ' Each setting becomes a "Setting: " line, followed by the mail's lines. The attachments
        ' are absolute paths into this test's folder.
        Return String.Join(vbLf, rule.Concat(settings).Select(Function(s) "Setting: " & s)) & vbLf &
            "User: Ann Author <ann@example.com>" & vbLf & "To: Bob Inside <bob@example.com>; Carol@Partner.org" & vbLf &
            "Subject: secret figures" & vbLf & "Format: plain" & vbLf & "Body: Hello" & vbLf &
            "Attach: " & m_folder & "figures.txt" & vbLf & "Attach: " & m_folder & "plan.txt"
    End Function

    ''' <summary>
    ''' Does a breadth-first walk of the control tree until the first grid is found. If the form
    ''' holds no grid, the queue empties and Peek throws.
    ''' </summary>
    Private Shared Function Grid(ByVal f As Form) As C1FlexGridBase
        Dim controls As New Queue(Of Control)(f.Controls.Cast(Of Control)())
        Do While Not TypeOf controls.Peek() Is C1FlexGridBase
            For Each c As Control In controls.Dequeue().Controls
                controls.Enqueue(c)
            Next
        Loop
        Return CType(controls.Peek(), C1FlexGridBase)
    End Function

    ''' <summary>The grid's rows as "Type Value".</summary>
    Private Shared Function Rows(ByVal f As Form) As String()
        ' Reads columns 1 (type) and 2 (value) for each row from 1 up to RowCount.
        Dim g As C1FlexGridBase = Grid(f)
        Return Enumerable.Range(1, g.RowCount).Select(Function(r) CStr(g.GetData(r, 1)) & " " & CStr(g.GetData(r, 2))).ToArray()
    End Function

    ''' <summary>
    ''' The expected grid in order: recipients in lower case, keywords in the order of the setting,
    ''' then attachments by file name without a folder.
    ''' </summary>
    Private Shared ReadOnly AllRows As String() = {"Recipient bob@example.com", "Recipient carol@partner.org",
        "Keyword secret", "Keyword figures", "Attachment figures.txt", "Attachment plan.txt"}

    ''' <summary>Ticks the Allowed box of each row (from 1) as a user's click does.</summary>
    Private Shared Sub Tick(ByVal f As Form, ByVal ParamArray rowNumbers As Integer())
        ' The handler is protected, hence NonPublic. Calling it runs the grid's own click
        ' handling, not just a change to a value.
        Dim click As MethodInfo = GetType(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each r As Integer In rowNumbers
            ' Row r from 1 becomes row index r - 1 in column 0. Tick(f, 1, 6), for example, clicks
            ' indexes 0 and 5: Bob and plan.txt.
            click.Invoke(Grid(f), {New DataGridViewCellMouseEventArgs(0, r - 1, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
        Next
    End Sub

    ''' <summary>Mono's message box gives its No button the DialogResult Cancel; setting it to No lets
    ''' the answer Cancel press the Cancel button, as on Windows.</summary>
    Friend Shared Sub MessageBoxNoIsNo(ByVal f As Form)
        ' Only buttons placed directly on the form are looked at, not those inside containers.
        For Each b As Button In f.Controls.OfType(Of Button)().Where(Function(x) x.Text = "No")
            b.DialogResult = DialogResult.No
        Next
    End Sub

    ''' <summary>
    ''' Lists the mail as it stands after the send. Outlook collections are 1-based; recipients come
    ''' before attachments, joined with ", ".
    ''' </summary>
    Private Shared Function Listed(ByVal run As SendRun) As String
        Dim m As Microsoft.Office.Interop.Outlook.MailItem = run.Mail
        Return String.Join(", ", Enumerable.Range(1, m.Recipients.Count).Select(Function(i) m.Recipients(i).Address).
            Concat(Enumerable.Range(1, m.Attachments.Count).Select(Function(i) m.Attachments(i).FileName)))
    End Function

    <Theory>
    <InlineData(DialogResult.Yes, True)>
    <InlineData(DialogResult.No, False)>
    <InlineData(DialogResult.Cancel, False)>
    Public Sub Standard_MessageBoxYesSendsNoAndCancelStop(ByVal answer As DialogResult, ByVal sent As Boolean)
        ' The later "Buttons = 3" overrides the 4 in Input. MessageBoxNoIsNo runs as onDialog,
        ' which happens before the helper posts the answer, so No already carries DialogResult.No
        ' when the click is made.
        Dim run As SendRun = Send(Input("Standard", "Rule1ActionDisplayButtons = 3"), {answer}, AddressOf MessageBoxNoIsNo)
        ' An exact match is possible because a message box's Text is its message alone.
        Assert.Equal(Message, Assert.Single(run.Dialogs).Text)
        Assert.Equal(sent, run.WentAhead)
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes, True)>
    <InlineData(DialogResult.No, False)>
    Public Sub Simple_FormShowsTheMessageAndItsButtonDecides(ByVal answer As DialogResult, ByVal sent As Boolean)
        ' Uses the ParamArray overload: one answer and no callback.
        Dim run As SendRun = Send(Input("Simple"), answer)
        Dim d As SeenDialog = Assert.Single(run.Dialogs)
        Assert.Equal("frmSimpleYesNoPrompt", d.FormType)
        ' Contains rather than Equal, since a form's Text joins the text of all its non-button
        ' controls, one per line.
        Assert.Contains(Message, d.Text)
        Assert.Equal(sent, run.WentAhead)
    End Sub

    ''' <summary>With UserAcknowledgeWanted the user ticks Bob and plan.txt; Carol (listed in lower case)
    ''' and figures.txt (the first attachment) are left unchecked and go with DisplayStyleGridRemoveUnChecked
    ''' once the user says Yes. Without it the Allowed boxes are hidden and nothing is removed.</summary>
    <Theory>
    <InlineData("True", DialogResult.Yes, True, "bob@example.com, plan.txt")>
    <InlineData("False", DialogResult.Yes, True, "bob@example.com, Carol@Partner.org, figures.txt, plan.txt")>
    <InlineData("True", DialogResult.No, False, "bob@example.com, Carol@Partner.org, figures.txt, plan.txt")>
    Public Sub Grid_ListsTheViolationAndRemovesWhatIsLeftUnchecked(ByVal acknowledge As String, ByVal answer As DialogResult, ByVal sent As Boolean, ByVal left As String)
        ' The rows are captured inside the callback, before Tick changes anything, so they show
        ' the grid as it first opened.
        Dim shown As String() = Nothing
        Dim run As SendRun = Send(Input("Grid", "UserAcknowledgeWanted = " & acknowledge, "DisplayStyleGridRemoveUnChecked = " & acknowledge),
            {answer}, Sub(f)
                           shown = Rows(f)
                           ' Ticks Bob and plan.txt. In the "False" case the clicks are still
                           ' made, but neither box nor removal is active, so the mail keeps all
                           ' four items.
                           Tick(f, 1, 6)
                       End Sub)
        Dim d As SeenDialog = Assert.Single(run.Dialogs)
        Assert.Equal("frmGridWarningPrompt", d.FormType)
        Assert.Equal("Check what leaves", d.Caption)
        Assert.Contains(Message, d.Text)
        Assert.Equal(AllRows, shown)
        Assert.Equal(sent, run.WentAhead)
        ' The remaining items keep the case they had in the mail, not the grid's lower case.
        Assert.Equal(left, Listed(run))
    End Sub

    ''' <summary>With ShowDomainsOnly the grid lists each recipient's domain; the user ticks
    ''' @example.com and the attachments, so the unchecked @partner.org takes Carol off the mail.</summary>
    <Fact>
    Public Sub Grid_UncheckedDomainTakesItsRecipientsOff()
        Dim shown As String() = Nothing
        Dim run As SendRun = Send(Input("Grid", "UserAcknowledgeWanted = True", "DisplayStyleGridRemoveUnChecked = True", "ShowDomainsOnly = True"),
            {DialogResult.Yes}, Sub(f)
                                    shown = Rows(f)
                                    ' Rows 1, 5 and 6 are @example.com, figures.txt and plan.txt.
                                    ' Row 2, @partner.org, stays unticked, and the unticked
                                    ' keywords do not appear in Listed.
                                    Tick(f, 1, 5, 6)
                                End Sub)
        ' Only the two recipient rows differ from AllRows, so only they are compared.
        Assert.Equal({"Recipient @example.com", "Recipient @partner.org"}, shown.Take(2).ToArray())
        Assert.True(run.WentAhead)
        Assert.Equal("bob@example.com, figures.txt, plan.txt", Listed(run))
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes, True)>
    <InlineData(DialogResult.No, False)>
    Public Sub Basic_ListsWhatWhatToDisplayNamesAndItsButtonDecides(ByVal answer As DialogResult, ByVal sent As Boolean)
        Dim shown As String() = Nothing
        ' Even with the one-per-line placeholders, the grid rows still equal AllRows.
        Dim run As SendRun = Send(Input("Basic", "WhatToDisplay = %EmailAddressesOnePerLine% %KeywordsOnePerLine% %AttachmentNamesOnePerLine%",
            "IconCustomizationWanted = True"),
            {answer}, Sub(f) shown = Rows(f))
        Dim d As SeenDialog = Assert.Single(run.Dialogs)
        Assert.Equal("frmBasicWarningPrompt", d.FormType)
        ' The Basic form shows the title in a control, so it appears in the joined text.
        Assert.Contains("Check what leaves", d.Text)
        Assert.Contains(Message, d.Text)
        Assert.Equal(AllRows, shown)
        Assert.Equal(sent, run.WentAhead)
    End Sub

    ''' <summary>The flat buttons' captions keep a colour of their own, unlike their background.</summary>
    <Theory>
    <InlineData(DialogResult.Yes, True)>
    <InlineData(DialogResult.No, False)>
    Public Sub Html_WritesThePageFromItsTemplateAndItsButtonDecides(ByVal answer As DialogResult, ByVal sent As Boolean)
        ' The template is looked for beside the module's assembly.
        Dim template As String = Path.Combine(Path.GetDirectoryName(GetType(SafeguardSend.CSafeguardSend).Assembly.Location), "WarningContents-SafeguardSend.html")
        Dim colours As Color() = Nothing
        ' The filled page is written into the test folder so it can be read back after the send.
        Dim run As SendRun = Send(Input("HTML", "Rule1ActionDisplayHTMLPromptFile = " & template, "EditorContentsLocation = " & m_folder & "page.html",
            "WhatToDisplay = <p>To: %EmailAddresses%</p><p>Keywords: %Keywords%</p><p>Files: %AttachmentNames%</p>", "IconCustomizationWanted = True",
            "ButtonFlatStyleWanted = True"), {answer}, Sub(f)
                                                          ' Searches all child controls and takes the first
                                                          ' control named cmdYes.
                                                          Dim yes As Control = f.Controls.Find("cmdYes", True)(0)
                                                          colours = {yes.ForeColor, yes.BackColor}
                                                      End Sub)
        Assert.Equal("frmHTMLWarningPrompt", Assert.Single(run.Dialogs).FormType)
        ' ToArgb compares only the colour values, not how each Color was named.
        Assert.NotEqual(colours(1).ToArgb(), colours(0).ToArgb())
        Assert.Equal(sent, run.WentAhead)
        Dim page As String = File.ReadAllText(m_folder & "page.html")
        ' The page carries the title, followed by the filled message in a paragraph styled by the
        ' module.
        Assert.Contains(">Check what leaves</p><p style=""color:Black;font-size:13.00pt;font-family:Calibri;font-weight:normal; text-align:left;"">" & Message & "</p>", page)
        Assert.Contains("<p>To: bob@example.com; carol@partner.org</p>", page)
        Assert.Contains("secret; figures</p>", page)
        Assert.Contains("figures.txt; plan.txt</p>", page)
        ' No "%" left on the page means every placeholder was replaced.
        Assert.DoesNotContain("%", page)
        Dim image As String = Text.RegularExpressions.Regex.Match(page, "<img src=""file://([^""]+)""").Groups(1).Value
        ' Backslashes are turned into "/" so the check works on a file system that uses "/" as its
        ' separator.
        Assert.True(File.Exists(image.Replace("\", "/")), image)
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes, True)>
    <InlineData(DialogResult.No, False)>
    Public Sub Xml_ShowsTheEditorContentsAndItsButtonDecides(ByVal answer As DialogResult, ByVal sent As Boolean)
        ' HTMLWarningPrompt holds two paragraphs, which the form shows as two lines joined by
        ' vbCrLf.
        Dim run As SendRun = Send(Input("XML", "HTMLWarningPrompt = <p>This mail leaves the company.</p><p>Send it anyway?</p>"), answer)
        Dim d As SeenDialog = Assert.Single(run.Dialogs)
        Assert.Equal("frmXMLWarningPrompt", d.FormType)
        Assert.Contains("This mail leaves the company." & vbCrLf & "Send it anyway?", d.Text)
        Assert.Equal(sent, run.WentAhead)
    End Sub

    <Fact>
    Public Sub Placeholders_AreFilledFromTheViolation()
        ' The time is taken before the send. The rule fires on two recipients here, because
        ' AnySend is switched off.
        Dim before As String = Format(Now, "yyyy-MM-dd HH:mm")
        Dim run As SendRun = Send(Input("Standard", "Rule1ConditionAnySendWanted = False", "Rule1ConditionNumberOfRecipientsWanted = True",
            "Rule1ConditionNumberOfRecipients = 2", "DateFormat = yyyy-MM-dd", "TimeFormat = HH:mm",
            "Rule1ActionDisplayPromptText = %EmailAddresses% | %AttachmentNames% | %Keywords% | %NumberOfRecipients% | %Date% %Time%"), DialogResult.Yes)
        Dim text As String = Assert.Single(run.Dialogs).Text
        Assert.StartsWith("bob@example.com; Carol@Partner.org | figures.txt; plan.txt | secret; figures | 2 | ", text)
        ' The last 16 characters are the "yyyy-MM-dd HH:mm" stamp. It may equal the time before or
        ' the time after the run, so a minute that rolls over during the send still passes.
        Assert.Contains(text.Substring(text.Length - 16), {before, Format(Now, "yyyy-MM-dd HH:mm")})
    End Sub

    ''' <summary>Rule 1 scans the attachments for "Q3". The progress form's own Load logs its start:
    ''' it opens before the scan and is closed before the prompt, which names each attachment once.</summary>
    <Fact>
    Public Sub ShowPleaseWait_ShowsTheProgressFormDuringTheCheck()
        ' The log is written in the test folder.
        Dim log As String = m_folder & "log.txt"
        Try
            ' At prompt time the callback records whether frmPleaseWait is still among the open
            ' forms.
            Dim stillOpen As Boolean = True
            Dim run As SendRun = Send(Input("Standard", "ShowPleaseWait = True", "Rule1ConditionAnySendWanted = False", "Rule1ConditionSubjectContainsWanted = False",
                "Rule1ConditionAttachmentContainsWanted = True", "Rule1ConditionAttachmentContains = Q3", "Rule1ActionDisplayPromptText = %AttachmentNames%",
                "ElnetoSoftware/LoggingWanted = True", "ElnetoSoftware/LogFilePathName = " & log),
                {DialogResult.Yes}, Sub(f) stillOpen = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Any(Function(o) o.Name = "frmPleaseWait"))
            Assert.Equal("figures.txt; plan.txt", Assert.Single(run.Dialogs).Text)
            Assert.True(run.WentAhead)
            Assert.False(stillOpen)
            Dim lines As List(Of String) = File.ReadAllLines(log).ToList()
            ' Finds the first log line for each step, giving -1 if a step is missing. For example,
            ' {3, 7, 9, 12} passes, {3, -1, 9, 12} fails the order check, and a missing first step
            ' fails the >= 0 check.
            Dim steps As Integer() = {"SafeguardSend.frmPleaseWait.Load: Starting wait", "CScanManager.ScanAttachment: figures.txt",
                "ViolatedConditions: Cleaning frmPleaseWait", "CActions.DisplayPrompt: Display message"}.
                Select(Function(t) lines.FindIndex(Function(l) l.Contains(t))).ToArray()
            ' On failure, the whole log is shown as the message.
            Assert.True(steps(0) >= 0 AndAlso steps.SequenceEqual(steps.OrderBy(Function(i) i)), String.Join(vbLf, lines))
        Finally
            ' The logging settings live in the ElnetoSoftware section, which ResetSettings does
            ' not clear, so they are deleted here even when the test fails.
            DeleteSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "LoggingWanted")
            DeleteSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "LogFilePathName")
        End Try
    End Sub

End Class
