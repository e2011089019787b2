''' <summary>
''' Shows a wait dialog that checks a stored OCRProgress setting every half second until it reads
''' 100 or a set number of seconds has passed. Load themes the form, records the start time and
''' reads WaitTimeInSeconds (20 when unset) from the SafeguardSend section under the app title. It
''' then starts the timer, and each Tick reads the progress, moves the bar and checks the elapsed
''' time. Both ways out set DialogResult to OK, so a caller gets the same result whether the work
''' finished or the wait timed out.
''' </summary>
Public Class frmPleaseWait

	Private m_section As String = "SafeguardSend"

	Private WithEvents m_timer As Windows.Forms.Timer
	Private m_waitTimeInSeconds As Integer
	Private m_startTime As DateTime
	Private m_waitOnFile As String = ""

	Property WaitOnFile() As String
		Get
			Return m_waitOnFile
		End Get
		Set(ByVal Value As String)
			m_waitOnFile = Value
		End Set
	End Property

	Private Sub frmPleaseWait_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		ElnetoShared.CYSUtil.YSUtil_SetTheme(Me)

		m_startTime = DateTime.Now
		m_waitTimeInSeconds = GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle, m_section, "WaitTimeInSeconds", 20)
		WriteToLog("frmPleaseWait.Load", "Starting wait for file " & m_waitOnFile)

		' WaitOnFile must be set before the form loads to reach the label and the log entry above.
		If WaitOnFile <> "" Then
			lblScanning.Text = "Scanning " & m_waitOnFile
		End If

		m_timer = New Windows.Forms.Timer
		m_timer.Interval = 500
		m_timer.Start()

	End Sub

	Private Sub m_timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_timer.Tick

		On Error GoTo ErrorHandler

		' -1 means no progress has been stored, and text that is no number reads as 0. Only exactly
		' 100 ends the wait early. Values 1 to 99 move the bar, which stays in its default 0 to 100
		' range; values above 100 leave it as it is.
		Dim progress As Integer = Val(GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle, m_section, "OCRProgress", -1))
		If progress = 100 Then
			m_timer.Stop()
			WriteToLog("WaitForFile", "Progress on exit: " & progress)
			Me.DialogResult = DialogResult.OK
			Me.Close()
		Else
			If progress > 0 And progress < 100 Then
				ProgressBar1.Value = progress
				Me.Refresh()
			End If

			Dim nowTime As DateTime = Date.Now
			Dim span As TimeSpan = nowTime.Subtract(m_startTime)
			' Elapsed time counts from Load, not from the first tick. With the default of 20, no
			' tick at or before 20 seconds ends the wait, so it closes on the first tick after
			' that, roughly the 41st.
			If span.TotalSeconds > m_waitTimeInSeconds Then
				m_timer.Stop()
				WriteToLog("WaitForFile", "Progress timed-out on exit: " & progress)
				Me.DialogResult = DialogResult.OK
				Me.Close()
			End If

			' If anything has changed the interval, this puts polling back to 500 ms.
			If m_timer.Interval <> 500 Then
				m_timer.Stop()
				m_timer.Interval = 500
				m_timer.Start()
			End If
		End If

		Exit Sub

ErrorHandler:
		ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".frmPleaseWait.Timer.Tick")

	End Sub

	''' <summary>
	''' A new CLog is made for each message, so nothing is held between calls.
	''' </summary>
	Private Sub WriteToLog(ByRef moduleName As String, ByRef message As String)
		'Create instance of the class CLog  
		Dim logger As New ElnetoShared.CLog
		logger.SaveMessage(m_section, moduleName, message, False)
		logger = Nothing
	End Sub

End Class
