' Shows a modal yes/no confirmation whose answer the caller gets back from Ask or reads later
' through Response. On load the form is themed and centred, all six validation checkboxes are
' disabled and cleared, No gets focus and Yes is disabled. Any checkbox state change runs
' VerifyChecks, which enables Yes. Each button stores its choice in m_response before closing the
' form, which ends the ShowDialog call inside Ask.
Option Strict Off
Option Explicit On

Imports ElnetoShared.CLog
Imports ElnetoShared
Friend Class frmYesNoPrompt
	Inherits System.Windows.Forms.Form


    Private Declare Function SetActiveWindow Lib "user32" (ByVal hWnd As Integer) As Integer

	Private Const m_section As String = "SafeguardSend"
	Private Const m_friendlyName As String = "Safeguard Send"
	
	' Declare Data
	Private m_response As MsgBoxResult
	Private m_langStrings As Collection
	
	Public Property LangStrings() As Collection
		Get
			LangStrings = m_langStrings
		End Get
		Set (ByVal Value As Collection)
			m_langStrings = Value
		End Set
	End Property
	
	''' <summary>
	''' Exposes the stored MsgBoxResult as its integer value, for example 6 for Yes or 7 for No; if
	''' the form closes without either button, it stays at the default 0.
	''' </summary>
	Public ReadOnly Property Response() As Integer
		Get
			Response = m_response
		End Get
	End Property
	
	' CheckStateChanged, much different from click
	
	Private Sub chkValidateOutsideDomains_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkValidateOutsideDomains.CheckStateChanged
		VerifyChecks()
	End Sub
	
	Private Sub chkValidateEmailAddressesDomains_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkValidateEmailAddressesDomains.CheckStateChanged
		VerifyChecks()
	End Sub
	
	Private Sub chkValidateKeywords_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkValidateKeywords.CheckStateChanged
		VerifyChecks()
	End Sub
	
	Private Sub chkValidateNumberOfRecipients_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkValidateNumberOfRecipients.CheckStateChanged
		VerifyChecks()
	End Sub
	
	Private Sub chkValidateBlankSubject_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkValidateBlankSubject.CheckStateChanged
		VerifyChecks()
	End Sub
	
	Private Sub chkValidateAnySend_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkValidateAnySend.CheckStateChanged
		VerifyChecks()
	End Sub
	
	Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
		' The choice must be stored before Close, because Ask reads m_response as soon as
		' ShowDialog returns.
		m_response = MsgBoxResult.No
		Close()
	End Sub
	
	Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
		m_response = MsgBoxResult.Yes
		Close()
	End Sub
	
	''' <summary>
	''' Only friendlyName is used here; ShowDialog blocks until a button closes the form, and
	''' m_response is then returned.
	''' </summary>
	Public Function Ask(ByRef values As MsgBoxStyle, ByRef friendlyName As String, ByRef forceManualModal As Boolean) As MsgBoxResult
		On Error GoTo Err_Ask
		Dim retryCount As Integer
		
		' Set the title
		Me.Text = friendlyName
		
		' Show as modal
		Me.TopLevel = True
		
		Me.ShowDialog()
		Ask = m_response
		Exit Function
		
Err_Ask: 
		' Only the first error numbered 401 is cleared and retried, with Resume re-running the
		' failing statement; a repeat or any other error falls through to the message box, and Ask
		' then returns its default 0.
		If (retryCount = 0) And (Err.Number = 401) Then
			Err.Clear()
			retryCount = retryCount + 1
			Resume 
		End If
		MsgBox("Error occurred.  Reason: " & Err.Description & " Error Number: {" & CStr(Err.Number) & "}", MsgBoxStyle.OkOnly, "SafeguardSend.Ask")
		
    End Function

	Private Function VerifyChecks() As Boolean
		VerifyChecks = True
		If VerifyChecks Then cmdYes.Enabled = True
	End Function

    Private Sub frmYesNoPrompt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo Err_Load
        CYSUtil.YSUtil_SetTheme(Me)
        CYSUtil.YSUtil_CenterForm(Me)
        ' Set the language dependent controls
        SetControlsWithLocalStrings()
        chkValidateOutsideDomains.Enabled = False
        chkValidateEmailAddressesDomains.Enabled = False
        chkValidateKeywords.Enabled = False
        chkValidateNumberOfRecipients.Enabled = False
        chkValidateBlankSubject.Enabled = False
        chkValidateAnySend.Enabled = False
        chkValidateOutsideDomains.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkValidateEmailAddressesDomains.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkValidateKeywords.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkValidateNumberOfRecipients.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkValidateBlankSubject.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkValidateAnySend.CheckState = System.Windows.Forms.CheckState.Unchecked
        ' Giving No the focus makes it the button that Enter presses until the user moves focus
        ' elsewhere.
        cmdNo.Select()
        ' Yes is disabled after the checkboxes are cleared, so any VerifyChecks call triggered by
        ' clearing them cannot leave Yes enabled.
        cmdYes.Enabled = False
        Exit Sub
Err_Load:
        ' The caption joins m_section with the form and handler name, which marks where the error
        ' came from.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, m_section & ".frmYesNoPrompt.Form_Load")
    End Sub

    Private Sub SetControlsWithLocalStrings()
    End Sub
End Class
