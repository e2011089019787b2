Imports System.Runtime.InteropServices
Imports XDMessaging
Imports XDMessaging.Entities
Imports ElnetoShared
Imports ElnetoRegistration

''' <summary>
''' Runs as a hidden, message-driven worker: XDMessaging listeners put each incoming message on a
''' queue, and a one-second timer takes at most one message per tick and dispatches it by its first
''' character. Security commands walk a "; "-separated list of name/section/version triples and can
''' disable a module by broadcasting a command on the "OutlookCommand" channel. Upgrade commands
''' parse key=value pairs and show dialogs. Volume licence state (HasReadVolLicx, LicensedAddins) is
''' loaded lazily from the first *.licx file in the application folder and shared by AllowedToRun
''' and CheckDuplicateEliminators. InitializeMode must run before any broadcast, because it creates
''' m_broadcast; the exit command tears down the listener and timer before closing.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Add-in ids read from the registry that CheckForSecurity treats specially: 40 and -1 are
    ''' skipped, and 32 is routed to CheckDuplicateEliminators, which also assigns 32 to bundle
    ''' licence files.
    ''' </summary>
    Private Const m_addInIdContactsSortOrder As Integer = 40
    Private Const m_addInIdInternal As Integer = -1
    Private Const m_addInIdDuplicateEliminators As Integer = 32
    ''' <summary>
    ''' Set to True once a .licx file has been decrypted, and never reset. It stops later re-reads
    ''' and, for command "4", suppresses the upgrade check.
    ''' </summary>
    Public Property HasReadVolLicx As Boolean = False

    ''' <summary>
    ''' Nothing until a .licx file is read. Entries are compared exactly against section names in
    ''' AllowedToRun, and against space-stripped licence-file contents in CheckDuplicateEliminators.
    ''' </summary>
    Public Property LicensedAddins As List(Of String)

    ''' <summary>
    ''' The first character of a channel message selects the command and the rest is its data.
    ''' ProcessChannelMessage handles "0" to "5", while "6" and "7" prefix messages this form
    ''' broadcasts to the "OutlookCommand" channel.
    ''' </summary>
    Private Const m_commandReady As String = "0"
    Private Const m_commandCheckForUpdates As String = "1"
    Private Const m_commandCheckForUpdatesShowProgress As String = "2"
    Private Const m_commandCheckSecurity As String = "3"
    Private Const m_commandCheckForSecurityThenUpdates As String = "4"
    Private Const m_commandExit As String = "5"
    Private Const m_commandOutlookDisableOneModule As String = "6"
    Private Const m_commandOutlookTakeFocusBack As String = "7"
    Private Const m_commandOutlookSendMessageToModule As String = "8"
    Private Const m_commandOutlookSendEmail As String = "9"
    Private Const m_commandCheckSecurityOneModule As String = "A"


    Private m_command As Integer
    Private m_commandData As String
    ''' <summary>
    ''' Re-entry guard for m_timer_Tick: a tick that fires while a message is still being handled
    ''' (for example during DoEvents or an open dialog) returns at once instead of dequeuing another
    ''' message.
    ''' </summary>
    Private m_currentlyProcessing As Boolean


    ''' <summary>
    ''' Buffers raw messages from OnMessageReceived so they are processed on timer ticks, one per
    ''' tick; a burst of five messages takes about five seconds to drain.
    ''' </summary>
    Private m_queue As Queue
    Private WithEvents m_timer As Timer

    Private m_broadcast As IXDBroadcaster
    Private m_client As XDMessagingClient
    Private WithEvents m_listener As IXDListener
    Private m_uniqueInstanceName As String
    Private m_langStrings As Dictionary(Of String, String)

    ''' <summary>
    ''' Startup order matters: the utility layer is initialised, the queue and timer are created,
    ''' then the listener and broadcaster, and only then are the focus and ready messages sent. The
    ''' form stays hidden afterwards.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo errHandler

        YSUtil_SetTheme(Me)

        Cursor.Current = Cursors.WaitCursor

        ' An empty stored profile falls back to the default profile name for YSUtil_Initialize.
        Dim currentProfile As String = GetSetting(appName:="ElnetoSoftware", section:="ElnetoSoftware", key:="CurrentProfile", [default]:="")
        If currentProfile <> "" Then
            YSUtil_Initialize(currentProfile, "ElnetoSoftware")
        Else
            YSUtil_Initialize("ElnetoSoftware", "ElnetoSoftware")
        End If


        WriteToLog("Load", "Entering with " & Handle.ToString)

        m_currentlyProcessing = False
        ' The queue must exist before InitializeMode registers the listener, because
        ' OnMessageReceived enqueues into it as soon as messages arrive.
        m_queue = New Queue
        m_timer = New Timer()

        ' Use a 1 second Interval 
        m_timer.Interval = 1000
        ' Start the timer... 

        m_timer.Start()
        ' Creates m_broadcast, which GiveFocusBack and the ready broadcast below both need.
        InitializeMode(XDTransportMode.Compatibility)
        GiveFocusBack()
        ' The ready message is "0" followed by the window handle, so a handle of 131234 gives
        ' "0131234". The same reply is sent whenever a "0" command arrives.
        m_broadcast.SendToChannel("OutlookCommand", m_commandReady & Handle.ToString)

        ' Hidden by default; only CheckForUpgrades with showProgress makes it visible.
        Visible = False
        Cursor.Current = Cursors.Default
