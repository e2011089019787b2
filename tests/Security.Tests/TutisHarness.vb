Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports XDMessaging

''' <summary>The engine's side of Tutis for the tests: listens on OutlookCommand, sends on TutisCommand.</summary>
Friend Class TutisEngineSide
    Implements IDisposable

    Private ReadOnly m_listener As IXDListener
    Private ReadOnly m_broadcaster As IXDBroadcaster
    Private ReadOnly m_received As New BlockingCollection(Of String)

    Public Sub New()
        Dim client As New XDMessagingClient
        m_listener = client.Listeners.GetListenerForMode(XDTransportMode.Compatibility)
        AddHandler m_listener.MessageReceived, Sub(sender, e) m_received.Add(e.DataGram.Message)
        m_listener.RegisterChannel("OutlookCommand")
        m_broadcaster = client.Broadcasters.GetBroadcasterForMode(XDTransportMode.Compatibility)
    End Sub

    Public Sub Send(ByVal command As String)
        m_broadcaster.SendToChannel("TutisCommand", command)
    End Sub

    ''' <summary>The next message from Tutis, Nothing after the timeout.</summary>
    Public Function NextMessage(Optional ByVal seconds As Integer = 20) As String
        Dim message As String = Nothing
        m_received.TryTake(message, seconds * 1000)
        Return message
    End Function

    ''' <summary>Waits for Tutis's start ("7", then "0" and its handle) and returns the ready message.</summary>
    Public Function WaitForStart() As String
        Assert.Equal("7", NextMessage(30))
        Dim ready As String = NextMessage()
        Assert.StartsWith("0", ready)
        Return ready
    End Function

    ''' <summary>Sends the command and then "0"; returns what Tutis sent before answering the "0".</summary>
    Public Function SendAndCollect(ByVal command As String, ByVal ready As String, Optional ByVal seconds As Integer = 30) As List(Of String)
        Send(command)
        Send("0")
        Dim messages As New List(Of String)
        Do
            Dim message As String = NextMessage(seconds)
            Assert.NotNull(message)
            If message = ready Then Return messages
            messages.Add(message)
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_listener.Dispose()
    End Sub

End Class

