' Shows a warning dialog that lists outgoing recipients, attachments or keywords in a grid and
' records whether the user chose to proceed. The caller sets the public properties first: message,
' button style, grid style and the three lists. Load then reads per-user options from the registry
' section in m_section, builds the grid columns and fills the rows. It also applies optional
' colours, resizing and pre-checking. When acknowledgement checkboxes are on, the grid edit events
' keep cmdYes disabled until the AfterEdit rules are met. On closing, unchecked recipient and
' attachment rows are copied into UncheckedList and UncheckedAttachmentList and the window size is
' saved, so the caller reads Response and those lists afterwards.
Imports System.Collections.ObjectModel
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports ElnetoShared

Friend Class frmGridWarningPrompt

    ''' <summary>
    ''' Registry section name passed to every GetSetting and SaveSetting call in this form, so all
    ''' of its options and the saved window size are stored together.
    ''' </summary>
    Const m_section As String = "SafeguardSend"

    ''' <summary>
    ''' Window caption used when neither TitleText nor the WindowCaption setting supplies one.
    ''' </summary>
    Const m_friendlyName As String = "Safeguard Send"

    'Internal Variables for Properties
    Private m_titleText As String
    Private m_pictureFilePath As String
    Private m_messageText As String
    ''' <summary>
    ''' Result exposed through Response. Load resets it to No, so closing the window without
    ''' clicking cmdYes reports No.
    ''' </summary>
    Private m_response As MsgBoxResult
    Private m_langStrings As Collection
    Private m_displayButtons As MsgBoxStyle
    Private m_displayButtonDefault As MsgBoxStyle
    ''' <summary>
    ''' Selects what FillGrid shows. "Email Addresses", "Attachment Names" or "Keywords" each show
    ''' one list, and any other value shows all three.
    ''' </summary>
    Private m_displayGridStyleWanted As String
    Private m_listOfExternalAddresses As Collection(Of String)
    Private m_listOfAttachments As Collection(Of String)
    Private m_listOfKeywords As Collection(Of String)

    ''' <summary>
    ''' Cache used by FetchColor that maps each mail domain to a colour name. It is created on the
    ''' first lookup.
    ''' </summary>
    Private m_domainsColors As System.Collections.Specialized.NameValueCollection
    ''' <summary>
    ''' Filled by GetUnchecked when the form closes, holding the Value column of unchecked Recipient
    ''' rows here and of unchecked Attachment rows in the next field.
    ''' </summary>
    Private m_UncheckedList As Collection(Of String)
    Private m_UncheckedAttachmentList As Collection(Of String)
    ''' <summary>
    ''' Red strikethrough style added to the grid in Load when DisplayStyleGridSelectAll is on.
    ''' AfterEdit applies it to the Value cell of unchecked rows.
    ''' </summary>
    Private m_CustomStyles As CellStyle
    ''' <summary>
    ''' Read from the UserAcknowledgeWanted setting. It shows the checkbox column and makes cmdYes
    ''' depend on the rows being checked.
    ''' </summary>
    Private m_checkboxesWanted As Boolean

    Private Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        m_response = MsgBoxResult.Yes
        Me.Close()
    End Sub

    Private Sub cmdNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        m_response = MsgBoxResult.No
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stores the current size on every close, even when resizing is off, so that a later load with
    ''' AllowResizing on restores it.
    ''' </summary>
    Private Sub frmGridWarningPrompt_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "WindowGridSizeHeight", CStr(Me.Size.Height))
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "WindowGridSizeWidth", CStr(Me.Size.Width))
    End Sub

    Private Sub frmGridWarningPrompt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Errors here, and in InitializeGrid and FillGrid, which have no handler of their own,
        ' jump to ErrHandler. l_errorNumber is a progress marker that shows how far Load got
        ' before the failure.
        On Error GoTo ErrHandler

        Dim l_icoNew As System.Drawing.Icon
        Dim l_height As Integer
        Dim l_width As Integer
        Dim l_sizeNew As System.Drawing.Size
        Dim l_count As Integer
        Dim l_allowResizing As Boolean
        Dim l_caption As String
        Dim l_BackgroundColor As String
        Dim l_BackgroundColorValue As Color

        Dim l_errorNumber As Integer = 2

        CYSUtil.YSUtil_SetTheme(Me)

        m_response = MsgBoxResult.No


        Call CYSUtil.YSUtil_CenterForm(Me)

        Call SetControlsWithLocalStrings()

        ' Must be read before InitializeGrid and FillGrid, which use it to show the checkbox
        ' column and to disable cmdYes. The stored text must convert with CBool, such as "True" or
        ' "False".
        m_checkboxesWanted = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserAcknowledgeWanted", "False"))

        l_errorNumber = 4

        l_allowResizing = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "AllowResizing", "True"))

        WriteToLog("frmGridWarningPrompt.Load", "AllowResizing: " & l_allowResizing, False)

        If l_allowResizing = True Then

            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable

            Me.C1SizerLight1.Enabled = True

            l_errorNumber = 14

            l_errorNumber = 16

            ' Saved sizes default to 0 and are applied only when both are positive, so the
            ' designer size is kept on first run. For example, a saved height of 400 with width 0
            ' leaves the size unchanged.
            l_height = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "WindowGridSizeHeight", CStr(0)))

            l_width = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "WindowGridSizeWidth", CStr(0)))

            If l_height > 0 And l_width > 0 Then
                l_sizeNew = New Size(l_width, l_height)
                Me.Size = l_sizeNew
            End If

        Else

            ' Without resizing, the form sizes itself to its contents and the sizer is turned off.
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle

            Me.C1SizerLight1.Enabled = False

            Me.AutoSize = True

            Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink

        End If

        l_errorNumber = 6

        ' A TitleText set by the caller takes priority over the configured WindowCaption.
        If Not m_titleText = "" Then
            Me.Text = m_titleText
        Else
            l_caption = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "WindowCaption", m_friendlyName)
            Me.Text = l_caption
        End If

        l_errorNumber = 8

        If Not m_pictureFilePath = "" Then
            l_icoNew = Nothing
            If l_icoNew IsNot Nothing Then
                Me.Icon = l_icoNew
            End If
        End If

        l_errorNumber = 10

        Me.lblConfirmationMessage.Text = m_messageText

        l_errorNumber = 12

        Me.cmdOkOnly.Visible = False

        ' Only OkCancel, OkOnly and RetryCancel change the buttons, and any other style keeps the
        ' designer labels. RetryCancel reads its labels from settings, defaulting to Cancel and
        ' Ok.
        If m_displayButtons = MsgBoxStyle.OkCancel Then
            Me.cmdNo.Text = "&Cancel"
            Me.cmdYes.Text = "&Ok"
        ElseIf m_displayButtons = MsgBoxStyle.OkOnly Then
            Me.cmdOkOnly.Visible = True
            Me.cmdNo.Visible = False
            Me.cmdYes.Visible = False
        ElseIf m_displayButtons = MsgBoxStyle.RetryCancel Then
            Me.cmdNo.Text = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "cmdNo.Text", "&Cancel")
            Me.cmdYes.Text = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "cmdYes.Text", "&Ok")
        End If

        l_errorNumber = 18

        ' cmdYes gets the initial focus only when DisplayButtonDefault is OkOnly; every other
        ' value focuses cmdNo.
        If Me.m_displayButtonDefault = MsgBoxStyle.OkOnly Then
            Me.cmdYes.Select()
        Else
            Me.cmdNo.Select()
        End If

        l_errorNumber = 20

        ' InitializeGrid must run before FillGrid, because FillGrid adds rows assuming three
        ' columns below a single header row.
        Call InitializeGrid()

        l_errorNumber = 22

        Call FillGrid()

        ' Rows.Count includes the header row, so one is subtracted. With the default threshold of
        ' 10, twelve data rows (Rows.Count 13) show cmdSelectAll, while exactly ten do not.
        If CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "Rule1ActionDisplayStyleGridSelectAll", "False")) = True Then
            Dim l_selectAllCount As Integer
            l_selectAllCount = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "Rule1ActionDisplayStyleGridSelectAllCount", "10"))
            If (Me.grdExternalRecipients.Rows.Count - 1) > l_selectAllCount Then
                Me.cmdSelectAll.Visible = True
            End If
        End If

        If CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "GridSetBackgroundColorWanted", "False")) = True Then
            l_BackgroundColor = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "GridBackgroundColor", "#FFFFFF")
            ' FromHtml accepts forms such as "#RRGGBB" or a colour name. A value it cannot parse
            ' raises an error that ends Load through ErrHandler and skips the remaining steps.
            l_BackgroundColorValue = System.Drawing.ColorTranslator.FromHtml(l_BackgroundColor)
            Me.lblConfirmationMessage.BackColor = l_BackgroundColorValue
            Me.BackColor = l_BackgroundColorValue
            Me.Frame1.BackColor = l_BackgroundColorValue
            WriteToLog("frmGridWarningPrompt.Load", "GridBackgroundColor: " & l_BackgroundColor, False)
        End If

        If CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "GridSetButtonColorWanted", "False")) = True Then
            Me.cmdNo.VisualStyle = VisualStyle.Office2007Blue
            Me.cmdYes.VisualStyle = VisualStyle.Office2007Blue
        End If

        ' Pre-checks every row and re-enables cmdYes, overriding the disable that FillGrid applied
        ' when acknowledgement is wanted. This block is the only place m_CustomStyles is assigned.
        If CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "DisplayStyleGridSelectAll", "False")) = True Then

            'Define the Strikethrough Style
            m_CustomStyles = Me.grdExternalRecipients.Styles.Add("Strikeout")
            'Change text color  
            m_CustomStyles.ForeColor = Color.Red
            'Change font: strikethrough 
            m_CustomStyles.Font = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Strikeout, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

            'Check All Items
            For l_count = 1 To Me.grdExternalRecipients.Rows.Count - 1
                ' Row 0 is the header, so checking starts at row 1.
                Me.grdExternalRecipients.SetCellCheck(l_count, 0, CheckEnum.Checked)
            Next

            Me.cmdYes.Enabled = True

        End If

        l_errorNumber = 26

        Me.TopLevel = True

        Me.Refresh()

        Me.Activate()

        Exit Sub

ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(l_errorNumber) + ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSendfrmGridWarningPrompt.Form_Load")
        Exit Sub

    End Sub

    ''' <summary>
    ''' Wipes previous rows and leaves only the header row, then defines three columns: 0 for the
    ''' acknowledgement checkbox, 1 for the row kind and 2 for the value. Column 0 is typed Boolean,
    ''' so the grid draws it as a checkbox whose state AfterEdit and GetUnchecked read with
    ''' GetCellCheck.
    ''' </summary>
    Private Sub InitializeGrid()
        With Me.grdExternalRecipients
            .Clear(ClearFlags.UserData)
            .Rows.Count = 1
            .Cols.Count = 3
            .Cols(0).Name = "Allowed"
            ' Hidden unless acknowledgement is wanted, but its values are still stored and read on
            ' close.
            .Cols(0).Visible = m_checkboxesWanted
            .Cols(0).Width = 80
            .Cols(0).Caption = "Allowed"
            .Cols(0).DataType = GetType(Boolean)
            .Cols(1).Name = "Type"
            .Cols(1).Visible = True
            .Cols(1).Width = 80
            .Cols(1).Caption = "Type"
            .Cols(2).Name = "Value"
            .Cols(2).Visible = True
            .Cols(2).Width = 100
            .Cols(2).Caption = "Value"
            ' Stretches the Value column across the remaining width.
            .ExtendLastCol = True
        End With
    End Sub

    ''' <summary>
    ''' Adds one row per item as tab-separated text for the three columns, each starting unchecked
    ''' ("False"). The kind label written into column 1 (Recipient, Attachment or Keyword) is what
    ''' GetUnchecked later uses to sort unchecked rows into lists.
    ''' </summary>
    Private Sub FillGrid()

        WriteToLog("frmGridWarningPrompt.Load", "Grid Style: " & m_displayGridStyleWanted, False)
        ' Count is read on all three lists before any branch, so the caller must set every list,
        ' even one the chosen style does not show. A Nothing list here raises an error that Load's
        ' handler reports.
        WriteToLog("frmGridWarningPrompt.Load", "Recipients.Count: " & CStr(m_listOfExternalAddresses.Count), False)
        WriteToLog("frmGridWarningPrompt.Load", "Attachments.Count: " & CStr(m_listOfAttachments.Count), False)
        WriteToLog("frmGridWarningPrompt.Load", "Keywords.Count: " & CStr(m_listOfKeywords.Count), False)

        Dim l_count As Integer
        Dim l_errorNumber As Integer

        If m_displayGridStyleWanted = "Email Addresses" Then

            l_errorNumber = 20

            ' With acknowledgement on, cmdYes starts disabled until AfterEdit or cmdSelectAll
            ' enables it.
            If m_checkboxesWanted = True Then
                Me.cmdYes.Enabled = False
            End If

            For l_count = 0 To m_listOfExternalAddresses.Count - 1
                Me.grdExternalRecipients.AddItem(CStr(False) & vbTab & "Recipient" & vbTab & CStr(m_listOfExternalAddresses.Item(l_count)))
            Next l_count

        ElseIf m_displayGridStyleWanted = "Attachment Names" Then

            l_errorNumber = 22

            If m_checkboxesWanted = True Then
                Me.cmdYes.Enabled = False
            End If

            For l_count = 0 To m_listOfAttachments.Count - 1
                Me.grdExternalRecipients.AddItem(CStr(False) & vbTab & "Attachment" & vbTab & CStr(m_listOfAttachments.Item(l_count)))
            Next l_count

        ElseIf m_displayGridStyleWanted = "Keywords" Then

            l_errorNumber = 24

            If m_checkboxesWanted = True Then
                Me.cmdYes.Enabled = False
            End If

            For l_count = 0 To m_listOfKeywords.Count - 1
                Me.grdExternalRecipients.AddItem(CStr(False) & vbTab & "Keyword" & vbTab & CStr(m_listOfKeywords.Item(l_count)))
            Next l_count

        Else

            ' Any other style value, including an empty one, lists recipients, then keywords, then
            ' attachments.
            l_errorNumber = 26

            If m_checkboxesWanted = True Then
                Me.cmdYes.Enabled = False
            End If

            If Not m_listOfExternalAddresses Is Nothing Then

                For l_count = 0 To m_listOfExternalAddresses.Count - 1
                    Me.grdExternalRecipients.AddItem(CStr(False) & vbTab & "Recipient" & vbTab & CStr(m_listOfExternalAddresses.Item(l_count)))
                Next l_count

            End If

            If Not m_listOfKeywords Is Nothing Then

                For l_count = 0 To m_listOfKeywords.Count - 1
                    Me.grdExternalRecipients.AddItem(CStr(False) & vbTab & "Keyword" & vbTab & CStr(m_listOfKeywords.Item(l_count)))
                Next l_count

            End If

            If Not m_listOfAttachments Is Nothing Then

                For l_count = 0 To m_listOfAttachments.Count - 1
                    Me.grdExternalRecipients.AddItem(CStr(False) & vbTab & "Attachment" & vbTab & CStr(m_listOfAttachments.Item(l_count)))
                Next l_count

            End If

        End If

        ' Row heights are fitted to their content once all rows are added.
        grdExternalRecipients.AutoSizeRows()

        grdExternalRecipients.Refresh()

    End Sub

    ''' <summary>
    ''' Styles a list row by the domain of its address. The item at e.Row + 1 of
    ''' m_listOfExternalAddresses is reduced to a domain by FetchDomain and passed to FetchColor.
    ''' Any colour other than black makes the row bold in that colour. FetchColor gives the first
    ''' domain seen black, so rows of that domain stay plain.
    ''' </summary>
    Private Sub lstExternalRecipients_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1List.FetchRowStyleEventArgs)

        On Error GoTo ErrHandler

        Dim l_email As String
        Dim l_domain As String
        Dim l_color As Color
        Dim l_errorNumber As Integer = 2

        l_email = m_listOfExternalAddresses.Item(e.Row + 1)

        WriteToLog("FetchRowStyle", "Email: " & l_email, False)

        l_errorNumber = 4

        l_domain = SafeguardSendShared.SharedGlobals.FetchDomain(m_listOfExternalAddresses.Item(e.Row + 1))

        WriteToLog("FetchRowStyle", "Domain: " & l_domain, False)

        l_errorNumber = 6

        l_color = FetchColor(l_domain)

        WriteToLog("FetchRowStyle", "Domain: " & l_domain & "; Color: " & l_color.ToString, False)

        l_errorNumber = 8

        If l_color <> Color.Black Then
            Dim l_newFont As Font = New Font(e.CellStyle.Font.Name, e.CellStyle.Font.Size, FontStyle.Bold)
            e.CellStyle.Font = l_newFont
            e.CellStyle.ForeColor = l_color
        End If

        Exit Sub

ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(l_errorNumber) + ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.FetchRowStyle")
        Exit Sub


    End Sub

    ''' <summary>
    ''' Assigns colours by order of first appearance. The first domain looked up is stored as Black
    ''' and every different domain after it as Red, while repeat lookups return the stored name
    ''' through Color.FromName. For example, lookups of domains A, B, C and A return Black, Red, Red
    ''' and Black. A default NameValueCollection compares keys without regard to case, so
    ''' differently cased domains share one entry.
    ''' </summary>
    Private Function FetchColor(ByVal mailDomain As String) As System.Drawing.Color

        On Error GoTo ErrHandler

        Dim l_colorNames() As String
        Dim l_colorName As String

        If m_domainsColors Is Nothing Then
            m_domainsColors = New System.Collections.Specialized.NameValueCollection
        End If

        If m_domainsColors.Count = 0 Then
            m_domainsColors.Add(mailDomain, Color.Black.Name)
            Return Color.Black
        Else

            ' GetValues returns Nothing for a domain not yet seen, which leads to it being
            ' recorded as red.
            l_colorNames = m_domainsColors.GetValues(mailDomain)

            If l_colorNames IsNot Nothing Then
                WriteToLog("FetchColor", "ColorNames.Length: " & l_colorNames.Length, False)
                WriteToLog("FetchColor", "ColorNames.LowerBound: " & l_colorNames.GetLowerBound(0), False)
                WriteToLog("FetchColor", "ColorNames.UpperBound: " & l_colorNames.GetUpperBound(0), False)

                ' A value is added only when the domain is absent, so each key holds a single
                ' entry and index 0 is its colour.
                l_colorName = l_colorNames(0)
                WriteToLog("FetchColor", "MyColorName: " & l_colorName, False)

                Return Color.FromName(l_colorName)
            Else
                m_domainsColors.Add(mailDomain, Color.Red.Name)
                Return Color.Red
            End If

        End If

        Exit Function

ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.FetchColor")
        Exit Function

    End Function

    Private Sub SetControlsWithLocalStrings()

    End Sub

    ''' <summary>
    ''' Runs after the user changes a checkbox (BeforeEdit allows edits only in column 0) and acts
    ''' only when acknowledgement is on. It first enables cmdYes, then either restyles each Value
    ''' cell by check state or disables cmdYes again.
    ''' </summary>
    Private Sub grdExternalRecipients_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdExternalRecipients.AfterEdit

        On Error GoTo ErrHandler

        Dim l_count As Integer
        Dim l_checkResults As String

        Dim l_CustomStyles As CellStyle

        e.Cancel = False

        If m_checkboxesWanted = True Then

            WriteToLog("grdExternalRecipients.AfterEdit", "AfterEdit Event for Row: " & CStr(e.Row) & " out of " & CStr(Me.grdExternalRecipients.Rows.Count) & " rows", False)

            Me.cmdYes.Enabled = True

            ' In this mode cmdYes stays enabled whatever the check states. Checked rows return to
            ' the default style (Nothing), and unchecked rows get the red strikethrough style made
            ' in Load.
            If CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "DisplayStyleGridRemoveUnChecked", "False")) = True Then

                l_CustomStyles = Nothing

                For l_count = 1 To Me.grdExternalRecipients.Rows.Count - 1
                    l_checkResults = Me.grdExternalRecipients.GetCellCheck(l_count, 0)
                    WriteToLog("grdExternalRecipients.AfterEdit", "Row " & CStr(l_count) & ": " & l_checkResults, False)
                    If l_checkResults = CheckEnum.Checked Then
                        Me.grdExternalRecipients.SetCellStyle(l_count, 2, l_CustomStyles)
                    Else
                        Me.grdExternalRecipients.SetCellStyle(l_count, 2, m_CustomStyles)
                    End If
                Next

            Else

                ' Otherwise cmdYes stays enabled only if every data row is checked. For example,
                ' with three rows where row 2 is unchecked, the loop disables cmdYes at row 2 and
                ' stops.
                For l_count = 1 To Me.grdExternalRecipients.Rows.Count - 1
                    l_checkResults = Me.grdExternalRecipients.GetCellCheck(l_count, 0)
                    WriteToLog("grdExternalRecipients.AfterEdit", "Row " & CStr(l_count) & ": " & l_checkResults, False)
                    If l_checkResults <> CheckEnum.Checked Then
                        Me.cmdYes.Enabled = False
                        Exit For
                    End If
                Next

            End If

        End If

        Exit Sub

ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.grdExternalRecipients.AfterEdit")
        Exit Sub

    End Sub

    ''' <summary>
    ''' Cancels edits outside column 0, so Type and Value are read-only and only the checkbox can
    ''' change.
    ''' </summary>
    Private Sub grdExternalRecipients_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdExternalRecipients.BeforeEdit

        If e.Col <> 0 Then
            e.Cancel = True
        End If

    End Sub

    Private Sub grdExternalRecipients_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles grdExternalRecipients.ValidateEdit

        WriteToLog("grdExternalRecipients.ValidateEdit", "Validate Edit Event for Row: " & CStr(e.Row), False)

    End Sub

    ''' <summary>
    ''' Checks every row when acknowledgement is on, and enables cmdYes in all cases.
    ''' </summary>
    Private Sub cmdSelectAll_Click(sender As Object, e As EventArgs) Handles cmdSelectAll.Click

        On Error GoTo ErrHandler

        Dim l_count As Integer

        If m_checkboxesWanted = True Then

            For l_count = 1 To Me.grdExternalRecipients.Rows.Count - 1
                Me.grdExternalRecipients.SetCellCheck(l_count, 0, CheckEnum.Checked)
            Next

        End If

        Me.cmdYes.Enabled = True

        Exit Sub

ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.grdExternalRecipients.AfterEdit")
        Exit Sub


    End Sub

    ''' <summary>
    ''' Rebuilds UncheckedList and UncheckedAttachmentList from scratch on each call, discarding
    ''' earlier results. Only rows whose checkbox is Unchecked count: Recipient rows go to the first
    ''' list, Attachment rows to the second, and Keyword rows are ignored. When the checkbox column
    ''' is hidden, rows keep the False written by FillGrid, so every recipient and attachment is
    ''' reported.
    ''' </summary>
    Private Sub GetUnchecked()

        Dim l_count As Integer
        Dim l_DisplayGridCheckResults As String
        Dim l_RowValue As String
        Dim l_RowType As String

        ' A grid with no rows at all leaves both lists as they were, which may be Nothing.
        If Me.grdExternalRecipients.Rows.Count = 0 Then Exit Sub


        UncheckedList = New Collection(Of String)

        UncheckedAttachmentList = New Collection(Of String)

        For l_count = 1 To Me.grdExternalRecipients.Rows.Count - 1

            l_DisplayGridCheckResults = Me.grdExternalRecipients.GetCellCheck(l_count, 0)

            If l_DisplayGridCheckResults = CheckEnum.Unchecked Then

                l_RowType = Me.grdExternalRecipients.GetData(l_count, 1).ToString

                If l_RowType = "Recipient" Then

                    l_RowValue = Me.grdExternalRecipients.GetData(l_count, 2).ToString

                    UncheckedList.Add(l_RowValue)

                End If

                If l_RowType = "Attachment" Then

                    l_RowValue = Me.grdExternalRecipients.GetData(l_count, 2).ToString

                    UncheckedAttachmentList.Add(l_RowValue)

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Collects the unchecked rows on every close, whether a button or the window frame closed the
    ''' form, so the caller can read the lists afterwards.
    ''' </summary>
    Private Sub frmGridWarningPrompt_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        GetUnchecked()

    End Sub


