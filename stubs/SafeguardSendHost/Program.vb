' The example program for the SafeguardSend module. It plays the host that loads the module, the
' engine (ElnetoInterfaceEngine) inside Outlook, which is outside code that can't be had here, and does
' the host's part and no more: it creates the Outlook stand-in with a current user, starts
' CSafeguardSend through IModuleAPI.Startup, builds a mail from its input, sends it (MailItem.Send
' raises ItemSend, which the module answers through AllowedToSend) and prints whether the send went
' ahead and the mail as it left. Prompts the module shows are real modal dialogs.
'
' Usage:  MONO_IOMAP=all xvfb-run -a mono SafeguardSendHost.exe <input file>
'
' The input file holds "Key: value" lines. Keys are not case sensitive, blank lines and lines that
' start with "#" are skipped, and the keys marked * may be given more than once. File paths are
' relative to the input file's folder; setting values are saved as written.
'   Setting: Name = value        * a setting of the module (section SafeguardSend) saved before it
'                                  starts; "Section/Name = value" saves under another section of the
'                                  same app title, e.g. "ElnetoSoftware/LoggingWanted = True".
'   User: Name <address>           the Outlook profile's user (default Host User <host.user@example.com>)
'   DL: Name <address> = member; member   * a distribution list in the address book and its members
'   PrivateDL: Name <address> = member; member   * the same, as a private contact group
'   PublicFolder: \\Store\Folder\Sub   a public folder in Outlook's stores (created with its parents)
'   PublicFolderSettings: file     the body of the item "Safeguard Send Settings" in that folder
'   From: address                  the mail's From (sent on behalf of); default: the profile's user
'   To: / CC: / BCC: recipient; recipient   * recipients: "Name <address>", an address, or the
'                                  name of an address-book entry or distribution list
'   Subject: text
'   Format: plain | html | rtf     the body's format (default html)
'   Body: text                   * one line of the body (repeat the key for more lines)
'   Attach: file                 * a file attached to the mail
'   Class: message class           (default IPM.Note)
'   Button: caption              * a button that another add-in puts on every mail window's ribbon
'
' Output: "Send: went ahead" or "Send: stopped", then the mail: From, Subject, Class, one line per
' recipient with its type, the body format and body (in its own form: text, HTML or RTF), and one
' line per attachment, then "Pressed: caption" for each ribbon button the module pressed.
Imports System.IO
Imports System.Text
Imports ElnetoInterfaceEngine
Imports Microsoft.Office.Interop.Outlook
Imports Application = Microsoft.Office.Interop.Outlook.Application

