' Shows a pre-send warning as an HTML page in an embedded browser, then reports whether the user
' chose the sending button or the other one. Ask clears the result to No, stores the button style
' and shows the form modally. Load styles the buttons, restores the saved size, fills a template
' file's tokens (title, message, recipient, attachment and keyword lists), writes the page to disk
' and navigates the browser to it. DocumentCompleted then sizes the window to the page and may
' keep Send disabled until the user scrolls to the end or ticks a Confirm checkbox. Every tunable
' value is read with GetSetting under the app title and section m_section.
Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports System.IO

Public Class frmHTMLWarningPrompt


    ''' <summary>
    ''' Registry section for every setting this form reads, and for the window size it saves on
    ''' close.
    ''' </summary>
    Const m_section As String = "SafeguardSend"
    ''' <summary>
    ''' Caption used when no WindowCaption setting is stored; it replaces the friendlyName passed to
    ''' Ask.
    ''' </summary>
    Const m_friendlyName As String = "Safeguard Send"

    ''' <summary>
    ''' Title shown when DisplayTitleText is empty; Load wraps it in a styled paragraph because it
    ''' does not start with "&lt;".
    ''' </summary>
    Const m_defaultTitleText As String = "External Recipient"
    ''' <summary>
    ''' Fallback for the WhatToDisplay setting: one paragraph whose only token expands to the
    ''' recipient list, one address per line.
    ''' </summary>
    Const m_defaultWhatToDisplay As String = "<p style=""color:Black;font-size:10.00pt;font-family:Calibri;font-weight:normal; text-align:left;"">%EmailAddressesOnePerLine%</p>"

    Private m_displayTitleText As String
    Private m_pictureFilePath As String
    Private m_messageText As String
    ''' <summary>
    ''' Result handed back by Ask; the Yes and No click handlers are the only code here that sets it
    ''' to anything but No.
    ''' </summary>
    Private m_response As MsgBoxResult
    Private m_displayButtons As MsgBoxStyle
    Private m_displayButtonDefault As MsgBoxStyle

    ''' <summary>
    ''' Path of the HTML template that Load reads and fills; it must hold tokens such as
    ''' %WarningTitle%, %MessageToDisplay%, %WhatToDisplay%, %TableStyle% and %TableHTML% for those
    ''' parts to appear.
    ''' </summary>
    Private m_displayHTMLPromptFile As String
    ''' <summary>
    ''' Each list is read once in Load, HTML-encoded item by item and cut to the configured maximum
    ''' before it is placed in the page.
    ''' </summary>
    Private m_listOfExternalAddresses As Collections.ObjectModel.Collection(Of String)
    Private m_listOfAttachments As Collections.ObjectModel.Collection(Of String)
    Private m_listOfKeywords As Collections.ObjectModel.Collection(Of String)
    ''' <summary>
    ''' Text placed in front of every closing paragraph tag that is in the page when Load applies
    ''' it, so it can appear more than once.
    ''' </summary>
    Private m_dynamicInsertion As String

    ' variables to control visual alterations to the form
    Private m_buttonSize As Drawing.Size
    ''' <summary>
    ''' Distance from the form's bottom edge to the top of cmdYes, taken in Load; Resize uses it to
    ''' keep the buttons at that distance from the bottom.
    ''' </summary>
    Private m_buttonHeightFromBottom As Integer
    ''' <summary>
    ''' Form height minus browser height, taken in Load. Resize and DocumentCompleted use it: with a
    ''' 400 form and a 300 browser it is 100, so a form grown to 500 gets a 400 browser.
    ''' </summary>
    Private m_browserHeightFromBottom As Integer
    ''' <summary>
    ''' Scroll gating flag, set in DocumentCompleted from UserAcknowledgeWanted; the scroll bar
    ''' handlers read it to decide when Send may be enabled.
    ''' </summary>
    Private m_userAcknowledgeWanted As Boolean

    ' pops the form to the foreground
    Private Declare Function SetActiveWindow Lib "user32" (ByVal hWnd As Integer) As Integer

    Public Property DisplayTitleText() As String
        Get
            Return m_displayTitleText
        End Get
        Set(ByVal value As String)
            m_displayTitleText = value
        End Set
    End Property

    Public Property MessageText() As String
        Get
            Return m_messageText
        End Get
        Set(ByVal value As String)
            m_messageText = value
        End Set
    End Property

    Public Property PictureFilePath() As String
        Get
            Return m_pictureFilePath
        End Get
        Set(ByVal value As String)
            m_pictureFilePath = value
        End Set
    End Property

    Public Property DisplayButtons() As MsgBoxStyle
        Get
            Return m_displayButtons
        End Get
        Set(ByVal value As MsgBoxStyle)
            m_displayButtons = value
        End Set
    End Property

    Public Property DisplayHTMLPromptFile() As String
        Get
            Return m_displayHTMLPromptFile
        End Get
        Set(ByVal value As String)
            m_displayHTMLPromptFile = value
        End Set
    End Property

    Public Property DisplayButtonDefault() As MsgBoxStyle
        Get
            Return m_displayButtonDefault
        End Get
        Set(ByVal value As MsgBoxStyle)
            m_displayButtonDefault = value
        End Set
    End Property

    Public Property ListOfExternalAddresses() As Collections.ObjectModel.Collection(Of String)
        Get
            Return m_listOfExternalAddresses
        End Get
        Set(ByVal value As Collections.ObjectModel.Collection(Of String))
            m_listOfExternalAddresses = value
        End Set
    End Property

    Public Property ListOfAttachments() As Collections.ObjectModel.Collection(Of String)
        Get
            Return m_listOfAttachments
        End Get
        Set(ByVal value As Collections.ObjectModel.Collection(Of String))
            m_listOfAttachments = value
        End Set
    End Property

    Public Property ListOfKeywords() As Collections.ObjectModel.Collection(Of String)
        Get
            Return m_listOfKeywords
        End Get
        Set(ByVal value As Collections.ObjectModel.Collection(Of String))
            m_listOfKeywords = value
        End Set
    End Property

    Public Property DynamicInsertion() As String
        Get
            Return m_dynamicInsertion
        End Get
        Set(ByVal value As String)
            m_dynamicInsertion = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the stored MsgBoxResult as an Integer, so callers compare it with MsgBoxResult.Yes
    ''' (6) or MsgBoxResult.No (7).
    ''' </summary>
    Public ReadOnly Property Response() As Integer
        Get
            Return m_response
        End Get
    End Property

    ''' <summary>
    ''' The No-side button returns No whatever its label: Cancel in OkCancel mode, Revise in
    ''' RetryCancel mode. Close raises FormClosing, which saves the window size.
    ''' </summary>
    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        On Error Resume Next
        m_response = MsgBoxResult.No
        Me.Close()
    End Sub

    ''' <summary>
    ''' The Yes-side button returns Yes whatever its label, so Ok and Send also come back as Yes.
    ''' </summary>
    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click

        On Error Resume Next
        m_response = MsgBoxResult.Yes
        Me.Close()

    End Sub

    ''' <summary>
    ''' Runs on every close, including the title-bar close button, and stores the size as text in
    ''' the per-user VB settings area. Load reads it back only when the form is sizable and
    ''' AllowResizing is true.
    ''' </summary>
    Private Sub frmHTMLWarningPrompt_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "frmHTMLWarningPromptHeight", CType(Me.Size.Height, String))
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "frmHTMLWarningPromptWidth", CType(Me.Size.Width, String))
    End Sub


    ''' <summary>
    ''' Callers set MessageText, DisplayHTMLPromptFile and the three lists before calling, because
    ''' Load uses them when the form is first shown. If anything fails, the message box is shown and
    ''' the function ends without a Return, so it yields the default value 0, which matches neither
    ''' Yes nor No.
    ''' </summary>
    Public Function Ask(ByVal values As MsgBoxStyle, ByVal friendlyName As String, _
        ByVal forceManualModal As Boolean) As MsgBoxResult

        On Error GoTo CatchError

        ' Starting at No means a window closed without a button click, for example with the close
        ' box, reports No.
        m_response = MsgBoxResult.No
        ' The buttons Load shows follow the style asked for.
        m_displayButtons = values

        ' ShowDialog runs Load after this, and Load sets Me.Text again from the WindowCaption
        ' setting, so this caption is replaced.
        Me.Text = friendlyName
        Me.TopLevel = True

        ' Blocks until a click handler or the user closes the form; Load and, once the page
        ' arrives, DocumentCompleted run inside this call.
        Me.ShowDialog()

        Return m_response

CatchError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description & " Error Number: {" & CStr(Err.Number) & "}", MsgBoxStyle.OkOnly, "SafeguardSend.Ask")

    End Function


    ''' <summary>
    ''' The steps run in a fixed order: take layout measurements, style and label the buttons, apply
    ''' border and saved size, then build, write and load the page. Any error jumps to CatchError,
    ''' which shows a message and skips every step after the failing one.
    ''' </summary>
    Private Sub frmHTMLWarningPrompt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strWriteLocation As String
        Dim strArgs As String
        Dim strArgsHTMLTable As String
        Dim strImageFileLocation As String

        On Error GoTo CatchError

        YSUtil_SetTheme(Me)

        ' save this off for later
        m_buttonSize = cmdYes.Size
        ' These offsets must be taken before the saved size is applied further down, because that
        ' size change raises Resize, which reads them; taken later they would already include the
        ' resize.
        m_buttonHeightFromBottom = Me.Size.Height - cmdYes.Location.Y
        m_browserHeightFromBottom = Me.Size.Height - WebBrowser1.Size.Height

        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "Form.Size: " & Me.Size.ToString, False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "Form.Bottom: " & Me.Bottom, False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "WebBrowser1.Bottom: " & WebBrowser1.Bottom, False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "WebBrowser1.Size: " & WebBrowser1.Size.ToString, False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "m_browserHeightFromBottom: " & CType(m_browserHeightFromBottom, String), False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "cmdYes.Location.Y: " & CType(cmdYes.Location.Y, String), False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "cmdYes.Bottom: " & cmdYes.Bottom, False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "m_buttonHeightFromBottom: " & CType(m_buttonHeightFromBottom, String), False)

        ' Settings come back as strings and CType parses them, so only text such as "True" or
        ' "False" is valid; the default is False.
        If CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ButtonFlatStyleWanted", CType(False, String)), Boolean) = True Then

            Dim colorText As String
            Dim backColor As Color
            Dim foreColor As Color

            ' check if there is an override for flat style
            Dim newStyle As FlatStyle = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ButtonFlatStyle", CType(System.Windows.Forms.FlatStyle.Flat, String)), Integer)

            colorText = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ButtonBackColor", "#333333")
            ' FromHtml parses "#RRGGBB" text; an unparsable value throws and sends Load to
            ' CatchError before the page is built.
            backColor = Drawing.ColorTranslator.FromHtml(colorText)

            colorText = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ButtonForeColor", "#FFFFFF")
            foreColor = Drawing.ColorTranslator.FromHtml(colorText)

            ' Change appearance of buttons
            cmdYes.FlatStyle = newStyle
            cmdYes.ForeColor = foreColor
            cmdYes.BackColor = backColor

            cmdNo.FlatStyle = newStyle
            cmdNo.ForeColor = foreColor
            cmdNo.BackColor = backColor

        End If

        ' set buttons visibility
        cmdOkOnly.Visible = False

        ' Only cmdYes and cmdNo are relabelled: OkCancel shows Ok and Cancel, OkOnly shows only
        ' cmdOkOnly, RetryCancel takes its labels from settings (defaults Send and Revise), and
        ' any other style shows Yes and No.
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
            cmdNo.Text = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "cmdNo.Text", "&Revise")
            cmdYes.Text = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "cmdYes.Text", "&Send")

        Else

            ' for all other cases, YES / NO is assumed...
            cmdOkOnly.Visible = False
            cmdNo.UseMnemonic = True
            cmdNo.Text = "&No"
            cmdYes.UseMnemonic = True
            cmdYes.Text = "&Yes"

        End If

        ' Focus starts on the No-side button, so pressing Enter or Space at once chooses No,
        ' Cancel or Revise instead of sending.
        cmdNo.Select()

        ' add some random actions
        If CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ButtonRandomPlacementsWanted", CType(False, String)), Boolean) = True Then

            ' randomly swap where buttons are placed
            Dim swap As Boolean = False
            Dim rnd As Random
            Dim randomValue As Integer

            ' Seeded with the current millisecond, 0 to 999. Next(1, 10) returns 1 to 9, and
            ' values 1 to 4 swap, so the swap happens about four times in nine.
            rnd = New Random(Now.Millisecond)
            randomValue = rnd.Next(1, 10)
            rnd = Nothing

            Globals.WriteToLog("frmHTMLWarningPromptHTML.Load", "Swapping button randomizer: " & randomValue, False)

            If randomValue < 5 Then
                swap = True
            End If

            If swap Then

                Globals.WriteToLog("frmHTMLWarningPromptHTML.Load", "Swapping button locations", False)

                ' Only positions are exchanged; each button keeps its handler, so the button
                ' showing Yes still returns Yes wherever it ends up.
                Dim pointTemp As Drawing.Point = cmdNo.Location
                cmdNo.Location = cmdYes.Location
                cmdYes.Location = pointTemp

            End If

        End If


        ' set the form props
        C1SizerLight1.Enabled = False

        Dim borderStyle As FormBorderStyle
        ' The border style is stored as its enum number and defaults to FixedSingle, which is not
        ' Sizable, so the saved size is not restored unless this setting changes.
        borderStyle = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "FormBorderStyleWanted", CType(FormBorderStyle.FixedSingle, String)), FormBorderStyle)
        Me.FormBorderStyle = borderStyle

        Dim allowResizing As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "AllowResizing", CType(True, String)))

        ' Both conditions must hold before the saved size is applied; with the default FixedSingle
        ' border the designer size stays.
        If FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable And allowResizing Then

            Dim height As Integer
            Dim width As Integer

            Dim strOutLookAddinHeight As String
            Dim strOutLookAddinWidth As String

            ' read out of the registry first
            strOutLookAddinHeight = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "frmHTMLWarningPromptHeight", CType(0, String))
            strOutLookAddinWidth = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "frmHTMLWarningPromptWidth", CType(0, String))

            height = CInt(strOutLookAddinHeight)
            width = CInt(strOutLookAddinWidth)

            ' now resize if the values are reasonable
            If height > 0 And width > 0 Then
                Dim boxSize As Size = New Size(width, height)
                Me.Size = boxSize
            Else
                ' do nothing
            End If

        End If

        Dim strCaption As String
        ' Replaces the friendlyName Ask put in the title bar; with no setting the caption is
        ' m_friendlyName.
        strCaption = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "WindowCaption", m_friendlyName)
        Me.Text = strCaption

        ' possibly set custom Q. icon for message box
        If CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "IconCustomizationWanted", CType(False, String)), Boolean) = True Then

            Dim objIcon As Icon

            ' Loads the icon from an Images folder next to the application; a missing or
            ' unreadable file makes the constructor throw, so Load jumps to CatchError and the
            ' page is never written.
            objIcon = New Icon(My.Application.Info.DirectoryPath & "\Images\CustomIcon.ico")

            If objIcon Is Nothing = False Then
                Me.Icon = objIcon
            End If

        End If

        ' set the HTML content for the browser
        Globals.WriteToLog("frmHTMLWarningPrompt", "Reading base file: " & Me.m_displayHTMLPromptFile, False)
        ' ReadContents returns Nothing after its own error message if the file cannot be read; the
        ' first Replace on it then throws and Load ends at CatchError.
        strArgs = ReadContents(Me.m_displayHTMLPromptFile)

        Globals.WriteToLog("frmHTMLWarningPrompt", "Baseline contents: " & strArgs, False)

        ' replace image path
        strImageFileLocation = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ImageFileLocation", My.Application.Info.DirectoryPath & "\Images\Image-StopSign.png")

        If strImageFileLocation = "" Then

            ' don't show it if it's not specified
            strArgs = strArgs.Replace("<img src=""file://imageplaceholder.png""></img>", "")
            strArgs = strArgs.Replace("<td></td>", "")

        Else

            strArgs = strArgs.Replace("imageplaceholder.png", strImageFileLocation)

        End If

        ' replace title
        Dim strTitleText As String

        ' The title is placed before the dynamic insertion below, so the insertion also lands
        ' before the title paragraph's closing tag.
        strTitleText = m_displayTitleText
        If strTitleText = "" Then
            strTitleText = m_defaultTitleText
        End If

        ' Have basic HTML formatting if it's not already present
        ' Font is Calibri, size is 13, color is dark red
        If Not strTitleText.StartsWith("<") Then
            strTitleText = "<p style=""color:RGB(194,0,0);font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;"">" & strTitleText & "</p>"
        End If

        strArgs = strArgs.Replace("%WarningTitle%", strTitleText)

        ' append dynamic insertion to message
        If m_dynamicInsertion <> "" Then
            Globals.WriteToLog("frmHTMLWarningPrompt", "Preparing dynamic insertion: " & m_dynamicInsertion, False)
            ' Example: a template with the title paragraph and one static paragraph gets the
            ' insertion twice. The message is placed afterwards, so its closing paragraph tag gets
            ' none.
            strArgs = strArgs.Replace("</p>", m_dynamicInsertion & "</p>")
        End If

        ' replace message
        If Not m_messageText.StartsWith("<") Then
            m_messageText = "<p style=""color:Black;font-size:13.00pt;font-family:Calibri;font-weight:normal; text-align:left;"">" & m_messageText & "</p>"
        End If

        strArgs = strArgs.Replace("%MessageToDisplay%", m_messageText)

        ' now replace the string proper, which is more complicated
        ' First pull common settings for truncation
        Dim intMaxAddressesShown As Integer
        Dim intMaxAttachmentsShown As Integer
        Dim intMaxKeywordsShown As Integer
        Dim strWhatToDisplay As String

        ' The display block comes from the WhatToDisplay setting and may hold any mix of the list
        ' tokens below; each token present is expanded in turn, and text not starting with "<"
        ' gets a 10pt paragraph wrapper.
        strWhatToDisplay = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "WhatToDisplay", m_defaultWhatToDisplay)
        If Not strWhatToDisplay.StartsWith("<") Then
            strWhatToDisplay = "<p style=""color:Black;font-size:10.00pt;font-family:Calibri;font-weight:normal; text-align:left;"">" & strWhatToDisplay & "</p>"
        End If

        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "WhatToDisplay: " & strWhatToDisplay, False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "Recipients.Count: " & CStr(m_listOfExternalAddresses.Count), False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "Attachments.Count: " & CStr(m_listOfAttachments.Count), False)
        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "Keywords.Count: " & CStr(m_listOfKeywords.Count), False)

        ' possibly display in the HTML table if requested
        Dim strArgsHTMLTableData As String = ""
        ' Shared by all six list loops. Address loops set it but separate only from index 1;
        ' attachment and keyword loops also add a leading separator when anything was listed
        ' earlier, so after addresses the attachment text starts with "; " or "<BR />".
        Dim firstInList As Boolean = False

        ' Default 3. Each loop leaves after index max - 1: five addresses with max 3 show indexes
        ' 0 to 2, then the "others" suffix. With max 0 or below the test is true at index 0, so
        ' one item still shows, followed by the suffix.
        intMaxAddressesShown = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "MaxAddressesToShow", CType(3, String)), Integer)

        If strWhatToDisplay.Contains("%EmailAddresses%") = True Then

            If Not m_listOfExternalAddresses Is Nothing Then

                Dim strListOfAddresses As String
                Dim i As Integer
                strListOfAddresses = ""

                For i = 0 To m_listOfExternalAddresses.Count - 1

                    If i > 0 Then

                        strListOfAddresses = strListOfAddresses + "; "

                    End If

                    firstInList = True
                    ' Each item is HTML-encoded so characters such as "<" or "&" in an address
                    ' show as text instead of being read as markup.
                    strListOfAddresses = strListOfAddresses & System.Net.WebUtility.HtmlEncode(m_listOfExternalAddresses(i))

                    ' build table
                    strArgsHTMLTableData = strArgsHTMLTableData & "<tr id=""t01""><td id=""t01"">%TableHTMLStyleEmailAddressesPreamble%Email Address%TableHTMLStyleEmailAddressesPost%</td><td id=""t01"">%TableHTMLStyleEmailAddressesPreamble%" & System.Net.WebUtility.HtmlEncode(m_listOfExternalAddresses(i)) & "%TableHTMLStyleEmailAddressesPost%</td></tr>"

                    ' check to see if max amount should be included
                    If i >= intMaxAddressesShown - 1 Then
                        Exit For
                    End If

                Next

                ' The suffix depends only on the total count exceeding the maximum; with four
                ' addresses and max 3 the text is "a; b; c; and others...".
                If m_listOfExternalAddresses.Count > intMaxAddressesShown Then
                    strListOfAddresses = strListOfAddresses + "; and others..."
                End If

                strWhatToDisplay = strWhatToDisplay.Replace("%EmailAddresses%", strListOfAddresses)

            Else

                ' remove the token
                strWhatToDisplay = strWhatToDisplay.Replace("%EmailAddresses%", "")

            End If

        End If

        ' Same steps as the semicolon form, but items are joined with "<BR />" and each shown
        ' recipient is also logged.
        If strWhatToDisplay.Contains("%EmailAddressesOnePerLine%") = True Then

            Globals.WriteToLog("frmHTMLWarningPrompt.Load", "MaxAddressesToShow: " & CStr(intMaxAddressesShown), False)

            If Not m_listOfExternalAddresses Is Nothing Then

                Dim strListOfAddresses As String
                Dim i As Integer
                strListOfAddresses = ""

                For i = 0 To m_listOfExternalAddresses.Count - 1

                    If i > 0 Then

                        strListOfAddresses = strListOfAddresses & "<BR />"

                    End If

                    firstInList = True
                    strListOfAddresses = strListOfAddresses & System.Net.WebUtility.HtmlEncode(m_listOfExternalAddresses(i))

                    ' build table
                    strArgsHTMLTableData = strArgsHTMLTableData & "<tr id=""t01""><td id=""t01"">%TableHTMLStyleEmailAddressesPreamble%Email Address%TableHTMLStyleEmailAddressesPost%</td><td id=""t01"">%TableHTMLStyleEmailAddressesPreamble%" & System.Net.WebUtility.HtmlEncode(m_listOfExternalAddresses(i)) & "%TableHTMLStyleEmailAddressesPost%</td></tr>"

                    Globals.WriteToLog("frmHTMLWarningPrompt.Load", "Recipient " & CStr(i) & ": " & m_listOfExternalAddresses(i), False)

                    ' check to see if max amount should be included
                    If i >= intMaxAddressesShown - 1 Then
                        Exit For
                    End If

                Next

                If m_listOfExternalAddresses.Count > intMaxAddressesShown Then
                    strListOfAddresses = strListOfAddresses & "<BR />and others..."
                End If

                Globals.WriteToLog("frmHTMLWarningPrompt.Load", "Displaying: " & strListOfAddresses, False)
                strWhatToDisplay = strWhatToDisplay.Replace("%EmailAddressesOnePerLine%", strListOfAddresses)

            Else

                ' remove the token
                strWhatToDisplay = strWhatToDisplay.Replace("%EmailAddressesOnePerLine%", "")

            End If

        End If

        ' Attachments are cut separately from addresses, with their own MaxAttachmentsToShow
        ' value, default 3.
        intMaxAttachmentsShown = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "MaxAttachmentsToShow", CType(3, String)), Integer)

        If strWhatToDisplay.Contains("%AttachmentNames%") = True Then

            If Not m_listOfAttachments Is Nothing Then

                Dim strListOfAddresses As String
                Dim i As Integer
                strListOfAddresses = ""

                For i = 0 To m_listOfAttachments.Count - 1

                    ' The "Or firstInList" part adds a separator before the first attachment when
                    ' an earlier list already wrote an item, continuing the same line of text.
                    If i > 0 Or firstInList Then

                        strListOfAddresses = strListOfAddresses + "; "

                    End If

                    firstInList = True
                    strListOfAddresses = strListOfAddresses & System.Net.WebUtility.HtmlEncode(m_listOfAttachments(i))

                    ' build table
                    strArgsHTMLTableData = strArgsHTMLTableData & "<tr id=""t01""><td id=""t01"">%TableHTMLStyleAttachmentsPreamble%Attachment%TableHTMLStyleAttachmentsPost%</td><td id=""t01"">%TableHTMLStyleAttachmentsPreamble%" & System.Net.WebUtility.HtmlEncode(m_listOfAttachments(i)) & "%TableHTMLStyleAttachmentsPost%</td></tr>"

                    ' check to see if max amount should be included
                    If i >= intMaxAttachmentsShown - 1 Then
                        Exit For
                    End If

                Next

                If m_listOfAttachments.Count > intMaxAttachmentsShown Then
                    ' The overflow wording here ("; ... and others") differs from the address form
                    ' ("; and others...").
                    strListOfAddresses = strListOfAddresses & "; ... and others"
                End If

                strWhatToDisplay = strWhatToDisplay.Replace("%AttachmentNames%", strListOfAddresses)

            Else

                ' remove the token
                strWhatToDisplay = strWhatToDisplay.Replace("%AttachmentNames%", "")

            End If

        End If

        If strWhatToDisplay.Contains("%AttachmentNamesOnePerLine%") = True Then

            If Not m_listOfAttachments Is Nothing Then

                Dim strListOfAddresses As String
                Dim i As Integer
                strListOfAddresses = ""

                For i = 0 To m_listOfAttachments.Count - 1

                    If i > 0 Or firstInList Then

                        strListOfAddresses = strListOfAddresses & "<BR />"

                    End If

                    firstInList = True
                    strListOfAddresses = strListOfAddresses & System.Net.WebUtility.HtmlEncode(m_listOfAttachments(i))

                    ' build table
                    strArgsHTMLTableData = strArgsHTMLTableData & "<tr id=""t01""><td id=""t01"">%TableHTMLStyleAttachmentsPreamble%Attachment%TableHTMLStyleAttachmentsPost%</td><td id=""t01"">%TableHTMLStyleAttachmentsPreamble%" & System.Net.WebUtility.HtmlEncode(m_listOfAttachments(i)) & "%TableHTMLStyleAttachmentsPost%</td></tr>"

                    ' check to see if max amount should be included
                    If i >= intMaxAttachmentsShown - 1 Then
                        Exit For
                    End If

                Next

                If m_listOfAttachments.Count > intMaxAttachmentsShown Then
                    strListOfAddresses = strListOfAddresses & "<BR />and others..."
                End If

                strWhatToDisplay = strWhatToDisplay.Replace("%AttachmentNamesOnePerLine%", strListOfAddresses)

            Else

                ' remove the token
                strWhatToDisplay = strWhatToDisplay.Replace("%AttachmentNamesOnePerLine%", "")

            End If

        End If

        ' possibly include the user acknowledge checkbox
        ' BUG 3471
        If strWhatToDisplay.Contains("%UserAcknowledgeHTMLCheckboxWanted%") = True Then

            Globals.WriteToLog("frmHTMLWarningPrompt.Load", "UserAcknowledgeHTMLCheckboxWanted: On", False)
            ' The id Confirm and the name Confirm_Recipients are what DocumentCompleted and
            ' OnElementClicked look for; renaming either stops the checkbox from controlling Send.
            Dim strListOfAddresses As String = "<br/><input type='checkbox' id='Confirm' name='Confirm_Recipients' value='0'/>Confirm Recipients <br/>"
            Globals.WriteToLog("frmHTMLWarningPrompt.Load", "Displaying: " & strListOfAddresses, False)
            strWhatToDisplay = strWhatToDisplay.Replace("%UserAcknowledgeHTMLCheckboxWanted%", strListOfAddresses)

        End If

        ' Keywords follow the attachment pattern, including the leading separator when an earlier
        ' list wrote an item, and use MaxKeywordsToShow, default 3.
        intMaxKeywordsShown = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "MaxKeywordsToShow", CType(3, String)), Integer)

        If strWhatToDisplay.Contains("%Keywords%") = True Then

            If Not m_listOfKeywords Is Nothing Then

                Dim strListOfAddresses As String
                Dim i As Integer
                strListOfAddresses = ""

                For i = 0 To m_listOfKeywords.Count - 1

                    If i > 0 Or firstInList Then

                        strListOfAddresses = strListOfAddresses + "; "

                    End If

                    firstInList = True
                    strListOfAddresses = strListOfAddresses & System.Net.WebUtility.HtmlEncode(m_listOfKeywords(i))

                    ' build table
                    strArgsHTMLTableData = strArgsHTMLTableData & "<tr id=""t01""><td id=""t01"">%TableHTMLStyleKeywordsPreamble%Keyword%TableHTMLStyleKeywordsPost%</td><td id=""t01"">%TableHTMLStyleKeywordsPreamble%" & System.Net.WebUtility.HtmlEncode(m_listOfKeywords(i)) & "%TableHTMLStyleKeywordsPost%</td></tr>"

                    ' check to see if max amount should be included
                    If i >= intMaxKeywordsShown - 1 Then
                        Exit For
                    End If

                Next

                If m_listOfKeywords.Count > intMaxKeywordsShown Then
                    strListOfAddresses = strListOfAddresses & "; ... and others"
                End If

                strWhatToDisplay = strWhatToDisplay.Replace("%Keywords%", strListOfAddresses)

            Else

                ' remove the token
                strWhatToDisplay = strWhatToDisplay.Replace("%Keywords%", "")

            End If

        End If

        If strWhatToDisplay.Contains("%KeywordsOnePerLine%") = True Then

            If Not m_listOfKeywords Is Nothing Then

                Dim strListOfAddresses As String
                Dim i As Integer
                strListOfAddresses = ""

                For i = 0 To m_listOfKeywords.Count - 1

                    If i > 0 Or firstInList Then

                        strListOfAddresses = strListOfAddresses & "<BR />"

                    End If

                    firstInList = True
                    strListOfAddresses = strListOfAddresses & System.Net.WebUtility.HtmlEncode(m_listOfKeywords(i))

                    ' build table
                    strArgsHTMLTableData = strArgsHTMLTableData & "<tr id=""t01""><td id=""t01"">%TableHTMLStyleKeywordsPreamble%Keyword%TableHTMLStyleKeywordsPost%</td><td id=""t01"">%TableHTMLStyleKeywordsPreamble%" & System.Net.WebUtility.HtmlEncode(m_listOfKeywords(i)) & "%TableHTMLStyleKeywordsPost%</td></tr>"

                    ' check to see if max amount should be included
                    If i >= intMaxKeywordsShown - 1 Then
                        Exit For
                    End If

                Next

                If m_listOfKeywords.Count > intMaxKeywordsShown Then
                    strListOfAddresses = strListOfAddresses & "<BR />and others..."
                End If

                strWhatToDisplay = strWhatToDisplay.Replace("%KeywordsOnePerLine%", strListOfAddresses)

            Else

                ' remove the token
                strWhatToDisplay = strWhatToDisplay.Replace("%KeywordsOnePerLine%", "")

            End If

        End If

        ' assemble the HTML table
        Dim strHTMLTableStyle As String
        Dim strHTMLTablePreamble As String
        Dim strHTMLTablePostText As String
        Dim strHTMLTablePostTextMessage As String

        strHTMLTableStyle = ""
        strArgsHTMLTable = ""

        ' Off (the default), the expanded display block goes into the page and both table tokens
        ' are cleared. On, the display block is dropped entirely, which also drops any checkbox it
        ' held, and the collected rows become the table.
        If CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTableWanted", CType(False, String))) = False Then
            ' remove tokens
            strArgs = strArgs.Replace("%WhatToDisplay%", strWhatToDisplay)
            strArgs = strArgs.Replace("%TableStyle%", strHTMLTableStyle)
            strArgs = strArgs.Replace("%TableHTML%", strArgsHTMLTable)
        Else

            ' The default CSS styles elements with id t01, the id every generated row and cell
            ' carries, so a replacement style must keep matching that id.
            strHTMLTableStyle = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTableStyle", "<style> table#t01 {font-family: arial, sans-serif; border-collapse: collapse; width: 97%;} th#t01 {border: 1px solid #dddddd; text-align: left; padding: 8px; background-color: #dddddd} td#t01 {border: 1px solid #dddddd; text-align: left; padding: 8px;} </style>")
            strArgs = strArgs.Replace("%TableStyle%", strHTMLTableStyle)

            Dim strHTMLTableStyleEmailAddressesPreamble As String
            Dim strHTMLTableStyleEmailAddressesPost As String
            Dim strHTMLTableStyleAttachmentsPreamble As String
            Dim strHTMLTableStyleAttachmentsPost As String
            Dim strHTMLTableStyleKeywordsPreamble As String
            Dim strHTMLTableStyleKeywordsPost As String

            strHTMLTableStyleEmailAddressesPreamble = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTableStyleEmailAddressesPreamble", "")
            strHTMLTableStyleEmailAddressesPost = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTableStyleEmailAddressesPost", "")
            strHTMLTableStyleAttachmentsPreamble = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTableStyleAttachmentsPreamble", "")
            strHTMLTableStyleAttachmentsPost = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTableStyleAttachmentsPost", "")
            strHTMLTableStyleKeywordsPreamble = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTableStyleKeywordsPreamble", "")
            strHTMLTableStyleKeywordsPost = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTableStyleKeywordsPost", "")

            ' Each list type gets its own text before and after its cell contents, by default
            ' empty, so bold or colour markup can be set per type.
            strArgsHTMLTableData = strArgsHTMLTableData.Replace("%TableHTMLStyleEmailAddressesPreamble%", strHTMLTableStyleEmailAddressesPreamble)
            strArgsHTMLTableData = strArgsHTMLTableData.Replace("%TableHTMLStyleEmailAddressesPost%", strHTMLTableStyleEmailAddressesPost)
            strArgsHTMLTableData = strArgsHTMLTableData.Replace("%TableHTMLStyleAttachmentsPreamble%", strHTMLTableStyleAttachmentsPreamble)
            strArgsHTMLTableData = strArgsHTMLTableData.Replace("%TableHTMLStyleAttachmentsPost%", strHTMLTableStyleAttachmentsPost)
            strArgsHTMLTableData = strArgsHTMLTableData.Replace("%TableHTMLStyleKeywordsPreamble%", strHTMLTableStyleKeywordsPreamble)
            strArgsHTMLTableData = strArgsHTMLTableData.Replace("%TableHTMLStyleKeywordsPost%", strHTMLTableStyleKeywordsPost)

            strArgs = strArgs.Replace("%WhatToDisplay%", "")

            ' The preamble opens an outer row holding a nested table with a header row, and the
            ' post text closes both. %TableHTMLPostTextMessage% is filled before joining, so with
            ' no items the table shows only its header.
            strHTMLTablePreamble = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTablePreamble", "<tr colspan=""2""><td colspan=""2""><table id=""t01""><tr id=""t01""><th id=""t01"">Type</th><th id=""t01"">Email Address or Attachment</th></tr>")
            strHTMLTablePostText = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTablePostText", "</table>%TableHTMLPostTextMessage%</td></tr>")
            strHTMLTablePostTextMessage = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLTablePostTextMessage", "")

            strHTMLTablePostText = strHTMLTablePostText.Replace("%TableHTMLPostTextMessage%", strHTMLTablePostTextMessage)

            strArgsHTMLTable = strHTMLTablePreamble & strArgsHTMLTableData & strHTMLTablePostText
            strArgs = strArgs.Replace("%TableHTML%", strArgsHTMLTable)

        End If

        ' The filled page is saved to a file and the browser loads it from that path;
        ' %USERPROFILE% in a configured path is expanded from the environment.
        strWriteLocation = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "EditorContentsLocation", YSUtil_GetAppDataFolder(False) & "WarningPrompt-SafeguardSend.html")
        strWriteLocation = strWriteLocation.Replace("%USERPROFILE%", Environ("USERPROFILE"))

        Globals.WriteToLog("frmHTMLWarningPrompt", "Writing file: " & strWriteLocation, False)
        WriteContents(strWriteLocation, strArgs)
        Globals.WriteToLog("frmHTMLWarningPrompt", "Contents: " & strArgs, False)

        strWriteLocation = "file:///" & strWriteLocation
        Dim webUri = New Uri(strWriteLocation)

        ' Navigation is asynchronous; Load returns first, and layout and gating happen in
        ' DocumentCompleted once the page has loaded.
        WebBrowser1.Navigate(webUri)

        Exit Sub

