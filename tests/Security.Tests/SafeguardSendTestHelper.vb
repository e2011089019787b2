Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Interop.Outlook
Imports SafeguardSendHost
Imports Form = System.Windows.Forms.Form
Imports Button = System.Windows.Forms.Button
Imports Control = System.Windows.Forms.Control

''' <summary>
''' Shared by the SafeguardSend tests: clears the module's settings, writes a settings XML for it to
''' import, and runs a send through the example program's public functions (SafeguardSendHost.Host:
''' settings, Outlook, the module's start, the mail, the send) while a timer on the test's thread
''' answers every modal dialog that opens (MsgBox and the module's prompt forms), in turn.
''' </summary>
Public Module SafeguardSendTestHelper

    ''' <summary>A dialog that the helper answered.</summary>
    Public Class SeenDialog
        Public Caption As String
        ''' <summary>A message box's message; for other forms the text of their controls, one a line.</summary>
        Public Text As String
        Public FormType As String
    End Class

    Public Class SendRun
        Public Result As SendResult
        Public ReadOnly Dialogs As New List(Of SeenDialog)

        Public ReadOnly Property WentAhead As Boolean
            Get
                Return Result.WentAhead
            End Get
        End Property

        Public ReadOnly Property Mail As MailItem
            Get
                Return Result.Mail
            End Get
        End Property
    End Class

    ''' <summary>Deletes the module's settings section (app title, "SafeguardSend").</summary>
    Public Sub ResetSettings()
        Try
            DeleteSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "SafeguardSend")
        Catch ex As ArgumentException
        End Try
    End Sub

    Public Function GetSafeguardSetting(ByVal name As String) As String
        Return GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "SafeguardSend", name, "")
    End Function

    ''' <summary>A new empty folder in the temp folder; its path ends in a separator.</summary>
    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "SafeguardSendTest-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' A settings XML that ReadSettingsFromXML imports: every element it requires, all prompt flags
    ''' 0. prompts is XML put before those defaults, so its elements win (the import takes the first
    ''' match), e.g. "&lt;PromptForAnySendWanted&gt;1&lt;/PromptForAnySendWanted&gt;". entries is the
    ''' content of ProfileSafeguardSendRegistryEntries: any setting of the module, Rule{n} keys included.
    ''' </summary>
    Public Function SettingsXml(Optional ByVal prompts As String = "", Optional ByVal entries As String = "") As String
        Dim defaults As String = ""
        For Each name As String In {"OutsideDomains", "EmailAddressesDomains", "Keywords", "NumberOfRecipients", "BlankSubject", "AnySend"}
            defaults &= "<PromptFor" & name & "Wanted>0</PromptFor" & name & "Wanted><MessageFor" & name & ">" & name & "</MessageFor" & name & ">"
        Next
        Return "<?xml version=""1.0""?><Settings>" & prompts & defaults &
            "<NumberOfRecipients>0</NumberOfRecipients><SeparateDLsWanted>0</SeparateDLsWanted>" &
            "<ElnetoSoftwareRegistryEntries/><ProfileElnetoSoftwareRegistryEntries/>" &
            "<ProfileSafeguardSendRegistryEntries>" & entries & "</ProfileSafeguardSendRegistryEntries></Settings>"
    End Function

    ''' <summary>Writes SettingsXml(prompts, entries) to a new folder and returns the file's path, for
    ''' the input line "Setting: FetchSettingsNetworkLocation = path".</summary>
    Public Function SettingsFile(Optional ByVal prompts As String = "", Optional ByVal entries As String = "") As String
        Dim file As String = NewFolder() & "settings.xml"
        IO.File.WriteAllText(file, SettingsXml(prompts, entries))
        Return file
    End Function

    Public Function Send(ByVal input As String, ParamArray ByVal answers As DialogResult()) As SendRun
        Return Send(input, answers, Nothing)
    End Function

    ''' <summary>
    ''' Runs the example program on input (its "Key: value" lines; file paths absolute). Each modal
    ''' dialog that opens is recorded, handed to onDialog (when given) and answered with the next of
    ''' answers (Cancel once they run out): the button whose text, else whose DialogResult, is that answer is
    ''' clicked, else the form's DialogResult is set. A dialog still open 10 s after its answer is closed.
    ''' </summary>
    Public Function Send(ByVal input As String, ByVal answers As DialogResult(), ByVal onDialog As Action(Of Form)) As SendRun
        Dim run As New SendRun
        Dim pending As New Queue(Of DialogResult)(answers)
        Dim answered As New Dictionary(Of Form, Date)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim open As List(Of Form) = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
                For Each f As Form In answered.Keys.Where(Function(k) Not open.Contains(k)).ToList()
                    answered.Remove(f)
                Next
                If open.Count = 0 Then Return
                Dim top As Form = open(open.Count - 1)
                If answered.ContainsKey(top) Then
                    If (Now - answered(top)).TotalSeconds > 10 Then top.Close()
                    Return
                End If
                answered(top) = Now
                run.Dialogs.Add(New SeenDialog With {.Caption = top.Text, .Text = DialogText(top), .FormType = top.GetType().Name})
                If onDialog IsNot Nothing Then onDialog(top)
                Dim reply As DialogResult = If(pending.Count > 0, pending.Dequeue(), DialogResult.Cancel)
                top.BeginInvoke(New System.Action(Sub() Answer(top, reply)))
            End Sub
        timer.Start()
        ' Watchdog off the UI thread: after 60 s every dialog still open is closed, so no test hangs.
        Dim started As Date = Now
        Dim done As New Threading.ManualResetEvent(False)
        Dim watchdog As New Threading.Thread(
            Sub()
                Do Until done.WaitOne(5000)
                    If (Now - started).TotalSeconds < 60 Then Continue Do
                    For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                        f.BeginInvoke(New System.Action(AddressOf f.Close))
                    Next
                Loop
            End Sub) With {.IsBackground = True}
        watchdog.Start()
        Try
            run.Result = Host.Run(Host.ParseInput(input))
        Finally
            done.Set()
            watchdog.Join()
            timer.Stop()
            timer.Dispose()
        End Try
        Return run
    End Function

    ''' <summary>Sends each mail in turn in one Outlook, made ready by setup, with the module started
    ''' on the rule; prepare may change each mail before it is sent. A dialog fails the test.</summary>
    Public Function SendEach(ByVal rule As String, ByVal setup As Action(Of Microsoft.Office.Interop.Outlook.Application), ByVal prepare As Action(Of MailItem), ByVal ParamArray mails As String()) As Boolean()
        Host.SaveSettings(Host.ParseInput(rule))
        Dim app As Microsoft.Office.Interop.Outlook.Application = Host.CreateOutlook(Host.ParseInput(""))
        If setup IsNot Nothing Then setup(app)
        Dim dialogs As Integer = 0
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                       dialogs += 1
                                       f.Close()
                                   Next
                               End Sub
        timer.Start()
        Dim m As ElnetoInterfaceEngine.IModuleAPI = Host.StartModule(app)
        Try
            Return mails.Select(Function(text)
                                    Dim mail As MailItem = Host.BuildMail(app, Host.ParseInput(text.Replace("|", vbLf)))
                                    If prepare IsNot Nothing Then prepare(mail)
                                    Return Host.SendMail(mail)
                                End Function).ToArray()
        Finally
            m.Shutdown()
            timer.Dispose()
            Assert.Equal(0, dialogs)
        End Try
    End Function

    Private Sub Answer(ByVal f As Form, ByVal wanted As DialogResult)
        Dim buttons As List(Of Button) = AllControls(f).OfType(Of Button)().Where(Function(b) b.Visible).ToList()
        Dim button As Button = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = wanted.ToString())
        If button Is Nothing Then button = buttons.FirstOrDefault(Function(b) b.DialogResult = wanted)
        If button IsNot Nothing Then
            button.PerformClick()
        Else
            f.DialogResult = wanted
        End If
    End Sub

    ''' <summary>Mono's message box paints its message (kept in the field msgbox_text); other forms
    ''' show theirs in controls.</summary>
    Private Function DialogText(ByVal f As Form) As String
        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If field IsNot Nothing Then Return CStr(field.GetValue(f))
        Return String.Join(vbLf, AllControls(f).Where(Function(c) Not TypeOf c Is Button AndAlso c.Text <> "").Select(Function(c) c.Text))
    End Function

    Private Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

End Module
