' Shows a modal prompt that lists a message's external recipients, keywords and attachment names
' in a grid and returns whether the user chose to go ahead. A caller fills the public properties
' and then calls Ask, which opens the form with ShowDialog. Load reads the SafeguardSend registry
' section to style the buttons, optionally swap them, restore the saved size and build the grid;
' the Yes and No handlers then set the response and close the form. When acknowledgement is turned
' on, Yes stays disabled until AfterEdit finds every row's check box ticked, and EnabledChanged
' recolours it. Resize keeps the buttons and group box tied to the bottom edge, and FormClosing
' saves the final size for the next Load.
Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil
Imports System.Net.Mail
Imports System.Collections.ObjectModel
Imports C1.Win.C1SuperTooltip
Imports C1.Win.C1FlexGrid.Classic

Public Class frmBasicWarningPrompt

#Region "Variables"

    ''' <summary>
    ''' Registry section passed to every GetSetting and SaveSetting call here, so all options for
    ''' this prompt are read from and written to the same place under the application title.
    ''' </summary>
    Private Const m_section As String = "SafeguardSend"
    ''' <summary>
    ''' Caption that Load falls back to when no WindowCaption setting is stored.
    ''' </summary>
    Private Const m_friendlyName As String = "Safeguard Send"
    ''' <summary>
    ''' Title shown when the caller leaves DisplayTitleText empty or unset, since an unset string
    ''' compares equal to "" in Visual Basic.
    ''' </summary>
    Private Const m_defaultTitleText As String = "External Recipient"
    ''' <summary>
    ''' Default WhatToDisplay value. FillGrid only looks for the substrings EmailAddresses, Keywords
    ''' and AttachmentNames, and this default contains only the email token, so it shows recipients
    ''' and leaves keywords and attachments out of the grid.
    ''' </summary>
    Private Const m_defaultWhatToDisplay = "<p style=""color:Black;font-size:10.00pt;font-family:Calibri;font-weight:normal; text-align:left;"">%EmailAddressesOnePerLine%</p>"

    Private m_displayTitleText As String
    Private m_pictureFilePath As String
    Private m_messageText As String
    ''' <summary>
    ''' Result handed back by Ask and Response. Ask resets it to No before showing the form, and the
    ''' Yes and No click handlers overwrite it.
    ''' </summary>
    Private m_response As MsgBoxResult

    Private m_langStrings As Collection

    ''' <summary>
    ''' Button layout used by Load to pick labels and visible buttons; Ask overwrites it with its
    ''' own argument before the form is shown.
    ''' </summary>
    Private m_displayButtons As MsgBoxStyle
    Private m_displayButtonDefault As MsgBoxStyle

    Private m_displayHTMLPromptFile As String

    'Values for displaying within the HTML for the HTML prompt
    Private m_listOfExternalAddresses As Collection(Of String)
    Private m_listOfAttachments As Collection(Of String)
    Private m_listOfKeywords As Collection(Of String)
    Private m_dynamicInsertion As String

    'Flag for deciding if the user has to acknowledge all recipients / attachments / keywords before clicking yes button
    Private m_userAcknowledgeWanted As Boolean

    Private m_buttonSize As Size
    ''' <summary>
    ''' Form height minus the Yes button's Y, captured once in Load from the designed layout; Resize
    ''' places each button this many pixels up from the form's current height.
    ''' </summary>
    Private m_buttonHeightFromBottom As Integer
    ''' <summary>
    ''' Form height minus the group box height at load, so Resize can grow or shrink the box by
    ''' exactly as much as the form changes.
    ''' </summary>
    Private m_browserHeightFromBottom As Integer

#End Region