VBErrorHandler:

        Exit Sub

errHandler:
        Cursor.Current = Cursors.Default
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "Tutis.Load")                       '*** ADDIN


    End Sub

    ''' <summary>
    ''' Disposes any earlier listener before creating a new one, so re-initialising does not leave
    ''' two listeners feeding the queue. Because m_listener is declared WithEvents, assigning it
    ''' rewires the MessageReceived handler.
    ''' </summary>
    Private Sub InitializeMode(ByVal mode As XDTransportMode)

        ' Product name plus window handle, e.g. "Name:131234".
        m_uniqueInstanceName = My.Application.Info.ProductName & ":" & Handle.ToString()

        If m_listener IsNot Nothing Then
            m_listener.Dispose()
            m_listener = Nothing
        End If

        ' First, let's create an XDMessagingClient.
        m_client = New XDMessagingClient()

        ' Then, get a broadcaster and a listener instance.
        ' We specify which broadcasting 'mode' to use, during construction.

        m_listener = m_client.Listeners.GetListenerForMode(mode)

        ' Tell the listener to "listen" on the discrete broadcast channels that are relevant to this client.
        ' NOTE:  There are two methods for registering/unregistering:
        ' 1) A method which takes in a single string (the channel name) (used in this class)
        ' 2) A method which takes in a string array of channel names

        m_listener.RegisterChannel("TutisCommand")
        ' Messages on both "TutisCommand" and "BinaryChannel1" go through the same queue and
        ' dispatch.
        m_listener.RegisterChannel("BinaryChannel1")

        ' The broadcaster uses the same transport mode as the listener, so outgoing replies use
        ' the same transport as incoming commands.
        m_broadcast = m_client.Broadcasters.GetBroadcasterForMode(mode)


    End Sub

    ''' <summary>
    ''' Only enqueues the message; all command handling is deferred to m_timer_Tick.
    ''' </summary>
    Private Sub OnMessageReceived(ByVal sender As Object, ByVal e As XDMessageEventArgs) Handles m_listener.MessageReceived

        On Error GoTo errHandler
        Dim message As String = e.DataGram.Message

        m_queue.Enqueue(message)
VBErrorHandler:

        Exit Sub
errHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "Tutis.OnMessageReceived")                       '*** ADDIN
    End Sub

    ''' <summary>
    ''' Handles at most one queued message per tick and sets the guard flag around the work so
    ''' overlapping ticks cannot process messages concurrently.
    ''' </summary>
    Private Sub m_timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_timer.Tick

        On Error GoTo errHandler
        If m_currentlyProcessing Then
            Exit Sub
        End If
        m_currentlyProcessing = True

        Dim channelMessage As String

        If m_queue.Count > 0 Then
            WriteToLog("TimerTick", "Processing message")
            channelMessage = m_queue.Dequeue
            ProcessChannelMessage(channelMessage)
        End If

        ' Clears the guard so the next tick can dequeue.
        m_currentlyProcessing = False

VBErrorHandler:

        Exit Sub
errHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.TimerTick")                       '*** ADDIN
        ' Also clears the guard on failure; otherwise one error would block every later message.
        m_currentlyProcessing = False
    End Sub

    ''' <summary>
    ''' Splits a message into a one-character command and its data: "4A; B; 1.0" gives command "4"
    ''' and data "A; B; 1.0". An empty message makes Substring fail, which is reported through
    ''' errHandler.
    ''' </summary>
    Private Sub ProcessChannelMessage(ChannelMessage As String)

        On Error GoTo errHandler

        Dim command As String
        command = ChannelMessage.Substring(0, 1)
        Dim commandData As String
        commandData = ChannelMessage.Substring(1)
        Select Case command
            Case m_commandCheckSecurity
                CheckForSecurity(commandData)
            ' Runs the security check first because it may load the volume licence and set
            ' HasReadVolLicx. The upgrade check then runs only if no volume licence was read.
            Case m_commandCheckForSecurityThenUpdates
                CheckForSecurity(commandData)
                If Not HasReadVolLicx Then
                    WriteToLog("Check For Upgrades", ChannelMessage)
                    CheckForUpgrades(commandData)
                Else
                    WriteToLog("Do Not Check For Upgrades Has Volume LICX", ChannelMessage)
                End If
            ' Unlike "4", this looks for any *.licx file on disk instead of relying on
            ' HasReadVolLicx.
            Case m_commandCheckForUpdates
                Dim cfl As New CFileList
                cfl.FileNameMask = "*.licx"
                cfl.FolderName = My.Application.Info.DirectoryPath

                If cfl.FileCount() = 0 Then
                    WriteToLog("Check For Upgrades", ChannelMessage)
                    CheckForUpgrades(commandData)
                Else
                    WriteToLog("Do Not Check For Upgrades Has Volume LICX", ChannelMessage)
                End If
            ' Same as "1", but CheckForUpgrades shows the form and a completion notice.
            Case m_commandCheckForUpdatesShowProgress
                Dim cfl As New CFileList
                cfl.FileNameMask = "*.licx"
                cfl.FolderName = My.Application.Info.DirectoryPath

                If cfl.FileCount() = 0 Then
                    WriteToLog("Check For Upgrades", ChannelMessage)
                    CheckForUpgrades(commandData, True)
                Else
                    WriteToLog("Do Not Check For Upgrades Has Volume LICX", ChannelMessage)
                End If
            Case m_commandReady
                m_broadcast.SendToChannel("OutlookCommand", m_commandReady & Handle.ToString)
            ' Unregisters the channels and disposes the listener, then stops and disposes the
            ' timer before closing, so no further tick runs against the released broadcaster.
            Case m_commandExit
                WriteToLog("MessageReceived", "Exiting")
                m_listener.UnRegisterChannel("TutisCommand")
                m_listener.UnRegisterChannel("BinaryChannel1")
                m_listener.Dispose()
                m_listener = Nothing
                m_broadcast = Nothing
                m_client = Nothing
                m_timer.Stop()
                m_timer.Dispose()
                m_timer = Nothing

                Me.Close()
                Application.Exit()
            ' Unknown commands are only logged.
            Case Else
                WriteToLog("MessageReceived", "Unknown command")
        End Select


VBErrorHandler:
        Exit Sub


errHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "Tutis.ProcessChannelMessage")                       '*** ADDIN


    End Sub


    ''' <summary>
    ''' Walks the data in steps of three entries, friendly name then section then version. For "A;
    ''' SecA; 1.0; B; SecB; 2.0", ii takes the values 0 and 3. Entries named as the engine are
    ''' skipped. Each other module's add-in id comes from the registry under its friendly name
    ''' (default 0). Returns True after the loop, or False after showing an error box; a count that
    ''' is not a multiple of three indexes past the end and lands in errHandler.
    ''' </summary>
    Private Function CheckForSecurity(commandData As String) As Boolean
        On Error GoTo errHandler
        WriteToLog("Tick", "Entering")

        Dim returnValue As Boolean = False
        Dim returnData As String
        Dim delimeters As String() = New String() {"; "}
        Dim names() As String
        Dim section As String
        Dim friendlyName As String

        Dim addInId As Integer
        Dim ii As Integer

        Dim version As String
        Dim lineNumber As Integer


        ' lineNumber is a progress marker reported in the error message box.
        lineNumber = 10

        returnData = commandData

        'Split the QI message into computer specific chunks
        lineNumber = 12

        ' RemoveEmptyEntries drops empty pieces, such as the one after a trailing "; ", so they
        ' cannot shift the triples.
        names = returnData.Split(delimeters, StringSplitOptions.RemoveEmptyEntries)
        WriteToLog("Tick", "Names: " & returnData)
        For ii = 0 To names.Length - 1 Step 3
            friendlyName = names(ii)

            If friendlyName <> "ElnetoSoftwareEngine" Then
                section = names(ii + 1)
                version = names(ii + 2)
                ' GetSetting returns a string, which is converted to Integer on assignment; a
                ' missing value gives 0.
                addInId = GetSetting(YSUtil_GetAppTitle, friendlyName, "AddInId", CStr(0))
                If addInId = m_addInIdContactsSortOrder Or addInId = m_addInIdInternal Then
                    'Internal, skip
                ElseIf addInId = m_addInIdDuplicateEliminators Then
                    lineNumber = 14
                    CheckDuplicateEliminators(section, friendlyName)
                Else
                    lineNumber = 16
                    If Not AllowedToRun(friendlyName, section, addInId) Then
                        lineNumber = 18
                        ' A denied module is disabled by sending "6" plus its friendly name, e.g.
                        ' "6A".
                        m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookDisableOneModule & friendlyName)
                    End If
                End If

                ' Lets pending UI messages run between modules; the m_currentlyProcessing guard
                ' keeps ticks from dispatching meanwhile.
                My.Application.DoEvents()
            End If
        Next
        returnValue = True

        WriteToLog("Tick", "Leaving")

        Return returnValue