#Region "Properties"

    Public Property TitleText() As String
        'Properties for the title of the form
        Get
            TitleText = m_titleText
        End Get
        Set(ByVal Value As String)
            m_titleText = Value
        End Set
    End Property

    Public Property PictureFilePath() As String
        Get
            PictureFilePath = m_pictureFilePath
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

    Public Property DisplayGridStyleWanted() As String
        Get
            Return m_displayGridStyleWanted
        End Get
        Set(ByVal Value As String)
            m_displayGridStyleWanted = Value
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

    Public Property MessageText() As String
        'Properties for the main message displayed in the form
        Get
            MessageText = m_messageText
        End Get
        Set(ByVal Value As String)
            m_messageText = Value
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

    ''' <summary>
    ''' Meaningful only after the form has closed, and replaced by a new collection on each close.
    ''' </summary>
    Public Property UncheckedList() As Collection(Of String)
        Get
            Return m_UncheckedList
        End Get
        Set(ByVal Value As Collection(Of String))
            m_UncheckedList = Value
        End Set
    End Property

    Public Property UncheckedAttachmentList() As Collection(Of String)
        Get
            Return m_UncheckedAttachmentList
        End Get
        Set(ByVal Value As Collection(Of String))
            m_UncheckedAttachmentList = Value
        End Set
    End Property

    Public Property LangStrings() As Collection
        'Property for the language strings used in the form
        Get
            LangStrings = m_langStrings
        End Get
        Set(ByVal Value As Collection)
            m_langStrings = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the MsgBoxResult as its integer value: 6 (Yes) only after cmdYes was clicked,
    ''' otherwise 7 (No), since Load starts it at No and cmdNo sets No.
    ''' </summary>
    Public ReadOnly Property Response() As Integer
        Get
            Response = CInt(m_response)
        End Get
    End Property

#End Region

End Class