#Region "Properties"

    Private Declare Function SetActiveWindow Lib "user32" (ByVal hWnd As Integer) As Integer

    Public Property DisplayTitleText() As String
        Get
            Return m_displayTitleText
        End Get
        Set(ByVal Value As String)
            m_displayTitleText = Value
        End Set
    End Property

    Public Property MessageText() As String
        Get
            Return m_messageText
        End Get
        Set(ByVal Value As String)
            m_messageText = Value
        End Set
    End Property

    Public Property PictureFilePath() As String
        Get
            Return m_pictureFilePath
        End Get
        Set(ByVal Value As String)
            m_pictureFilePath = Value
        End Set
    End Property

    Public Property DisplayButtons() As MsgBoxStyle
        Get
            Return m_displayButtons
        End Get
        Set(ByVal Value As MsgBoxStyle)
            m_displayButtons = Value
        End Set
    End Property

    Public Property DisplayHTMLPromptFile() As String
        Get
            Return m_displayHTMLPromptFile
        End Get
        Set(ByVal Value As String)
            m_displayHTMLPromptFile = Value
        End Set
    End Property

    Public Property DisplayButtonDefault() As MsgBoxStyle
        Get
            Return m_displayButtonDefault
        End Get
        Set(ByVal Value As MsgBoxStyle)
            m_displayButtonDefault = Value
        End Set
    End Property

    Public Property ListOfExternalAddresses() As Collection(Of String)
        Get
            Return m_listOfExternalAddresses
        End Get
        Set(ByVal Value As Collection(Of String))
            m_listOfExternalAddresses = Value
        End Set
    End Property
    Public Property ListOfAttachments() As Collection(Of String)
        Get
            Return m_listOfAttachments
        End Get
        Set(ByVal Value As Collection(Of String))
            m_listOfAttachments = Value
        End Set
    End Property
    Public Property ListOfKeywords() As Collection(Of String)
        Get
            Return m_listOfKeywords
        End Get
        Set(ByVal Value As Collection(Of String))
            m_listOfKeywords = Value
        End Set
    End Property

    Public Property DynamicInsertion() As String
        Get
            Return m_dynamicInsertion
        End Get
        Set(ByVal Value As String)
            m_dynamicInsertion = Value
        End Set
    End Property


    Public Property LangStrings() As Collection
        Get
            Return m_langStrings
        End Get
        Set(ByVal Value As Collection)
            m_langStrings = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the stored MsgBoxResult as an Integer, so callers can compare it with MsgBoxResult
    ''' values after Ask returns.
    ''' </summary>
    Public ReadOnly Property Response() As Integer
        Get
            Response = m_response
        End Get
    End Property

#End Region

    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        ' Errors raised while closing are suppressed, so a click never produces an error box.
        On Error Resume Next
        m_response = MsgBoxResult.No
        Me.Close()
    End Sub

    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        On Error Resume Next
        ' Recorded before Close because ShowDialog in Ask returns once the form closes and then
        ' reads this field.
        m_response = MsgBoxResult.Yes
        Me.Close()
    End Sub

    Private Sub frmBasicWarningPrompt_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Size is written on every close, whatever the border style, but Load only restores it
        ' when the form is sizable and AllowResizing is true.
        SaveSetting(YSUtil_GetAppTitle, m_section, "frmHTMLWarningPromptHeight", CStr(Me.Size.Height))
        SaveSetting(YSUtil_GetAppTitle, m_section, "frmHTMLWarningPromptWidth", CStr(Me.Size.Width))
    End Sub

    Public Function Ask(ByVal Values As MsgBoxStyle, ByVal friendlyName As String, ByVal forceManualModal As Boolean) As MsgBoxResult
        On Error GoTo AHError

        ' Default set before showing, so dismissing the window without pressing Yes or No, for
        ' example with its close box, reports No.
        m_response = MsgBoxResult.No
        ' The buttons Load shows follow the style asked for.
        m_displayButtons = Values

        ' Load runs inside ShowDialog, after this line, and sets Me.Text from the WindowCaption
        ' setting, so this caption is replaced once Load reaches that step.
        Me.Text = friendlyName
        Me.TopLevel = True
        ' Blocks until the form closes; Load, the grid events and the button handlers all run
        ' during this call.
        Me.ShowDialog()
        Ask = m_response                    'cmdYes_Click changes this value if clicked

        Exit Function

