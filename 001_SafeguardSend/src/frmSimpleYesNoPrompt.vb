''' <summary>
''' A Yes/No prompt form. The caller sets the title, message, button style and default button
''' through properties, shows the form, and reads Response after it closes. Load sets the response
''' to No first, so closing the window any way other than Yes counts as No. The button captions
''' change for OkCancel and RetryCancel, while OkOnly hides both buttons and shows cmdOkOnly
''' instead. The window size is saved to the SafeguardSend section when the form closes and restored
''' on the next Load.
''' </summary>
Friend Class frmSimpleYesNoPrompt
    Inherits System.Windows.Forms.Form
	
    Const m_section As String = "SafeguardSend"
    Const m_friendlyName As String = "Safeguard Send"
	
    Private m_titleText As String
    Private m_pictureFilePath As String
    Private m_messageText As String
    Private m_response As MsgBoxResult
    Private m_langStrings As Collection

    Private m_displayButtons As MsgBoxStyle
    Private m_displayButtonDefault As MsgBoxStyle

    Property TitleText() As String
        Get
            Return m_titleText
        End Get
        Set(ByVal Value As String)
            m_titleText = Value
        End Set
    End Property
    Property PictureFilePath() As String
        Get
            Return m_pictureFilePath
        End Get
        Set(ByVal Value As String)
            m_pictureFilePath = Value
        End Set
    End Property
    Property MessageText() As String
        Get
            Return m_messageText
        End Get
        Set(ByVal Value As String)
            m_messageText = Value
        End Set
    End Property
    Property DisplayButtons() As MsgBoxStyle
        Get
            Return m_displayButtons
        End Get
        Set(ByVal Value As MsgBoxStyle)
            m_displayButtons = Value
        End Set
    End Property
    Property DisplayButtonDefault() As MsgBoxStyle
        Get
            Return m_displayButtonDefault
        End Get
        Set(ByVal Value As MsgBoxStyle)
            m_displayButtonDefault = Value
        End Set
    End Property
    Property LangStrings() As Collection
        Get
            Return m_langStrings
        End Get
        Set(ByVal Value As Collection)
            m_langStrings = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the MsgBoxResult as its integer value: 6 for Yes and 7 for No.
    ''' </summary>
    ReadOnly Property Response() As Integer
        Get
            Response = CInt(m_response)
        End Get
    End Property


    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        m_response = MsgBoxResult.No
        Me.Close()
    End Sub

    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        m_response = MsgBoxResult.Yes
        Me.Close()
    End Sub

	Private Sub frmSimpleYesNoPrompt_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		
		' The size is kept under the same keys for every instance, so the last prompt closed sets
		' the size of the next one.
		SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle, m_section, "WindowSizeHeight", CStr(Me.Size.Height))
		SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle, m_section, "WindowSizeWidth", CStr(Me.Size.Width))
	End Sub
	
    Private Sub frmSimpleYesNoPrompt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        On Error GoTo ErrorHandler

        m_response = MsgBoxResult.No

        Dim iconObject As System.Drawing.Icon
        Dim windowHeight As Integer
        Dim windowWidth As Integer
        Dim windowSize As System.Drawing.Size

		ElnetoShared.CYSUtil.YSUtil_SetTheme(Me)
		ElnetoShared.CYSUtil.YSUtil_CenterForm(Me)

        SetControlsWithLocalStrings()

        ' A sizable border lets the user resize the window, and FormClosing stores that size.
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
		Me.Text = m_friendlyName
		If Me.m_titleText <> "" Then
			Me.Text = m_titleText
		End If

		If Me.m_pictureFilePath <> "" Then
            iconObject = Nothing
            If Not (iconObject Is Nothing) Then
                Me.Icon = iconObject
            End If
        End If

        txtConfirmationMessage.Text = m_messageText


        cmdOkOnly.Visible = False

		' Only the captions change here. Ok or Accept still sets Yes and Cancel still sets No, so
		' callers test Response against Yes and No for these styles too.
		If m_displayButtons = MsgBoxStyle.OkCancel Then
			cmdNo.Text = "&Cancel"
			cmdYes.Text = "&Ok"
		ElseIf m_displayButtons = MsgBoxStyle.OkOnly Then
			cmdOkOnly.Visible = True
			cmdNo.Visible = False
			cmdYes.Visible = False
		ElseIf m_displayButtons = MsgBoxStyle.RetryCancel Then
			cmdNo.Text = "&Cancel"
			cmdYes.Text = "&Accept"
        End If

        ' MessageText needs to be set before the form is shown. If it is Nothing, reading Length
        ' raises an error that jumps to the handler, which skips the size restore and
        ' default-button selection below.
        If Me.m_messageText.Length > 256 Then
            'if the msgString is longer than the licence agreement move the cntrol to the top as it looks much better
            txtConfirmationMessage.Left = lblConfirmationMessage1.Left
            txtConfirmationMessage.Top = lblConfirmationMessage1.Top
		End If

		windowHeight = GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle, m_section, "WindowSizeHeight", 0)
		windowWidth = GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle, m_section, "WindowSizeWidth", 0)
		' Both stored values must be positive. The default of 0 for a missing key leaves the
		' designer size, for example on first use.
		If windowHeight > 0 And windowWidth > 0 Then
			windowSize = New System.Drawing.Size(windowWidth, windowHeight)
			Me.Size = windowSize
		End If

		' OkOnly equals 0, which is also the value of an unset MsgBoxStyle field. So Yes gets
		' focus unless the caller sets DisplayButtonDefault to some other style, in which case No
		' does.
		If m_displayButtonDefault = MsgBoxStyle.OkOnly Then
			cmdYes.Select()
		Else
			cmdNo.Select()
		End If

        Me.TopLevel = True
        Me.Refresh()
        Me.Activate()
        Exit Sub

ErrorHandler:
		ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend" & "frmYesNoPrompt.Form_Load")
		
	End Sub
	
	
    Private Sub SetControlsWithLocalStrings()
    End Sub
End Class