VBErrorHandler:
        Exit Function


errHandler:
        YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "Tutis.CheckForTutis")                       '*** ADDIN
        Return returnValue

    End Function

    ''' <summary>
    ''' Sends "7" with no data. Returns True, or False after an error box if the broadcast fails.
    ''' </summary>
    Private Function GiveFocusBack() As Boolean
        On Error GoTo errHandler

        Dim returnValue As Boolean = False

        m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookTakeFocusBack)

        Return True

VBErrorHandler:
        Exit Function


errHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "Tutis.GiveFocusBack")                       '*** ADDIN
        Return returnValue

    End Function

    ''' <summary>
    ''' Returns True unless a check denies the module. An empty section or an id of 0 is allowed
    ''' with a logged warning. The registry flag stored under the section name (default True) picks
    ''' the path: volume licence or frmSecurity when set, trial-expiry check when cleared.
    ''' </summary>
    Private Function AllowedToRun(ByVal friendlyName As String, section As String, ByVal addInId As Integer) As Boolean
        On Error GoTo errHandler
        Dim returnValue As Boolean = True

        'Is the toolbar or module enabled?
        If section = "" Then
            WriteToLog("CheckSecurity", "Warning: No valid section name")
            Return returnValue
        End If
        If addInId = 0 Then
            WriteToLog("CheckSecurity", "Warning: No valid addInId for " & section)
            Return returnValue
        End If

        Dim haveVolLice As Boolean = False
        WriteToLog("CheckSecurity", "Checking " & section)
        Dim activate As CActivation

        If CBool(GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", section, CStr(True))) Then
            Dim alreadyDisplayed As Boolean = False
            Dim formName As String

            ' OpenForms is zero-based, hence ii - 1. A module whose window is already open is
            ' allowed without further checks.
            For ii = 1 To My.Application.OpenForms.Count
                formName = My.Application.OpenForms(ii - 1).Text()
                ' A case-sensitive substring test, so a caption "A Settings" matches the friendly
                ' name "A".
                If formName.Contains(friendlyName) Then
                    WriteToLog("CheckSecurity", "Found already displayed: " & formName)
                    alreadyDisplayed = True
                    Exit For
                End If
            Next

            If alreadyDisplayed Then
                Return returnValue
            End If


            ' VOLUME LICX STUFF
            If Not HasReadVolLicx Then
                ' The licence file is decrypted once per process, taking the file at index 0.
                ' Afterwards HasReadVolLicx stays True, so .licx changes are not seen until
                ' restart.
                Dim cfl As New CFileList

                cfl.FileNameMask = "*.licx"
                cfl.FolderName = My.Application.Info.DirectoryPath

                If cfl.FileCount <> 0 Then
                    Dim fileContents As Integer
                    Dim filePath As String
                    Dim cVolLeic As New CVolumeLicenses

                    LicensedAddins = cVolLeic.DecryptXMLFileGetLicensedAddins("YOUR_LICENSE_DECRYPTION_KEY", cfl.FolderName & cfl.FileName(fileContents))
                    HasReadVolLicx = True
                End If

            End If

            ' An exact match of the section against any licensed entry allows the module without
            ' showing the security form.
            If LicensedAddins IsNot Nothing Then
                For ii = 0 To LicensedAddins.Count - 1

                    If section = LicensedAddins(ii) Then
                        haveVolLice = True
                        returnValue = True

                        WriteToLog("CheckSecurity", "Volume LICX Found for " & section)
                    End If
                Next
            End If


            If haveVolLice Then
                Return returnValue
            End If

            Dim frmSecurity As New frmSecurity
            frmSecurity.AddInId = addInId

            ' frmSecurity makes the final decision and receives the broadcaster so it can message
            ' the host.
            Return frmSecurity.ModuleCanRun(m_broadcast, friendlyName, section)

        Else
            If addInId <> 0 Then
                activate = New CActivation(section, addInId)

                If activate.IsInTrialMode Then
                    Dim earliestUsableDate As DateTime

                    ' Only a trial with exactly zero days left is blocked; any other trial state
                    ' leaves returnValue True.
                    If activate.DaysLeftInTrial = 0 Then
                        Dim trialMode As New frmTrialMode
                        trialMode.AddInId = addInId
                        trialMode.friendlyName = friendlyName
                        trialMode.AppTitle = YSUtil_GetAppTitle()
                        trialMode.Section = section
                        trialMode.Engine = m_broadcast
                        trialMode.Activation = activate
                        ' Shown non-modally, so the method returns at once; the False result makes
                        ' CheckForSecurity broadcast a disable for the module.
                        trialMode.Show()
                        trialMode.TopLevel = True
                        trialMode.BringToFront()
                        trialMode.Refresh()
                        trialMode.Activate()

                        returnValue = False
                    End If
                End If
            Else
                WriteToLog("CheckSecurity", "Warning: Invalid addInId found")
                returnValue = False
            End If
        End If
        activate = Nothing
VBErrorHandler:
        Return returnValue

errHandler:
        ' Returns whatever returnValue held when the error occurred, which is True unless a denial
        ' had already been recorded.
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, Nothing, "Tutis.AllowedToRun")   '*** ADDIN
        Return returnValue

    End Function
    ''' <summary>
    ''' For each Duplicate*.lic file in the application folder, the file name without its
    ''' four-character extension becomes the section, and the file's text (a product name) maps to
    ''' add-in id 8 to 15, or 32 for a bundle. The id is saved to the registry under that section.
    ''' Volume licences are checked against the space-stripped text; otherwise AllowedToRun decides,
    ''' and a denial broadcasts "6" plus the section. The section parameter is overwritten on every
    ''' iteration.
    ''' </summary>
    Private Function CheckDuplicateEliminators(ByVal originalFriendlyName As String, section As String) As Boolean
        On Error GoTo errHandler
        Dim returnValue As Boolean = False
        Dim addInId As Integer

        Dim lineNumber As Integer
        Dim cfl As CFileList
        Dim filesToCopy As Integer
        Dim friendlyName As String
        Dim fileContents As String

        lineNumber = 4

        cfl = New CFileList
        cfl.FileNameMask = "Duplicate*.lic"
        cfl.FolderName = My.Application.Info.DirectoryPath

        lineNumber = 20
        WriteToLog("CheckDuplicateEliminators", "Looking for " & My.Application.Info.DirectoryPath & "\*.lic")
        WriteToLog("CheckDuplicateEliminators", "Found " & cfl.FileCount() & " candidates")

        For filesToCopy = 0 To cfl.FileCount - 1
            WriteToLog("CheckDuplicateEliminators", "Checking " & cfl.FileName(filesToCopy))
            lineNumber = 22
            ' Removes ".lic": "DuplicateNotes.lic" gives "DuplicateNotes".
            section = cfl.FileName(filesToCopy).Substring(0, Len(cfl.FileName(filesToCopy)) - 4)
            lineNumber = 24
            ' ReadContents strips one trailing CRLF so the exact comparisons below can match.
            fileContents = ReadContents(My.Application.Info.DirectoryPath & "\" & cfl.FileName(filesToCopy))
            lineNumber = 26

            ' Text matching none of these names leaves addInId at its value from the previous file
            ' (0 for the first).
            If fileContents = "Duplicate Appointments Eliminator" Then
                addInId = 8
            ElseIf fileContents = "Duplicate Contacts Eliminator" Then
                addInId = 9
            ElseIf fileContents = "Duplicate Email Eliminator" Then
                addInId = 10
            ElseIf fileContents = "Duplicate Email Eliminator Across Folders" Then
                addInId = 11
            ElseIf fileContents = "Duplicate Journals Eliminator" Then
                addInId = 12
            ElseIf fileContents = "Duplicate Notes Eliminator" Then
                addInId = 13
            ElseIf fileContents = "Duplicate Posts Eliminator" Then
                addInId = 14
            ElseIf fileContents = "Duplicate Tasks Eliminator" Then
                addInId = 15
            ElseIf fileContents = "Duplicate Eliminator Bundle" Or
                    fileContents = "Eliminator Bundle" Then
                addInId = m_addInIdDuplicateEliminators
            End If

            lineNumber = 28
            SaveSetting(YSUtil_GetAppTitle, section, "AddInId", CStr(addInId))

            ' Kept as the string "True" or "False" and converted back with CBool below.
            Dim hasVolLice As String = CStr(False)

            If Not HasReadVolLicx Then
                ' The same lazy, one-time licence load as in AllowedToRun, sharing the same flag
                ' and list.
                Dim licxList As New CFileList

                licxList.FileNameMask = "*.licx"
                licxList.FolderName = My.Application.Info.DirectoryPath

                If licxList.FileCount <> 0 Then
                    Dim fileContents1 As Integer
                    Dim filePath As String
                    Dim cVolLeic As New CVolumeLicenses

                    LicensedAddins = cVolLeic.DecryptXMLFileGetLicensedAddins("YOUR_LICENSE_DECRYPTION_KEY", licxList.FolderName & licxList.FileName(fileContents1))
                    HasReadVolLicx = True
                End If
            End If

            If LicensedAddins IsNot Nothing Then

                Dim section3 As String

                ' Licence entries have no spaces: "Duplicate Notes Eliminator" becomes
                ' "DuplicateNotesEliminator".
                section3 = fileContents.Replace(" ", "")

                For ii = 0 To LicensedAddins.Count - 1
                    If section3 = LicensedAddins(ii) Then
                        hasVolLice = CStr(True)
                        Exit For
                    End If
                Next
            End If
            If Not CBool(hasVolLice) Then
                lineNumber = 30
                ' The file text is passed as the friendly name, so the open-form caption check in
                ' AllowedToRun searches for the product name.
                If Not AllowedToRun(fileContents, section, addInId) Then
                    m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookDisableOneModule & section)
                End If
            End If
        Next

        Return returnValue