CatchError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SafeguardSend.frmHTMLWarningPrompt.Load")

    End Sub

    ' BUG 4408 - this function is replaced; BUT, keeping the code in case we want to reuse it one day....
    '            new logic truncates all data systemwide
    Private Sub LimitNumberShown(ByVal maxShown As Integer)

        On Error GoTo CatchError

        Globals.WriteToLog("LimitNumberShown", "Raw ListOfRecipients: " & m_messageText, False)

        Dim arryOfRecipients() As String
        Dim strNewListofRecipients As String = ""

        Dim delimStr As String = "; "
        Dim delimiter() As String = {delimStr}

        ' The split runs on raw text and encoding waits until after the list is rebuilt; encoding
        ' first would turn "& " into "&amp; ", which this delimiter would cut in two.
        arryOfRecipients = m_messageText.Split(delimiter, StringSplitOptions.RemoveEmptyEntries)

        Dim strName As String
        Dim intMaxNumbers As Integer

        ' determine how many to include in the list
        If arryOfRecipients.GetUpperBound(0) > maxShown Then

            intMaxNumbers = maxShown - 1

        Else

            intMaxNumbers = arryOfRecipients.GetUpperBound(0)

        End If

        ' re-assemble the recipients
        Dim intNdx As Integer

        For intNdx = arryOfRecipients.GetLowerBound(0) To intMaxNumbers

            strName = arryOfRecipients(intNdx)

            If intNdx > 0 Then

                strNewListofRecipients = strNewListofRecipients & "; " & strName

            Else

                strNewListofRecipients = strName

            End If

        Next intNdx

        ' possibly include the summary token
        If arryOfRecipients.GetUpperBound(0) > maxShown - 1 Then

            strNewListofRecipients = strNewListofRecipients & "; ..."

        End If

        ' CRITICAL THAT THIS OCCURS LAST!
        strNewListofRecipients = XMLEncode(strNewListofRecipients)

        Globals.WriteToLog("LimitNumberShown", "New list of recipients: " & strNewListofRecipients, False)

        m_messageText = strNewListofRecipients

        Exit Sub

