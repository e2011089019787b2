' Shows a resizable modal prompt with a confirmation message above a list of external recipient
' addresses, and reports whether the user pressed Yes or No. Callers set MessageText, TitleText,
' CaptionText and ListOfExternalAddresses before calling Ask, because the Load handler reads them
' to fill the form. Ask shows the form as a dialog and returns the response recorded by the button
' handlers. The window size is written to settings on close and restored on the next load.
Imports ElnetoShared.CYSUtil

Public Class frmTextWarningPrompt
	Private Const m_section As String = "SafeguardSend"
	Private Const m_friendlyName As String = "Safeguard Send"

	''' <summary>
	''' Reset to No in Load, so closing the window without pressing a button makes Ask return No.
	''' </summary>
	Dim m_response As Microsoft.VisualBasic.MsgBoxResult
	''' <summary>
	''' Load compares this to one exact style combination to decide the button labels.
	''' </summary>
	Dim m_values As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.YesNo
	Private m_titleText As String
	Private m_messageText As String
	Private m_captionText As String
	Private m_listOfExternalAddresses As ObjectModel.Collection(Of String)

	Public Property MessageText() As String
		Get
			Return m_messageText
		End Get
		Set(Value As String)
			m_messageText = Value
		End Set
	End Property

	Public Property TitleText() As String
		Get
			Return m_titleText
		End Get
		Set(Value As String)
			m_titleText = Value
		End Set
	End Property

	Public Property CaptionText() As String
		Get
			Return m_captionText
		End Get
		Set(Value As String)
			m_captionText = Value
		End Set
	End Property
	Public Property ListOfExternalAddresses() As System.Collections.ObjectModel.Collection(Of String)
		Get
			Return m_listOfExternalAddresses
		End Get
		Set(Value As System.Collections.ObjectModel.Collection(Of String))
			m_listOfExternalAddresses = Value
		End Set
	End Property

	Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
		m_response = MsgBoxResult.No
		Me.Close()
	End Sub
	Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
		m_response = MsgBoxResult.Yes
		Me.Close()
	End Sub

	Public Function Ask(ByVal values As MsgBoxStyle, friendlyName As String, forceManualModal As Boolean, Optional useRTL As Boolean = False) As Microsoft.VisualBasic.MsgBoxResult
		On Error GoTo ErrorHandler

		Dim intsub As Integer
		' Load later replaces this window text with TitleText when TitleText is non-empty.
		Me.Text = friendlyName
		m_values = values

		Me.cmdNo.Select()

		Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
ShowDialogAgain: 
		Me.TopLevel = True
		Me.ShowDialog()

		Return m_response
ErrorHandler: 
		' Only the first error numbered 401 is retried: intsub becomes 1 and the dialog is shown
		' again. Any other error, or a second failure, shows a message box, and the function ends
		' without returning a response.
		If intsub = 0 And Err.Number = 401 Then
			Err.Clear()
			intsub = intsub + 1
			Resume ShowDialogAgain
		End If
		MsgBox("Error occurred.  Reason: " & Err.Description & " Error Number: {" & Err.Number & "}",, "SafeguardSend.Ask")
	End Function

	Private Sub frmTextWarningPrompt_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' Saved on every close, whether a button was pressed or the window was closed directly, so
		' the next Load can restore the size.
		SaveSetting(YSUtil_GetAppTitle(), m_section, "frmTextWarningPromptHeight", CStr(Size.Height))
		SaveSetting(YSUtil_GetAppTitle(), m_section, "frmTextWarningPromptWidth", CStr(Size.Width))
	End Sub

	Private Sub frmTextWarningPrompt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error GoTo ErrorHandler
		Dim Height As Integer, Width As Integer
		Dim savedSize As System.Drawing.Size
		Dim eachItem As Integer
		Dim myFont As Font

		Call YSUtil_SetTheme(Me)
		m_response = MsgBoxResult.No
		Call YSUtil_CenterForm(Me)

		If m_titleText <> "" Then
			Me.Text = m_titleText
		End If

		If m_captionText <> "" Then
			lstExternalRecipients.Caption = m_captionText
		End If

		lblConfirmationMessage.Text = m_messageText

		WriteToLog("frmSimpleYesNoPrompt.Load", "Values: " & m_values.ToString() & "; OkCancel: " & MsgBoxStyle.OkCancel.ToString, False)

		' handle possibility  of OkCancel
		If m_values = (MsgBoxStyle.OkCancel Or MsgBoxStyle.MsgBoxSetForeground) Then
			cmdNo.Text = "&Cancel"
			cmdYes.Text = "&Ok"
		End If

		' A missing setting reads as 0, and the size is applied only when both values are
		' positive, so the first run keeps the designer size.
		Height = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, "frmTextWarningPromptHeight", CStr(0)))
		Width = CInt(GetSetting(YSUtil_GetAppTitle(), m_section, "frmTextWarningPromptWidth", CStr(0)))
		If Height > 0 And Width > 0 Then
			savedSize = New System.Drawing.Size(Width, Height)
			Size = savedSize
		End If

		myFont = lstExternalRecipients.Font
		WriteToLog("frmTextWarningPrompt.Load", "Font.Height: " & myFont.Height, False)
		' Rows are two pixels taller than the font. For example, a font height of 15 gives
		' 17-pixel caption and item rows.
		lstExternalRecipients.CaptionHeight = myFont.Height + 2
		lstExternalRecipients.ItemHeight = myFont.Height + 2
		lstExternalRecipients.ClearItems()

		' An empty collection adds no rows.
		For eachItem = 0 To m_listOfExternalAddresses.Count - 1
			lstExternalRecipients.AddItem(m_listOfExternalAddresses(eachItem))
		Next eachItem
		lstExternalRecipients.FetchRowStyles = False

		' Focus goes to the No button, so a keypress that activates the focused button declines
		' rather than confirms.
		Me.cmdNo.Select()
		Me.TopLevel = True
		Me.Refresh()
		Me.Activate()
		Return
ErrorHandler: 
		Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSendfrmYesNoPrompt.Form_Load")
	End Sub

End Class