VBErrorHandler:
        Exit Function

errHandler:
        YSUtil_MsgBox("Error occurred at line " & lineNumber & ". Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.CheckDuplicateEliminators")                       '*** ADDIN
        Return returnValue
    End Function
    ''' <summary>
    ''' Reads the whole file and drops a single trailing CRLF: "abc" + CRLF gives "abc", while two
    ''' trailing CRLFs leave one. On error it shows a message box and returns Nothing.
    ''' </summary>
    Private Function ReadContents(ByRef filePath As String) As String
        On Error GoTo errHandler

        Dim oStreamReader As System.IO.StreamReader
        Dim returnValue As String
        Dim allText As String

        oStreamReader = My.Computer.FileSystem.OpenTextFileReader(filePath)
        allText = oStreamReader.ReadToEnd()
        If allText.EndsWith(vbCrLf) Then
            returnValue = allText.Substring(0, Len(allText) - 2)
        Else
            returnValue = allText
        End If
        oStreamReader.Close()
        oStreamReader.Dispose()

        Return returnValue

VBErrorHandler:
        Exit Function

errHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.ReadContacts (" & filePath & ")")       '*** ADDIN
        Return returnValue

    End Function

    ''' <summary>
    ''' Parses ";"-separated key=value pairs, records the check date, and asks CUpgrade whether an
    ''' upgrade exists. A reply of exactly "No" ends the check, showing a completion form only when
    ''' showProgress is set. Any other reply is parsed as "|"-separated key=value pairs and shown in
    ''' frmUpgradeAvailableEx; answering Yes starts InstallUpdate. Missing required keys raise
    ''' KeyNotFound and end in errHandler.
    ''' </summary>
    Private Sub CheckForUpgrades(ByVal myCommandData As String, Optional showProgress As Boolean = False)
        On Error GoTo errHandler

        Dim addIn As Long
        Dim keyAndValue() As String
        Dim userMessage As String

        Dim message As String
        Dim response As String
        Dim userResponse As Microsoft.VisualBasic.MsgBoxResult
        Dim lineNumber As Integer

        lineNumber = 2
        ' Shows the normally hidden form with a wait cursor so the user sees the check is running.
        If showProgress Then
            Cursor.Current = Cursors.WaitCursor

            Me.TopLevel = True
            Me.BringToFront()
            Me.Refresh()
            Me.Activate()
            Me.Visible = True

            My.Application.DoEvents()
        End If

        lineNumber = 6
        SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "LastUpdateCheck", Today)

        Dim update As New CUpgrade
        lineNumber = 8

        Dim keyValues As New Dictionary(Of String, String)
        Dim myCommandSplit As String() = myCommandData.Split(";"c)
        lineNumber = 810

        For addIn = myCommandSplit.GetLowerBound(0) To myCommandSplit.GetUpperBound(0)
            lineNumber = 820
            ' Splits on every "=": " AddInVersion1 = 3.2" gives two parts, trimmed to
            ' "AddInVersion1" and "3.2". A value containing "=" keeps only the text before its
            ' second "=".
            keyAndValue = myCommandSplit(addIn).Split(New [Char]() {"="c})

            WriteToLog("CheckForUpgrades", "KeyValueElement: " & keyAndValue(0))

            lineNumber = 830
            WriteToLog("CheckForUpgrades", "KeyValueElement.Length: " & keyAndValue.Length)
            ' Pieces without "=" are skipped. A repeated key makes Add throw, which ends in
            ' errHandler.
            If keyAndValue.Length > 1 Then
                keyValues.Add(Trim(keyAndValue(0)), Trim(keyAndValue(1)))
            End If

            lineNumber = 840
        Next addIn

        lineNumber = 850
        Dim engineVersion As String

        ' The engine prefix, "-v" and AddInVersion1's value, so "3.2" yields "...-v3.2". Without
        ' that key, Item throws.
        engineVersion = "ElnetoSoftwareEngine-v" & keyValues.Item("AddInVersion1")

        lineNumber = 860
        response = update.IsNewUpgradeAvailableEx(engineVersion, myCommandData)
        keyValues = Nothing


        ' Any reply other than exactly "No" is parsed further, including one that says no upgrade
        ' is available.
        If response <> "No" Then
            WriteToLog("CheckForUpgrades", "Response: " & response)

            keyValues = New Dictionary(Of String, String)
            ' For example, "UpgradeAvailable=No|UserMessage=Up to date~Thanks" gives the two keys
            ' UpgradeAvailable and UserMessage.
            myCommandSplit = response.Split("|"c)

            lineNumber = 91
            For addIn = myCommandSplit.GetLowerBound(0) To myCommandSplit.GetUpperBound(0)
                WriteToLog("CheckForUpgrades", "keyValue " & addIn & ": " & myCommandSplit(addIn))
                lineNumber = 92
                keyAndValue = myCommandSplit(addIn).Split(New [Char]() {"="c})

                lineNumber = 93
                If keyAndValue.Length > 1 Then
                    lineNumber = 94
                    keyValues.Add(Trim(keyAndValue(0)), Trim(keyAndValue(1)))
                    ' The user message is stored in the registry as soon as it is parsed.
                    If Trim(keyAndValue(0)) = "UserMessage" Then
                        SaveSetting("ElnetoSoftware", "ElnetoSoftware", "UpgradUserMsg", Trim(keyAndValue(1)))
                    End If
                End If
            Next addIn

            ' A prefix test, so the "no upgrade" case is recognised only when UpgradeAvailable is
            ' the first pair.
            If response.StartsWith("UpgradeAvailable=No") Then
                userMessage = keyValues.Item("UserMessage")
                lineNumber = 950
                WriteToLog("CheckForUpgrades", "Informing user why no upgrade is available: " & userMessage)
                ' "~" marks a line break: "A~B" is shown as two lines.
                userMessage = userMessage.Replace("~", vbCrLf)
                Dim frmUpgradeAvailable As New frmUpgradeAvailableEx
                frmUpgradeAvailable.txtMessage.Text = userMessage
                frmUpgradeAvailable.UpgradeAvailable = False
                userResponse = frmUpgradeAvailable.ShowDialog()
            Else
                lineNumber = 960
                Dim displayLabel As String = ""
                ' All four keys read here must be present; a missing one throws before the dialog
                ' is shown.
                displayLabel = keyValues.Item("UpgradeableAddInName")

                lineNumber = 962
                Dim displayFriendlyName As String = keyValues.Item("UpgradeableAddInFriendlyName")
                lineNumber = 964
                Dim downLoadLocation As String = keyValues.Item("UpgradeableURL")
                lineNumber = 966
                userMessage = keyValues.Item("UserMessage")
                userMessage = userMessage.Replace("~", vbCrLf)

                lineNumber = 98
                WriteToLog("CheckForUpgrades", "Asking to upgrade: " & userMessage)
                Dim frmUpgradeAvailable As New frmUpgradeAvailableEx
                frmUpgradeAvailable.UpgradeAvailable = True
                frmUpgradeAvailable.txtMessage.Text = userMessage
                ' Modal and owned by this form; only a Yes result proceeds to install.
                userResponse = frmUpgradeAvailable.ShowDialog(Me)

                WriteToLog("CheckForUpgrades", "User Response: " & userResponse.ToString)

                If userResponse = MsgBoxResult.Yes Then
                    ' Records the friendly name of the add-in being upgraded before the download
                    ' starts.
                    SaveSetting("ElnetoSoftware", "ElnetoSoftware", "UpgradingName", displayFriendlyName)
                    frmUpgradeAvailable.txtMessage.Text = userMessage
                    WriteToLog("CheckForUpgrades", "URL: " & downLoadLocation & "; showProgress: " & showProgress)
                    lblInstructions.Text = "Downloading " & displayFriendlyName & " ....please wait"
                    TopLevel = True
                    Me.BringToFront()
                    Me.Refresh()
                    Me.Activate()
                    ' The installer receives the broadcaster, the download location and the
                    ' progress flag.
                    update.InstallUpdate(m_broadcast, downLoadLocation, showProgress)
                End If
            End If
        Else
            lineNumber = 20
            ' With no upgrade, the caption and message are loaded from the language strings and
            ' shown non-modally.
            If showProgress Then
                YSUtil_LoadLanguageStrings(m_langStrings, "ElnetoSoftware")
                Dim title As String = YSUtil_GetHelpForControl(m_langStrings, LangID_ElnetoSoftware.IDS_NoNewUpgradeAvailableCaption)
                message = YSUtil_GetHelpForControl(m_langStrings, LangID_ElnetoSoftware.IDS_NoNewUpgradeAvailableMsg)

                Dim frmUpgradeCheckComplete As New frmUpgradeCheckComplete
                frmUpgradeCheckComplete.lblInstructions.Text = message
                frmUpgradeCheckComplete.Text = title
                frmUpgradeCheckComplete.Show()
                frmUpgradeCheckComplete.TopLevel = True
                frmUpgradeCheckComplete.BringToFront()
                frmUpgradeCheckComplete.Refresh()
                frmUpgradeCheckComplete.Activate()

            End If
        End If

        ' Re-hides the form and restores the cursor on the normal path; errHandler does the same
        ' on failure.
        Visible = False

        Cursor.Current = Cursors.Default
        update = Nothing

VBErrorHandler:

        Exit Sub

errHandler:
        Cursor.Current = Cursors.Default
        Visible = False

        ' The error text includes the progress marker and Err.LastDllError.
        YSUtil_MsgBox("Error occurred at line " & lineNumber & "(" & Err.LastDllError & ").  Reason: " & Err.Description, Nothing, "Tutis.CheckForUpgrades")                       '*** ADDIN
    End Sub

    ''' <summary>
    ''' Opens the trial-mode form non-modally with a fixed add-in id of 52, a fixed name and
    ''' section, and no Activation object.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmTrialMode As New frmTrialMode
        frmTrialMode.AddInId = 52
        frmTrialMode.friendlyName = "Delete Stale Emails"
        frmTrialMode.AppTitle = YSUtil_GetAppTitle()
        frmTrialMode.Section = "ElnetoSoftware"
        frmTrialMode.Engine = m_broadcast
        frmTrialMode.Show()
    End Sub

End Class