CatchError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.LimitNumberShown")

    End Sub

    ''' <summary>
    ''' Returns the whole file as one string and closes the reader. On failure it shows a message
    ''' and returns Nothing, which Load then passes to its first Replace.
    ''' </summary>
    Private Function ReadContents(ByVal fileName As String) As String

        Dim reader As StreamReader

        On Error GoTo CatchError

        reader = New StreamReader(fileName)

        ReadContents = reader.ReadToEnd

        reader.Close()
        reader.Dispose()
        reader = Nothing

        Exit Function

CatchError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.ReadContents")

    End Function

    ''' <summary>
    ''' Overwrites the file (append False) and returns True. On failure it shows a warning, clears
    ''' the error and returns False; Load does not check the result before navigating.
    ''' </summary>
    Private Function WriteContents(ByVal fullPathName As String, ByVal content As String) As Boolean

        Dim success As Boolean
        Dim objStreamWriter As IO.StreamWriter
        success = False

        On Error GoTo catchError

        'setup stream to write the content
        objStreamWriter = My.Computer.FileSystem.OpenTextFileWriter(fullPathName, False)

        objStreamWriter.Write(content)
        objStreamWriter.Flush()

        'close stream
        objStreamWriter.Close()
        objStreamWriter.Dispose()
        objStreamWriter = Nothing

        success = True
        Return success
        Exit Function