Namespace SafeguardSendHost

    ''' <summary>The input's "Key: value" lines, in order.</summary>
    Public Class HostInput
        Public ReadOnly Lines As New List(Of KeyValuePair(Of String, String))
        Public BaseFolder As String = ""

        ''' <summary>Every value given for the key, in order.</summary>
        Public Function Values(ByVal key As String) As List(Of String)
            Return Lines.Where(Function(l) String.Equals(l.Key, key, StringComparison.OrdinalIgnoreCase)).Select(Function(l) l.Value).ToList()
        End Function

        ''' <summary>The last value given for the key, or the default.</summary>
        Public Function Value(ByVal key As String, Optional ByVal [default] As String = "") As String
            Dim all As List(Of String) = Values(key)
            Return If(all.Count = 0, [default], all(all.Count - 1))
        End Function

        Public Function FilePath(ByVal value As String) As String
            Return Path.Combine(BaseFolder, value)
        End Function
    End Class

    ''' <summary>The outcome of one send: whether it went ahead, and the Outlook and mail it used.</summary>
    Public Class SendResult
        Public WentAhead As Boolean
        Public Outlook As Application
        Public Mail As MailItem

        ''' <summary>The mail as it left, as the program prints it.</summary>
        Public Overrides Function ToString() As String
            Return Host.Describe(Mail, WentAhead)
        End Function
    End Class

    ''' <summary>The engine the module is started by: it hands the module the Outlook it runs in.</summary>
    Public Class HostEngine
        Implements IEngineAPI

        Private ReadOnly m_olApp As Application

        Public Sub New(ByVal olApp As Application)
            m_olApp = olApp
        End Sub

        Public ReadOnly Property olApp As Application Implements IEngineAPI.olApp
            Get
                Return m_olApp
            End Get
        End Property
    End Class

    Public Module Host

        <STAThread>
        Public Function Main(ByVal args As String()) As Integer
            If args.Length <> 1 OrElse Not File.Exists(args(0)) Then
                Console.Error.WriteLine("Usage: SafeguardSendHost.exe <input file>  (see the top of Program.vb for its keys)")
                Return 2
            End If
            Dim input As HostInput = ParseInput(File.ReadAllText(args(0)), Path.GetDirectoryName(Path.GetFullPath(args(0))))
            Console.Write(Run(input).ToString())
            Return 0
        End Function

        Public Function ParseInput(ByVal text As String, Optional ByVal baseFolder As String = "") As HostInput
            Dim input As New HostInput With {.BaseFolder = baseFolder}
            For Each line As String In text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
                Dim colon As Integer = line.IndexOf(":"c)
                If line.Trim() = "" OrElse line.TrimStart().StartsWith("#") OrElse colon < 1 Then Continue For
                input.Lines.Add(New KeyValuePair(Of String, String)(line.Substring(0, colon).Trim(), line.Substring(colon + 1).Trim()))
            Next
            Return input
        End Function

        ''' <summary>Saves the input's Setting lines, as the user's settings the module reads.</summary>
        Public Sub SaveSettings(ByVal input As HostInput)
            For Each setting As String In input.Values("Setting")
                Dim equals As Integer = setting.IndexOf("="c)
                Dim name As String = setting.Substring(0, equals).Trim()
                Dim section As String = "SafeguardSend"
                If name.Contains("/") Then
                    section = name.Substring(0, name.IndexOf("/"c))
                    name = name.Substring(section.Length + 1)
                End If
                SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), section, name, setting.Substring(equals + 1).Trim())
            Next
        End Sub

        ''' <summary>Outlook with the profile's user, the ribbon buttons of other add-ins, the address
        ''' book's distribution lists and the public folder holding the settings item.</summary>
        Public Function CreateOutlook(ByVal input As HostInput) As Application
            Dim app As New Application()
            Dim name As String = "", address As String = ""
            SplitAddress(input.Value("User", "Host User <host.user@example.com>"), name, address)
            app.Session.SetCurrentUser(name, address)
            app.RibbonButtons.AddRange(input.Values("Button"))

            For Each key As String In {"DL", "PrivateDL"}
                For Each dl As String In input.Values(key)
                    Dim equals As Integer = dl.IndexOf("="c)
                    If equals < 0 Then equals = dl.Length
                    SplitAddress(dl.Substring(0, equals), name, address)
                    Dim list As AddressEntry = app.Session.AddressEntries.AddDistributionList(name, address, key = "PrivateDL")
                    For Each member As String In dl.Substring(Math.Min(equals + 1, dl.Length)).Split(";"c)
                        If member.Trim() = "" Then Continue For
                        SplitAddress(member, name, address)
                        list.Members.Add("SMTP", name, address)
                    Next
                Next
            Next

            If input.Value("PublicFolder") <> "" Then
                Dim folders As Folders = app.Session.Folders
                Dim folder As Folder = Nothing
                For Each part As String In input.Value("PublicFolder").TrimStart("\"c).Split("\"c)
                    folder = Nothing
                    For i As Integer = 1 To folders.Count
                        If String.Equals(folders(i).Name, part, StringComparison.OrdinalIgnoreCase) Then folder = folders(i)
                    Next
                    If folder Is Nothing Then folder = folders.Add(part)
                    folders = folder.Folders
                Next
                If input.Value("PublicFolderSettings") <> "" Then
                    Dim item As MailItem = CType(folder.Items.Add(), MailItem)
                    item.BodyFormat = OlBodyFormat.olFormatPlain
                    item.Subject = "Safeguard Send Settings"
                    item.Body = File.ReadAllText(input.FilePath(input.Value("PublicFolderSettings")))
                    item.Save()
                End If
            End If
            Return app
        End Function

        ''' <summary>Starts the module the way the engine does, through IModuleAPI.</summary>
        Public Function StartModule(ByVal app As Application) As IModuleAPI
            Dim m As IModuleAPI = New SafeguardSend.CSafeguardSend()
            m.Startup(New HostEngine(app))
            Return m
        End Function

        ''' <summary>A new mail built from the input, as a user composes it.</summary>
        Public Function BuildMail(ByVal app As Application, ByVal input As HostInput) As MailItem
            Dim mail As MailItem = CType(app.CreateItem(OlItemType.olMailItem), MailItem)
            Select Case input.Value("Format", "html").ToLowerInvariant()
                Case "plain", "text" : mail.BodyFormat = OlBodyFormat.olFormatPlain
                Case "rtf" : mail.BodyFormat = OlBodyFormat.olFormatRichText
                Case Else : mail.BodyFormat = OlBodyFormat.olFormatHTML
            End Select
            mail.Subject = input.Value("Subject")
            mail.Body = String.Join(vbCrLf, input.Values("Body"))
            mail.MessageClass = input.Value("Class", "IPM.Note")
            If input.Value("From") <> "" Then mail.SentOnBehalfOfName = input.Value("From")

            Dim types As New Dictionary(Of String, OlMailRecipientType) From {
                {"To", OlMailRecipientType.olTo}, {"CC", OlMailRecipientType.olCC}, {"BCC", OlMailRecipientType.olBCC}}
            For Each line As KeyValuePair(Of String, String) In input.Lines
                Dim key As String = types.Keys.FirstOrDefault(Function(k) String.Equals(k, line.Key, StringComparison.OrdinalIgnoreCase))
                If key Is Nothing Then Continue For
                For Each text As String In line.Value.Split(";"c)
                    If text.Trim() = "" Then Continue For
                    Dim name As String = "", address As String = ""
                    SplitAddress(text, name, address)
                    ' A "Name <address>" recipient goes in the address book, so that it keeps its name.
                    If name <> address Then app.Session.AddressEntries.Add("SMTP", name, address)
                    mail.Recipients.Add(address).Type = types(key)
                Next
            Next

            For Each file As String In input.Values("Attach")
                mail.Attachments.Add(input.FilePath(file))
            Next
            Return mail
        End Function

        ''' <summary>Opens the mail's window (as the user who composed it sees it) and sends it;
        ''' returns whether the send went ahead.</summary>
        Public Function SendMail(ByVal mail As MailItem) As Boolean
            mail.Display()
            mail.Send()
            Return mail.Sent
        End Function

        ''' <summary>The whole run: settings, Outlook, the module's start, the mail and its send.</summary>
        Public Function Run(ByVal input As HostInput) As SendResult
            SaveSettings(input)
            Dim result As New SendResult With {.Outlook = CreateOutlook(input)}
            Dim m As IModuleAPI = StartModule(result.Outlook)
            Try
                result.Mail = BuildMail(result.Outlook, input)
                result.WentAhead = SendMail(result.Mail)
            Finally
                m.Shutdown()
            End Try
            Return result
        End Function

        Public Function Describe(ByVal mail As MailItem, ByVal wentAhead As Boolean) As String
            Dim s As New StringBuilder()
            s.AppendLine("Send: " & If(wentAhead, "went ahead", "stopped"))
            s.AppendLine("From: " & If(mail.SentOnBehalfOfName <> "", mail.SentOnBehalfOfName, mail.SenderEmailAddress))
            s.AppendLine("Subject: " & mail.Subject)
            s.AppendLine("Class: " & mail.MessageClass)
            For i As Integer = 1 To mail.Recipients.Count
                Dim r As Recipient = mail.Recipients(i)
                Dim kind As String = If(r.AddressEntry IsNot Nothing AndAlso r.AddressEntry.Members IsNot Nothing, " (distribution list)", "")
                s.AppendLine(CType(r.Type, OlMailRecipientType).ToString().Substring(2) & ": " & r.Name & " <" & r.Address & ">" & kind)
            Next
            Select Case mail.BodyFormat
                Case OlBodyFormat.olFormatHTML
                    s.AppendLine("Body (HTML):").AppendLine(mail.HTMLBody)
                Case OlBodyFormat.olFormatRichText
                    s.AppendLine("Body (RTF):").AppendLine(Encoding.GetEncoding(28591).GetString(mail.RTFBody))
                Case Else
                    s.AppendLine("Body (plain):").AppendLine(mail.Body)
            End Select
            For i As Integer = 1 To mail.Attachments.Count
                s.AppendLine("Attachment: " & mail.Attachments(i).DisplayName & " (" & mail.Attachments(i).Size & " bytes)")
            Next
            For Each caption As String In mail.GetInspector.ExecutedButtons
                s.AppendLine("Pressed: " & caption)
            Next
            Return s.ToString()
        End Function

        ''' <summary>"Name &lt;address&gt;" into its parts; a bare address is its own name.</summary>
        Private Sub SplitAddress(ByVal text As String, ByRef name As String, ByRef address As String)
            text = text.Trim()
            Dim lt As Integer = text.IndexOf("<"c)
            If lt >= 0 AndAlso text.EndsWith(">") Then
                address = text.Substring(lt + 1, text.Length - lt - 2).Trim()
                name = text.Substring(0, lt).Trim()
                If name = "" Then name = address
            Else
                name = text
                address = text
            End If
        End Sub

    End Module

End Namespace
