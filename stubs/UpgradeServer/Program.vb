' Stand-in for the maker's upgrade server (it can't be had here): a small HTTP server on this machine
' that answers upgrade questions from what it holds, a data file listing the latest version of each
' add-in and its installer file (kept beside the data file).
'   mono UpgradeServer.exe [port, default 8470] [data file, default upgrades.txt beside this program]
' GET /upgrade?engine=ElnetoSoftwareEngine-v<version>&addins=<the engine's "; "-separated list of
'     friendly name; section; version> answers, from the versions sent:
'     "UpgradeAvailable=Yes|UpgradeableAddInName=..|UpgradeableAddInFriendlyName=..|UpgradeableURL=..|UserMessage=.."
'         for the first add-in (the engine first) with a newer version of the same major version,
'     "UpgradeAvailable=No|UserMessage=.." when the only newer versions are new major versions,
'     "No" when everything sent is up to date.
' GET /files/<installer> sends an installer file that the data file names.
Imports System.IO
Imports System.Net
Imports System.Text

Module Program

    Private m_folder As String
    Private ReadOnly m_latest As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)

    Function Main(ByVal args As String()) As Integer
        Dim port As Integer = 8470
        If args.Length > 0 Then port = CInt(args(0))
        Dim dataFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "upgrades.txt")
        If args.Length > 1 Then dataFile = Path.GetFullPath(args(1))
        m_folder = Path.GetDirectoryName(dataFile)

        ' One add-in a line: friendly name | latest version | installer file; "#" starts a remark.
        For Each line As String In File.ReadAllLines(dataFile)
            Dim parts As String() = line.Split("|"c)
            If line.StartsWith("#") OrElse parts.Length < 3 Then Continue For
            m_latest(parts(0).Trim()) = New String() {parts(1).Trim(), parts(2).Trim()}
        Next

        Dim listener As New HttpListener
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Console.WriteLine("Upgrade server listening on http://localhost:" & port & "/ with " & dataFile)

        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context)
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
                context.Response.StatusCode = 500
                context.Response.Close()
            End Try
        Loop
    End Function

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim response As HttpListenerResponse = context.Response
        Dim body As Byte() = Nothing
        Dim requestPath As String = request.Url.AbsolutePath

        If requestPath = "/upgrade" Then
            Dim answerText As String = UpgradeAnswer(request.QueryString("engine"), request.QueryString("addins"),
                                                     request.Url.GetLeftPart(UriPartial.Authority))
            Console.WriteLine("Asked: " & request.QueryString("engine") & " / " & request.QueryString("addins"))
            Console.WriteLine("Answered: " & answerText)
            response.ContentType = "text/plain; charset=utf-8"
            body = Encoding.UTF8.GetBytes(answerText)
        ElseIf requestPath.StartsWith("/files/") Then
            Dim name As String = Path.GetFileName(Uri.UnescapeDataString(requestPath.Substring(7)))
            Dim installer As String = Path.Combine(m_folder, name)
            If m_latest.Values.Any(Function(held) held(1).Equals(name, StringComparison.OrdinalIgnoreCase)) AndAlso File.Exists(installer) Then
                Console.WriteLine("Sending " & installer)
                response.ContentType = "application/octet-stream"
                body = File.ReadAllBytes(installer)
            End If
        End If

        If body Is Nothing Then
            Console.WriteLine("Not found: " & request.Url.ToString())
            response.StatusCode = 404
            body = Encoding.UTF8.GetBytes("Not found")
        End If
        response.ContentLength64 = body.Length
        response.OutputStream.Write(body, 0, body.Length)
        response.Close()
    End Sub

    ''' <summary>The answer to the versions sent (see the top of this file).</summary>
    Private Function UpgradeAnswer(ByVal engine As String, ByVal addIns As String, ByVal serverAddress As String) As String
        ' Each add-in sent: friendly name, section, version; the engine ("name-vversion") first.
        Dim sent As New List(Of String())
        Dim names As String() = If(addIns, "").Split(New String() {"; "}, StringSplitOptions.RemoveEmptyEntries)
        For ii As Integer = 0 To names.Length - 3 Step 3
            Dim version As String = names(ii + 2)
            sent.Add(New String() {names(ii).Trim(), names(ii + 1).Trim(), version.Substring(version.IndexOf("="c) + 1).Trim()})
        Next
        Dim dash As Integer = If(engine, "").LastIndexOf("-v")
        If dash > 0 Then
            Dim engineName As String = engine.Substring(0, dash)
            Dim listed As String() = sent.FirstOrDefault(Function(addIn) addIn(0) = engineName)
            sent.Remove(listed)
            sent.Insert(0, New String() {engineName, If(listed Is Nothing, engineName, listed(1)), engine.Substring(dash + 2)})
        End If

        Dim notAutomatic As String = ""
        For Each addIn As String() In sent
            Dim held As String() = Nothing
            Dim have As Version = Nothing
            Dim latest As Version = Nothing
            If Not m_latest.TryGetValue(addIn(0), held) OrElse Not Version.TryParse(addIn(2), have) OrElse
                    Not Version.TryParse(held(0), latest) OrElse latest <= have Then
                Continue For
            End If
            If latest.Major > have.Major Then
                If notAutomatic = "" Then
                    notAutomatic = addIn(0) & " " & held(0) & " is out. It is a new major version, which version " & addIn(2) &
                        " does not upgrade to by itself.~Please get it from the web site."
                End If
                Continue For
            End If
            Return "UpgradeAvailable=Yes|UpgradeableAddInName=" & addIn(1) & "|UpgradeableAddInFriendlyName=" & addIn(0) &
                "|UpgradeableURL=" & serverAddress & "/files/" & Uri.EscapeDataString(held(1)) &
                "|UserMessage=" & addIn(0) & " " & held(0) & " is available.~You have version " & addIn(2) & "."
        Next

        If notAutomatic <> "" Then Return "UpgradeAvailable=No|UserMessage=" & notAutomatic
        Return "No"
    End Function

End Module