catchError:

        YSUtil_MsgBox("Warning: Could not write to file '" & fullPathName & "'.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.WriteToXMLFile")
        Err.Clear()

        Return success

    End Function

    ''' <summary>
    ''' "&amp;" is replaced first so the ampersands added for "&lt;" and "&gt;" are not escaped
    ''' again: "a&lt;b&amp;c" becomes "a&amp;lt;b&amp;amp;c". Quotes are left as they are.
    ''' </summary>
    Public Function XMLEncode(ByVal expression As String) As String

        Dim strEncoded As String

        strEncoded = expression
        strEncoded = Replace(strEncoded, "&", "&amp;")
        strEncoded = Replace(strEncoded, "<", "&lt;")
        strEncoded = Replace(strEncoded, ">", "&gt;")

        Return strEncoded

    End Function


    ''' <summary>
    ''' Keeps the buttons at a fixed distance above the bottom edge and stretches the browser with
    ''' the form's height, using the offsets Load took; widths and X positions stay. It also runs
    ''' when Load applies the saved size and when DocumentCompleted grows the form.
    ''' </summary>
    Private Sub frmHTMLWarningPrompt_Resize(obj As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Dim resize As Boolean = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "AllowResizing", CType(True, String)), Boolean)

        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "AllowResizing: " & CType(resize, String), False)

        If resize Then

            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "cmdYes.Location.Y: " & CType(cmdYes.Location.Y, String), False)
            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "cmdYes.Size: " & cmdYes.Size.ToString, False)
            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "webBrowser1.Location.Y: " & CType(WebBrowser1.Location.Y, String), False)
            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "webBrowser.Size: " & WebBrowser1.Size.ToString, False)
            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "Me.Bottom: " & CType(Me.Bottom, String), False)
            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "Me.Height: " & CType(Me.Height, String), False)

            ' Nothing moves while the form's top edge is at screen Y 0.
            If Me.Location.Y = 0 Then Exit Sub

            Dim pointNew As Drawing.Point

            ' Example: with a 60 pixel offset and a 500 pixel form, each button's top goes to Y
            ' 440.
            pointNew = New Drawing.Point(cmdYes.Location.X, Me.Height - m_buttonHeightFromBottom)
            cmdYes.Location = pointNew
            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "new cmdYes.Location.Y: " & CType(Me.Bottom - m_buttonHeightFromBottom, String), False)
            pointNew = Nothing

            pointNew = New Drawing.Point(cmdNo.Location.X, Me.Height - m_buttonHeightFromBottom)
            cmdNo.Location = pointNew
            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "new cmdNo.Location.Y: " & CType(Me.Bottom - m_buttonHeightFromBottom, String), False)
            pointNew = Nothing

            pointNew = New Drawing.Point(cmdOkOnly.Location.X, Me.Height - m_buttonHeightFromBottom)
            cmdOkOnly.Location = pointNew
            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "new cmdOkOnly.Location.Y: " & CType(Me.Bottom - m_buttonHeightFromBottom, String), False)
            pointNew = Nothing

            Dim newBrowserSize As Drawing.Size

            ' Only the height follows the form; at 500 high with a 100 pixel offset the browser
            ' becomes 400 high.
            newBrowserSize = New Drawing.Size(WebBrowser1.Size.Width, Me.Height - m_browserHeightFromBottom)
            WebBrowser1.Size = newBrowserSize
            Globals.WriteToLog("frmHTMLWarningPrompt.Resize", "new browser.Size.Y: " & CType(newBrowserSize.Height, String), False)
            pointNew = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Runs once the page has loaded. It grows the window to fit the page, then sets up scroll
    ''' gating or the Confirm checkbox gate for Send. Errors such as a page without a body go to
    ''' CatchError, which shows a message.
    ''' </summary>
    Private Sub WebBrowser1_DocumentCompleted(obj As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) _
        Handles WebBrowser1.DocumentCompleted

        Dim documentHeight As Integer

        On Error GoTo CatchError

        Dim resize As Boolean = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "AllowResizing", CType(True, String)), Boolean)

        Globals.WriteToLog("frmHTMLWarningPrompt.Load", "AllowResizing: " & CType(resize, String), False)
        If resize Then

            Globals.WriteToLog("DocumentCompleted", "Form.Height: " & CType(Me.Height, String), False)

            Globals.WriteToLog("DocumentCompleted", "ScrollRectangle.Height: " & CStr(WebBrowser1.Document.Body.ScrollRectangle.Height), False)
            Globals.WriteToLog("DocumentCompleted", "ClientRectangle.Height: " & CStr(WebBrowser1.Document.Body.ClientRectangle.Height), False)
            Globals.WriteToLog("DocumentCompleted", "Webrowser.Height: " & CStr(WebBrowser1.Size.Height), False)
            Globals.WriteToLog("DocumentCompleted", "OffsetHeight: " & CStr(WebBrowser1.Document.Body.OffsetRectangle.Height), False)

            documentHeight = WebBrowser1.Document.Body.ScrollRectangle.Height
            Globals.WriteToLog("DocumentCompleted", "DocumentHeight: " & CStr(documentHeight), False)

            ' The window only grows: a page shorter than the browser leaves the size as it is.
            If documentHeight > WebBrowser1.Size.Height Then

                Dim screenSize As Rectangle
                Dim maxWindowHeight As Integer

                screenSize = System.Windows.Forms.Screen.GetWorkingArea(Me)
                ' The target height is the smaller of the working-area height and MaxWindowHeight
                ' (default 600). Example: page 800, screen 1040 gives a cap of 600, so with a 100
                ' pixel offset the form becomes 700.
                maxWindowHeight = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "MaxWindowHeight", CType(600, String)), Integer)

                Globals.WriteToLog("DocumentCompleted", "Screen.Height: " & CStr(screenSize.Height), False)
                Globals.WriteToLog("DocumentCompleted", "MaxWindowHeight: " & CStr(maxWindowHeight), False)

                If screenSize.Height > maxWindowHeight Then

                    screenSize.Height = maxWindowHeight

                End If

                If screenSize.Height < documentHeight Then

                    ' use the new screen size as determined rom above
                    documentHeight = screenSize.Height

                End If

                Globals.WriteToLog("DocumentCompleted", "New DocumentHeight: " & CStr(documentHeight), False)
                Dim newBrowserSize As Drawing.Size
                newBrowserSize = New Drawing.Size(WebBrowser1.Size.Width, documentHeight)
                ' Only the form height is set here; the Resize this raises sets the browser to
                ' form height minus the offset, 600 in the example above. newBrowserSize is not
                ' assigned to the browser.
                Me.Height = documentHeight + m_browserHeightFromBottom

                Globals.WriteToLog("DocumentCompleted", "m_browserHeightFromBottom: " & CType(m_browserHeightFromBottom, String), False)
                Globals.WriteToLog("DocumentCompleted", "New Form.Height: " & CType(Me.Height, String), False)

            End If

        End If

        ' When on, Send stays disabled until VScrollBar1 is scrolled to the end; a page that fits
        ' needs no scrolling and enables Send at once.
        m_userAcknowledgeWanted = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "UserAcknowledgeWanted", CType(False, String)))

        If m_userAcknowledgeWanted Then

            ' disable the buttons
            cmdYes.Enabled = False
            Globals.WriteToLog("DocumentCompleted", "ScrollbarEnabled: " & CType(WebBrowser1.ScrollBarsEnabled, String), False)

            ' determine scroll bar length
            Globals.WriteToLog("DocumentCompleted", "Scrollbar.Height: " & CStr(WebBrowser1.Document.Window.Size.Height), False)
            Globals.WriteToLog("DocumentCompleted", "ScrollTop: " & CStr(WebBrowser1.Document.GetElementsByTagName("HTML")(0).ScrollTop), False)
            Globals.WriteToLog("DocumentCompleted", "ScrollRectangle.Height: " & CStr(WebBrowser1.Document.GetElementsByTagName("HTML")(0).ScrollRectangle.Height), False)

            Globals.WriteToLog("DocumentCompleted", "Form.Height: " & CType(Me.Height, String), False)

            Globals.WriteToLog("DocumentCompleted", "ScrollRectangle.Height: " & CStr(WebBrowser1.Document.Body.ScrollRectangle.Height), False)
            Globals.WriteToLog("DocumentCompleted", "ClientRectangle.Height: " & CStr(WebBrowser1.Document.Body.ClientRectangle.Height), False)
            Globals.WriteToLog("DocumentCompleted", "Webrowser.Height: " & CStr(WebBrowser1.Size.Height), False)
            Globals.WriteToLog("DocumentCompleted", "OffsetHeight: " & CStr(WebBrowser1.Document.Body.OffsetRectangle.Height), False)

            documentHeight = WebBrowser1.Document.Body.ScrollRectangle.Height
            Globals.WriteToLog("DocumentCompleted", "DocumentHeight: " & CStr(documentHeight), False)

            If documentHeight > WebBrowser1.Size.Height Then

                Globals.WriteToLog("DocumentCompleted", "ScrollBar is ON", False)
                ' The browser's own scroll bars are turned off so all scrolling goes through
                ' VScrollBar1, whose Scroll handler enables Send; range is the full page height,
                ' one page step is the visible height.
                WebBrowser1.ScrollBarsEnabled = False
                VScrollBar1.Visible = True
                VScrollBar1.Maximum = WebBrowser1.Document.Body.ScrollRectangle.Height
                VScrollBar1.LargeChange = WebBrowser1.Document.Body.ClientRectangle.Height
                VScrollBar1.Value = 0

                Globals.WriteToLog("DocumentCompleted", "Scroll Event Mapped", False)

            Else

                Globals.WriteToLog("DocumentCompleted", "ScrollBar is OFF", False)
                ' enable edit buttons post a yes
                cmdYes.Enabled = True
                VScrollBar1.Visible = False

            End If

        Else

            VScrollBar1.Visible = False
            ' Without gating the separate bar is hidden and the browser's own scroll bars follow
            ' the ScrollbarsEnabled setting, default True.
            WebBrowser1.ScrollBarsEnabled = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ScrollbarsEnabled", CType(True, String)), Boolean)

        End If


        ' Runs after the scroll step, so Send always starts disabled when the checkbox is
        ' required. This setting and the %UserAcknowledgeHTMLCheckboxWanted% token are separate.
        ' The checkbox gates Send only when both are on and the checkbox reached the page (table
        ' mode drops it), so that there is always a way to enable Send.
        If CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "UserAcknowledgeHTMLCheckboxWanted", CType(False, String)), Boolean) AndAlso
            Not WebBrowser1.Document.GetElementById("Confirm") Is Nothing Then

            ' The click handlers must be attached to the loaded document before Send is disabled,
            ' so ticking the box can enable it again.
            WireUpButtonEvents()
            cmdYes.Enabled = False

        End If

        Exit Sub