AHError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description & " Error Number: {" & Err.Number & "}", MsgBoxStyle.OkOnly, "SafeguardSend.Ask")

    End Function


    ''' <summary>
    ''' Configures the form from registry settings before it first appears, then builds and fills
    ''' the grid. The order matters: the bottom-edge distances must be measured from the designed
    ''' layout before any saved size is applied, and m_userAcknowledgeWanted must be read before
    ''' InitializeGrid and FillGrid use it.
    ''' </summary>
    Private Sub frmBasicWarningPrompt_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        Dim titleText As String
        Dim lastWidth As Integer
        Dim lastHeight As Integer
        Dim newFormSize As System.Drawing.Size
        Dim windowCaption As String
        Dim newFormBorderStyle As System.Windows.Forms.FormBorderStyle
        Dim allowResizing As Boolean
        Dim newButtonFlatStyle As Windows.Forms.FlatStyle
        Dim buttonBackColorString As String
        Dim buttonForeColorString As String
        Dim buttonBackColor As Drawing.Color
        Dim buttonForeColor As Drawing.Color
        Dim randomGenerator As Random
        Dim randomNumber As Integer
        Dim wantSwap As Boolean
        Dim newPoint As Point
        Dim iconWanted As Boolean
        Dim formIcon As Icon
        Dim whatToDisplay As String

        ' Runs before the button styling below, so those later colour and style assignments take
        ' effect over anything it set.
        YSUtil_SetTheme(Me)

        'Save this first button size
        m_buttonSize = cmdYes.Size

        'Store this distance from the bottom (so we can later relocate the actual form upon resizes events)
        m_buttonHeightFromBottom = Me.Size.Height - cmdYes.Location.Y
        ' Uses the group box height, not its bottom, so the stored value is form height minus box
        ' height; a 400-pixel form with a 250-pixel box gives 150.
        m_browserHeightFromBottom = Me.Size.Height - GroupBox1.Size.Height

        ' Diagnostic output only; none of these values feed back into the layout.
        WriteToLog("frmHTMLXMLWarningPrompt.Load", "Form.Size: " & Me.Size.ToString, False)
        WriteToLog("frmHTMLXMLWarningPrompt.Load", "Form.Bottom: " & Me.Bottom, False)
        WriteToLog("frmHTMLXMLWarningPrompt.Load", "C1Editor1.Bottom: " & GroupBox1.Bottom, False)
        WriteToLog("frmHTMLXMLWarningPrompt.Load", "C1Editor1.Size: " & GroupBox1.Size.ToString, False)
        WriteToLog("frmHTMLXMLWarningPrompt.Load", "m_browserHeightFromBottom: " & m_browserHeightFromBottom, False)
        WriteToLog("frmHTMLXMLWarningPrompt.Load", "cmdYes.Location.Y: " & cmdYes.Location.Y, False)
        WriteToLog("frmHTMLXMLWarningPrompt.Load", "cmdYes.Bottom: " & cmdYes.Bottom, False)
        WriteToLog("frmHTMLXMLWarningPrompt.Load", "m_buttonHeightFromBottom: " & m_buttonHeightFromBottom, False)

        'Check if they want the flat style adjustment
        If CBool(GetSetting(YSUtil_GetAppTitle, m_section, "ButtonFlatStyleWanted", "False")) Then
            'Get the FlatStyle, backcolor, and forecolor change for the buttons
            newButtonFlatStyle = CInt(GetSetting(YSUtil_GetAppTitle, m_section, "ButtonFlatStyle", CStr(FlatStyle.Standard)))
            ' Colours are stored as HTML colour strings. ColorTranslator.FromHtml throws on an
            ' unparsable value, which sends Load to ErrorHandler and skips the remaining setup,
            ' including the grid.
            buttonBackColorString = GetSetting(YSUtil_GetAppTitle, m_section, "ButtonBackColor", "#333333")
            buttonBackColor = System.Drawing.ColorTranslator.FromHtml(buttonBackColorString)
            buttonForeColorString = GetSetting(YSUtil_GetAppTitle, m_section, "ButtonForeColor", "#FFFFFF")
            buttonForeColor = System.Drawing.ColorTranslator.FromHtml(buttonForeColorString)

            'Change them
            cmdYes.FlatStyle = newButtonFlatStyle
            cmdYes.ForeColor = buttonForeColor
            cmdYes.BackColor = buttonBackColor
            cmdNo.FlatStyle = newButtonFlatStyle
            cmdNo.ForeColor = buttonForeColor
            cmdNo.BackColor = buttonBackColor
        End If

        'Default some values
        cmdOkOnly.Visible = False
        ' Maps the requested style to buttons: OkCancel and RetryCancel relabel the same Yes/No
        ' pair, OkOnly hides that pair and shows cmdOkOnly alone, and any other style falls back
        ' to Yes and No.
        If m_displayButtons = MsgBoxStyle.OkCancel Then
            cmdOkOnly.Visible = False

            cmdNo.Text = "&Cancel"
            cmdYes.Text = "&Ok"

        ElseIf m_displayButtons = MsgBoxStyle.OkOnly Then
            cmdOkOnly.Visible = True
            cmdNo.Visible = False
            cmdYes.Visible = False

        ElseIf m_displayButtons = MsgBoxStyle.RetryCancel Then
            cmdOkOnly.Visible = False

            ' RetryCancel labels come from the registry, so Revise and Send are only fallbacks;
            ' the ampersand marks each button's access key.
            cmdNo.Text = GetSetting(YSUtil_GetAppTitle, m_section, "cmdNo.Text", "&Revise")
            cmdYes.Text = GetSetting(YSUtil_GetAppTitle, m_section, "cmdYes.Text", "&Send")

        Else
            cmdOkOnly.Visible = False
            cmdNo.UseMnemonic = True
            cmdNo.Text = "&No"
            cmdYes.UseMnemonic = True
            cmdYes.Text = "&Yes"
        End If

        'Default the selected button to the No button
        cmdNo.Select()

        'Check if the user has specified having the button locations randomized
        If CBool(GetSetting(YSUtil_GetAppTitle, m_section, "ButtonRandomPlacementsWanted", "False")) Then
            wantSwap = False
            ' Next(1, 10) returns 1 to 9, so values 1 to 4 trigger a swap, a 4-in-9 chance. The
            ' seed is the current millisecond, 0 to 999.
            randomGenerator = New Random(Now.Millisecond)
            randomNumber = randomGenerator.Next(1, 10)
            randomGenerator = Nothing
            WriteToLog("frmHTMLWarningPromptHTML.Load", "Swapping button randomizer: " & randomNumber, False)

            If randomNumber < 5 Then
                wantSwap = True
            End If

            If wantSwap Then
                WriteToLog("frmHTMLWarningPromptHTML.Load", "Swapping button locations", False)
                ' Exchanges only the two positions through newPoint, so labels and click handlers
                ' stay with their buttons; Resize later keeps each button's X, so the swap
                ' survives resizing.
                newPoint = Me.cmdNo.Location
                Me.cmdNo.Location = Me.cmdYes.Location
                Me.cmdYes.Location = newPoint
            End If
        End If

        'Use FormBorderStyle and AllowResizing settings
        newFormBorderStyle = GetSetting(YSUtil_GetAppTitle, m_section, "FormBorderStyleWanted", CStr(FormBorderStyle.FixedSingle))
        ' The setting is stored as the enum's integer text and converted implicitly under Option
        ' Strict Off; FixedSingle is the fallback.
        Me.FormBorderStyle = newFormBorderStyle
        allowResizing = CBool(GetSetting(YSUtil_GetAppTitle, m_section, "AllowResizing", "True"))

        'Check to see if we are allowing resizes at all
        If (Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable And allowResizing = True) Then

            'Get the size of the last time it was displayed
            lastHeight = CInt(GetSetting(YSUtil_GetAppTitle, m_section, "frmHTMLWarningPromptHeight", CStr(0)))
            lastWidth = CInt(GetSetting(YSUtil_GetAppTitle, m_section, "frmHTMLWarningPromptWidth", CStr(0)))

            'Resize the form to the last saved sizes, if it exists
            If lastHeight > 0 And lastWidth > 0 Then
                ' Reached only when both saved dimensions are positive; with the 0 defaults of a
                ' first run the designed size is kept. Changing Me.Size here can raise Resize,
                ' which uses the distances measured above.
                newFormSize = New System.Drawing.Size(lastWidth, lastHeight)
                Me.Size = newFormSize
            Else
                'Just use the designed default
            End If
        End If

        'Get the caption to use
        windowCaption = GetSetting(YSUtil_GetAppTitle, m_section, "WindowCaption", m_friendlyName)
        Me.Text = windowCaption

        'Get iconWanted
        iconWanted = CBool(GetSetting(YSUtil_GetAppTitle, m_section, "IconCustomizationWanted", "False"))
        If iconWanted Then
            ' Loads a fixed file from an Images folder beside the executable. If the file is
            ' missing the constructor throws, and Load jumps to ErrorHandler before the title,
            ' message and grid are set.
            formIcon = New Icon(My.Application.Info.DirectoryPath & "\Images\CustomIcon.ico")
            If formIcon IsNot Nothing Then
                Me.Icon = formIcon
            End If
        End If

        'Load title and message text from calling app
        titleText = m_displayTitleText
        If titleText = "" Then
            titleText = m_defaultTitleText
        End If
        lblTitleText.Text = titleText
        lblMessageText.Text = m_messageText

        'Add UserAcknowledgeWanted property
        m_userAcknowledgeWanted = CBool(GetSetting(YSUtil_GetAppTitle, m_section, "UserAcknowledgeWanted", "False"))

        ' Only decides which lists FillGrid shows, through its substring checks.
        whatToDisplay = GetSetting(YSUtil_GetAppTitle, m_section, "WhatToDisplay", m_defaultWhatToDisplay)

        'Display the listed recipients in the grid
        Call InitializeGrid()
        ' InitializeGrid must run first because it resets the grid to a header row and the three
        ' columns that FillGrid's tab-separated rows fill.
        Call FillGrid(whatToDisplay)

        Exit Sub