''' <summary>Tutis.exe run under Mono, as a program, from a program folder of its own.</summary>
Friend Class TutisProcess
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "TutisTest-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Process As Process

    ''' <summary>Copies Tutis and the assemblies it needs; files(name) = contents are laid beside it.</summary>
    Public Sub New(Optional ByVal files As Dictionary(Of String, String) = Nothing)
        Dim tutis As Assembly = GetType(Tutis.frmMain).Assembly
        Dim binFolder As String = Path.GetDirectoryName(tutis.Location)
        Directory.CreateDirectory(Folder)
        CopyWithReferences(tutis, binFolder, New HashSet(Of String))
        ' The packages the build lays beside it (System.Resources.Extensions reads the form resources).
        For Each package As String In Directory.GetFiles(binFolder, "System.*.dll")
            If Not File.Exists(Path.Combine(Folder, Path.GetFileName(package))) Then File.Copy(package, Path.Combine(Folder, Path.GetFileName(package)))
        Next
        For Each name As String In {"Tutis.exe.config", "ElnetoSoftware.lang"}
            File.Copy(Path.Combine(binFolder, name), Path.Combine(Folder, name))
        Next
        If files IsNot Nothing Then
            For Each item As KeyValuePair(Of String, String) In files
                File.WriteAllText(Path.Combine(Folder, item.Key), item.Value)
            Next
        End If

        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(Folder, "Tutis.exe") & """")
        start.UseShellExecute = False
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Process = Process.Start(start)
    End Sub

    Private Sub CopyWithReferences(ByVal assembly As Assembly, ByVal binFolder As String, ByVal copied As HashSet(Of String))
        Dim source As String = assembly.Location
        If Path.GetDirectoryName(source) <> binFolder OrElse Not copied.Add(source) Then Exit Sub
        File.Copy(source, Path.Combine(Folder, Path.GetFileName(source)))
        For Each reference As AssemblyName In assembly.GetReferencedAssemblies()
            If File.Exists(Path.Combine(binFolder, reference.Name & ".dll")) Then
                CopyWithReferences(Assembly.Load(reference), binFolder, copied)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Process.HasExited Then Process.Kill()
        Process.WaitForExit(10000)
        Directory.Delete(Folder, True)
    End Sub

End Class

''' <summary>
''' frmMain run in this process as Tutis runs it (Application.Run on a thread of its own). Every 100 ms,
''' answer is called on that thread with each open form other than frmMain, so the test answers dialogs.
''' Disposing sends "5", as the engine does.
''' </summary>
Friend Class TutisInProcess
    Implements IDisposable

    Private ReadOnly m_thread As Thread
    Private ReadOnly m_engine As TutisEngineSide

    Public Sub New(ByVal engine As TutisEngineSide, ByVal answer As Action(Of Form))
        m_engine = engine
        m_thread = New Thread(Sub()
                                  Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                                  AddHandler timer.Tick, Sub()
                                                             For Each openForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                                 If Not TypeOf openForm Is Tutis.frmMain Then answer(openForm)
                                                             Next
                                                         End Sub
                                  timer.Start()
                                  Application.Run(New Tutis.frmMain)
                                  timer.Dispose()
                              End Sub)
        m_thread.SetApartmentState(ApartmentState.STA)
        m_thread.IsBackground = True
        m_thread.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_engine.Send("5")
        Assert.True(m_thread.Join(20000), "Tutis did not end on command 5")
    End Sub

End Class

''' <summary>Settings (app ElnetoSoftware) set or changed by a test, put back as they were on Dispose.</summary>
Friend Class TutisSettings
    Implements IDisposable

    Private Const m_app As String = "ElnetoSoftware"
    Private Const m_absent As String = ChrW(0)
    Private ReadOnly m_original As New Dictionary(Of String(), String)
    Public ReadOnly LogFile As String = Path.Combine(Path.GetTempPath(), "TutisTest-" & Guid.NewGuid().ToString("N") & ".log")

    ''' <summary>Logging to LogFile is on; the keys named by Track are put back too.</summary>
    Public Sub New(ParamArray ByVal tracked As String())
        Save("ElnetoSoftware", "LoggingWanted", "True")
        Save("ElnetoSoftware", "LogFilePathName", LogFile)
        For Each key As String In tracked
            Dim parts As String() = key.Split("/"c)
            Track(parts(0), parts(1))
        Next
    End Sub

    Public Sub Track(ByVal section As String, ByVal key As String)
        If Not m_original.Keys.Any(Function(k) k(0) = section AndAlso k(1) = key) Then
            m_original.Add(New String() {section, key}, GetSetting(m_app, section, key, m_absent))
        End If
    End Sub

    Public Sub Save(ByVal section As String, ByVal key As String, ByVal value As String)
        Track(section, key)
        SaveSetting(m_app, section, key, value)
    End Sub

    ''' <summary>Removes the key for the time of the test.</summary>
    Public Sub Remove(ByVal section As String, ByVal key As String)
        Track(section, key)
        Try
            DeleteSetting(m_app, section, key)
        Catch ex As ArgumentException
        End Try
    End Sub

    Public Function Log() As String
        Return If(File.Exists(LogFile), File.ReadAllText(LogFile), "")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each item As KeyValuePair(Of String(), String) In m_original
            If item.Value = m_absent Then
                Try
                    DeleteSetting(m_app, item.Key(0), item.Key(1))
                Catch ex As ArgumentException
                End Try
            Else
                SaveSetting(m_app, item.Key(0), item.Key(1), item.Value)
            End If
        Next
        File.Delete(LogFile)
    End Sub

End Class

''' <summary>The upgrade server stand-in run under Mono on a free port, holding the add-ins given.</summary>
Friend Class TutisUpgradeServer
    Implements IDisposable

    Private ReadOnly m_folder As String = Path.Combine(Path.GetTempPath(), "TutisTestServer-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_process As Process
    Public ReadOnly URL As String

    ''' <summary>heldLines: "friendly name|latest version|StandInSetup.exe" lines of its data file.</summary>
    Public Sub New(ParamArray ByVal heldLines As String())
        ' The server's build output: stubs/UpgradeServer/bin/<configuration>/net48 in this repository.
        Dim testBin As New DirectoryInfo(Path.GetDirectoryName(GetType(TutisUpgradeServer).Assembly.Location))
        Dim serverBin As String = Path.Combine(testBin.Parent.Parent.Parent.Parent.Parent.FullName, "stubs", "UpgradeServer", "bin", testBin.Parent.Name, testBin.Name)
        Directory.CreateDirectory(m_folder)
        File.WriteAllLines(Path.Combine(m_folder, "upgrades.txt"), heldLines)
        File.Copy(Path.Combine(serverBin, "StandInSetup.exe"), Path.Combine(m_folder, "StandInSetup.exe"))

        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        URL = "http://localhost:" & port & "/"

        Dim listening As New ManualResetEventSlim
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(serverBin, "UpgradeServer.exe") & """ " & port & " """ & Path.Combine(m_folder, "upgrades.txt") & """")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        m_process = New Process With {.StartInfo = start}
        AddHandler m_process.OutputDataReceived, Sub(sender, e)
                                                     If e.Data IsNot Nothing AndAlso e.Data.Contains("listening") Then listening.Set()
                                                 End Sub
        m_process.Start()
        m_process.BeginOutputReadLine()
        Assert.True(listening.Wait(30000), "The upgrade server did not start")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_process.HasExited Then m_process.Kill()
        m_process.WaitForExit(10000)
        Directory.Delete(m_folder, True)
    End Sub

End Class