CatchError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SafeguardSend.DocumentCompleted")

    End Sub

    ''' <summary>
    ''' Attaches OnElementClicked to every input of type radio, checkbox or button on the current
    ''' page; the handler itself filters by name. Each call attaches another handler to the same
    ''' elements.
    ''' </summary>
    Protected Sub WireUpButtonEvents()

        Dim objColl As System.Windows.Forms.HtmlElementCollection
        objColl = WebBrowser1.Document.GetElementsByTagName("input")

        Dim iCount As Integer

        For iCount = 0 To objColl.Count - 1

            Dim objElm As System.Windows.Forms.HtmlElement = objColl(iCount)
            Dim strType As String = objElm.GetAttribute("type")

            If (strType = "radio" Or strType = "checkbox" Or strType = "button") Then

                objElm.AttachEventHandler("onclick", AddressOf OnElementClicked)

            End If

        Next iCount

    End Sub

    ''' <summary>
    ''' Uses the focused element, which after a click on the checkbox is the checkbox itself.
    ''' Unticking disables Send again, so Send's state follows the box.
    ''' </summary>
    Protected Sub OnElementClicked(sender As Object, args As EventArgs)

        Dim objElmt As System.Windows.Forms.HtmlElement = Me.WebBrowser1.Document.ActiveElement

        Dim strName As String = objElmt.GetAttribute("name")

        If strName = "Confirm_Recipients" Then

            ' The attribute text is converted to Boolean by the If that follows, using the
            ' language's string conversion, so it is expected to read "True" or "False".
            Dim objCheckbox As String = Me.WebBrowser1.Document.GetElementById("Confirm").GetAttribute("checked")

            If objCheckbox Then
                cmdYes.Enabled = True
            Else
                cmdYes.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Moves the page to the bar's position and checks whether the end has been reached to enable
    ''' Send.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll

        WebBrowser1.Document.Window.ScrollTo(0, e.NewValue)

        ' A WinForms scroll bar's highest value is Maximum - LargeChange + 1, so this fires within
        ' 10 pixels of the end. Example: Maximum 900, LargeChange 300: the top value is 601 and
        ' Send enables from 591.
        If e.NewValue >= VScrollBar1.Maximum - VScrollBar1.LargeChange - 9 Then
            If m_userAcknowledgeWanted Then
                Globals.WriteToLog("ScrollBar.Scroll", "Scroll occurred, enabling Continue button", False)
                cmdYes.Enabled = True
            End If
        End If

        Dim documentHeight As Integer

        documentHeight = WebBrowser1.Document.Body.ScrollRectangle.Height

        ' A page that has become shorter than the browser enables Send whether or not gating is
        ' on.
        If documentHeight < WebBrowser1.Size.Height Then

            cmdYes.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Recolours Send on each enable or disable when flat styling is on. The enabled fallback here
    ''' is #427BBE, not Load's #333333, so without a stored ButtonBackColor the colour changes at
    ''' the first state change.
    ''' </summary>
    Private Sub cmdYes_EnabledChanged(sender As Object, e As EventArgs) Handles cmdYes.EnabledChanged

        Dim flatStyleWanted As Boolean = CType(GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ButtonFlatStyleWanted", CType(False, String)), Boolean)

        If flatStyleWanted = True Then

            Dim colorText As String
            Dim backColor As Color

            If cmdYes.Enabled = True Then
                colorText = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ButtonBackColor", "#427BBE")
            Else
                colorText = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ButtonBackColorDisabled", "#333333")
            End If

            ' Change appearance of buttons
            Globals.WriteToLog("cmdYes_EnabledChanged", "RGB Color: " & colorText, False)
            backColor = Drawing.ColorTranslator.FromHtml(colorText)
            cmdYes.BackColor = backColor

        End If

    End Sub

    ''' <summary>
    ''' Clicking the bar reloads its range from the current page and puts its value back at 0; only
    ''' a page taller than the browser does this.
    ''' </summary>
    Private Sub VScrollBar1_MouseClick(sender As Object, e As MouseEventArgs) Handles VScrollBar1.MouseClick

        Dim documentHeight As Integer

        documentHeight = WebBrowser1.Document.Body.ScrollRectangle.Height

        If documentHeight > WebBrowser1.Size.Height Then

            VScrollBar1.Visible = True
            VScrollBar1.Maximum = WebBrowser1.Document.Body.ScrollRectangle.Height
            VScrollBar1.LargeChange = WebBrowser1.Document.Body.ClientRectangle.Height
            VScrollBar1.Value = 0

        End If


    End Sub


    ''' <summary>
    ''' Realigns the separate bar with the browser after the window's client area changes, and
    ''' refreshes its range because the visible page height has changed. Nothing happens before a
    ''' document exists.
    ''' </summary>
    Private Sub frmHTMLWarningPrompt_ClientSizeChanged(sender As Object, e As EventArgs) Handles MyBase.ClientSizeChanged

        If Not WebBrowser1.Document Is Nothing Then

            ' As in DocumentCompleted, the bar shows only while scroll gating is on and the page
            ' is taller than the browser. The bar restarts at the top, and so does the page it
            ' scrolls.
            VScrollBar1.Visible = m_userAcknowledgeWanted And WebBrowser1.Document.Body.ScrollRectangle.Height > WebBrowser1.Size.Height
            If VScrollBar1.Visible Then WebBrowser1.Document.Window.ScrollTo(0, 0)
            ' The bar is resized to the browser's height and its range, page step and value are
            ' reset even when it is hidden, so it is ready if it becomes visible.
            VScrollBar1.Height = WebBrowser1.Height
            VScrollBar1.Maximum = WebBrowser1.Document.Body.ScrollRectangle.Height
            VScrollBar1.LargeChange = WebBrowser1.Document.Body.ClientRectangle.Height
            VScrollBar1.Value = 0

        End If

    End Sub
End Class