ErrorHandler:
        ' Shows the error and ends Load; the form still opens with whatever was set before the
        ' failure.
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SafeguardSend.frmHTMLWarningPrompt.Load")
    End Sub

    ''' <summary>
    ''' Resets the grid to one header row and three columns: a Boolean acknowledgement column shown
    ''' only when acknowledgement is wanted, a type label and the value itself.
    ''' </summary>
    Private Sub InitializeGrid()
        grdExternalRecipients.Clear(C1.Win.C1FlexGrid.ClearFlags.UserData)

        ' Keeping a single fixed row means data rows start at index 1, which the AfterEdit scan
        ' relies on.
        grdExternalRecipients.Rows = 1
        grdExternalRecipients.Cols = 3
            grdExternalRecipients.ColumnCollection(0).Name = "Allowed"
            grdExternalRecipients.ColumnCollection(0).Visible = m_userAcknowledgeWanted
            grdExternalRecipients.ColumnCollection(0).Width = 30
            grdExternalRecipients.ColumnCollection(0).Caption = ""
            ' A Boolean data type makes the column edit as a check box and stores ticked cells as
            ' True, which AfterEdit then compares as text.
            grdExternalRecipients.ColumnCollection(0).DataType = GetType(Boolean)
            grdExternalRecipients.ColumnCollection(1).Name = "Type"
            grdExternalRecipients.ColumnCollection(1).Visible = True
            grdExternalRecipients.ColumnCollection(1).Width = 80
            grdExternalRecipients.ColumnCollection(1).Caption = "Type"
            grdExternalRecipients.ColumnCollection(2).Name = "Value"
            grdExternalRecipients.ColumnCollection(2).Visible = True
            grdExternalRecipients.ColumnCollection(2).Width = 100
            grdExternalRecipients.ColumnCollection(2).Caption = "Value"

            ' The Value column stretches over the remaining width, so long addresses get the space
            ' gained when the form is widened.
            grdExternalRecipients.ExtendLastCol = True
    End Sub

    ''' <summary>
    ''' Adds rows for recipients, then keywords, then attachments, for each list whose token appears
    ''' in whatToDisplay and that is not Nothing; each row starts unticked. For example, a value
    ''' containing EmailAddresses and Keywords with two addresses and one keyword yields three data
    ''' rows, so Rows becomes 4.
    ''' </summary>
    Private Sub FillGrid(ByVal whatToDisplay As String)
        Dim i As Integer

        WriteToLog("frmBasicWarningPrompt.FillGrid", "WhatToDisplay: " & whatToDisplay, False)

        'Write to log what recipients we are adding
        If m_userAcknowledgeWanted Then
            ' Yes starts disabled so the user has to tick every row; AfterEdit re-enables it once
            ' all rows are ticked.
            cmdYes.Enabled = False
        End If
        ' String.Contains is case-sensitive, so the token in the setting must match this casing
        ' exactly.
        If whatToDisplay.Contains("EmailAddresses") Then
            If m_listOfExternalAddresses IsNot Nothing Then
                WriteToLog("frmBasicWarningPrompt.FillGrid", "Recipients.Count: " & m_listOfExternalAddresses.Count, False)

                For i = 0 To m_listOfExternalAddresses.Count - 1
                    ' AddItem splits the string on tabs into the three columns, and the leading
                    ' False becomes the unticked check box.
                    grdExternalRecipients.AddItem(False & vbTab & "Recipient" & vbTab & m_listOfExternalAddresses(i))
                Next i
            End If
        End If

        'Write to log what keywords we are adding
        If whatToDisplay.Contains("Keywords") Then
            If m_listOfKeywords IsNot Nothing Then
                WriteToLog("frmBasicWarningPrompt.FillGrid", "Keywords.Count: " & m_listOfKeywords.Count, False)

                For i = 0 To m_listOfKeywords.Count - 1
                    grdExternalRecipients.AddItem(False & vbTab & "Keyword" & vbTab & m_listOfKeywords(i))
                Next i
            End If
        End If

        'Write to log what attachments we are adding
        If whatToDisplay.Contains("AttachmentNames") Then
            If m_listOfAttachments IsNot Nothing Then
                WriteToLog("frmBasicWarningPrompt.FillGrid", "Attachments.Count: " & m_listOfAttachments.Count, False)

                For i = 0 To m_listOfAttachments.Count - 1
                    grdExternalRecipients.AddItem(False & vbTab & "Attachment" & vbTab & m_listOfAttachments(i))
                Next i
            End If
        End If

        ' With no data row there is nothing to tick, so Yes stays enabled.
        If grdExternalRecipients.Rows <= 1 Then cmdYes.Enabled = True

    End Sub


    ''' <summary>
    ''' After a cell edit, enables Yes only when every data row's first column reads True, stopping
    ''' at the first row that does not. With three rows of which only the first two are ticked, row
    ''' 3 reads False and Yes is disabled again.
    ''' </summary>
    Private Sub grdExternalRecipients_AfterEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdExternalRecipients.AfterEdit
        On Error GoTo AEError

        Dim newVal As String
        Dim i As Integer

        e.Cancel = False

        If m_userAcknowledgeWanted Then
            WriteToLog("grdExternalRecipients.AfterEdit", "AfterEdit Event for Row: " & e.Row & " out of " & grdExternalRecipients.Rows & " rows", False)

            cmdYes.Enabled = True

            ' Starts at 1 to skip the header row.
            For i = 1 To grdExternalRecipients.Rows - 1
                newVal = grdExternalRecipients.Cell(CellPropertySettings.flexcpText, i, 0)
                WriteToLog("grdExternalRecipients.AfterEdit", "Row " & i & ": " & newVal, False)

                ' Compares text, so any value other than exactly True, including an empty cell,
                ' counts as not acknowledged.
                If newVal <> "True" Then
                    cmdYes.Enabled = False
                    Exit For
                End If
            Next
        End If


        Exit Sub
AEError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.grdExternalRecipients.AfterEdit")
        Exit Sub
    End Sub

    Private Sub grdExternalRecipients_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdExternalRecipients.BeforeEdit
        ' Cancels editing outside column 0, so the type and value columns are read-only and only
        ' the check box can change.
        If e.Col <> 0 Then
            e.Cancel = True
        End If
    End Sub

    Private Sub grdExternalRecipients_ValidateEdit(sender As Object, e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles grdExternalRecipients.ValidateEdit
        ' Logs the row only; the edit is never cancelled here.
        WriteToLog("grdExternalRecipients.ValidateEdit", "Validate Edit Event for Row: " & e.Row, False)
    End Sub

    ''' <summary>
    ''' Keeps the buttons at a fixed distance above the form's bottom and stretches the group box
    ''' vertically, using the distances Load measured. For a 300-pixel form with Yes at Y 250 the
    ''' stored distance is 50, so at 400 pixels the buttons move to Y 350; X positions stay as they
    ''' are.
    ''' </summary>
    Private Sub frmBasicWarningPrompt_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error GoTo ResizeError
        Dim allowResizing As Boolean
        Dim newLoc As Point
        Dim newSize As Size
        ' Re-read on every resize; unlike Load, this check ignores the border style.
        allowResizing = CBool(GetSetting(YSUtil_GetAppTitle, m_section, "AllowResizing", "True"))
        WriteToLog("frmHTMLXMLWarningPrompt.Load", "AllowResizing: " & allowResizing, False)

        If allowResizing Then
                WriteToLog("frmHTMLXMLWarningPrompt.Resize", "cmdYes.Location.Y: " & cmdYes.Location.Y, False)
                WriteToLog("frmHTMLXMLWarningPrompt.Resize", "cmdYes.Size: " & cmdYes.Size.ToString, False)

                WriteToLog("frmHTMLXMLWarningPrompt.Resize", "webBrowser1.Location.Y: " & GroupBox1.Location.Y, False)
                WriteToLog("frmHTMLXMLWarningPrompt.Resize", "webBrowser.Size: " & GroupBox1.Size.ToString, False)

                WriteToLog("frmHTMLXMLWarningPrompt.Resize", "Me.Bottom: " & Me.Bottom, False)
                WriteToLog("frmHTMLXMLWarningPrompt.Resize", "Me.Height: " & Me.Height, False)

                ' No repositioning happens while the form's top edge sits at Y 0.
                If Me.Location.Y <> 0 Then

                    'Save the location of the buttons
                    newLoc = New System.Drawing.Point(cmdYes.Location.X, Me.Height - m_buttonHeightFromBottom)
                    ' Height is used rather than Bottom, so the position is relative to the form;
                    ' the logged Bottom-based values also include the form's screen position.
                    cmdYes.Location = newLoc
                    WriteToLog("frmHTMLXMLWarningPrompt.Resize", "new cmdYes.Location.Y: " & Me.Bottom - m_buttonHeightFromBottom, False)
                    newLoc = Nothing

                    'Save the location of the buttons
                    newLoc = New System.Drawing.Point(cmdNo.Location.X, Me.Height - m_buttonHeightFromBottom)
                    cmdNo.Location = newLoc
                    WriteToLog("frmHTMLXMLWarningPrompt.Resize", "new cmdNo.Location.Y: " & Me.Bottom - m_buttonHeightFromBottom, False)
                    newLoc = Nothing


                    'Save the location of the buttons
                    newLoc = New System.Drawing.Point(cmdOkOnly.Location.X, Me.Height - m_buttonHeightFromBottom)
                    cmdOkOnly.Location = newLoc
                    WriteToLog("frmHTMLXMLWarningPrompt.Resize", "new cmdOkOnly.Location.Y: " & Me.Bottom - m_buttonHeightFromBottom, False)
                    newLoc = Nothing

                    'Save the size of the browser
                    newSize = New System.Drawing.Size(GroupBox1.Size.Width, Me.Height - m_browserHeightFromBottom)
                    ' Width stays as designed; only the height follows the form.
                    GroupBox1.Size = newSize
                    WriteToLog("frmHTMLXMLWarningPrompt.Resize", "new browser.Size.Y: " & newSize.Height, False)
                    newLoc = Nothing
            End If
        End If
        Exit Sub
ResizeError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SafeguardSend.Resize")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Recolours Yes whenever its Enabled state changes, but only when flat styling is on, choosing
    ''' ButtonBackColor when enabled and ButtonBackColorDisabled when disabled.
    ''' </summary>
    Private Sub cmdYes_EnabledChanged(sender As Object, e As EventArgs) Handles cmdYes.EnabledChanged
        Dim buttonFlatStyleWanted As Boolean = CBool(GetSetting(YSUtil_GetAppTitle, m_section, "ButtonFlatStyleWanted", "False"))
        Dim buttonBackColorString As String
        Dim buttonBackColor As Drawing.Color

        If buttonFlatStyleWanted Then
            If cmdYes.Enabled Then
                ' Reads the same setting as Load, but falls back to a different string when no
                ' value is stored.
                buttonBackColorString = GetSetting(YSUtil_GetAppTitle, m_section, "ButtonBackColor", "#427BBE")
            Else
                buttonBackColorString = GetSetting(YSUtil_GetAppTitle, m_section, "ButtonBackColorDisabled", "#333333")
            End If

            WriteToLog("cmdYes_EnabledChanged", "RGB Color: " & buttonBackColorString, False)

            ' FromHtml throws on an unparsable string, and this handler has no error trap around
            ' it.
            buttonBackColor = System.Drawing.ColorTranslator.FromHtml(buttonBackColorString)
            cmdYes.BackColor = buttonBackColor
        End If
    End Sub
End Class
