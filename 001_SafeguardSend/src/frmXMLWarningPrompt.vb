' Shows a modal warning prompt whose body is a rich editor filled from an XML file and whose two
' main buttons are relabelled to match a message box style, then reports which button closed it.
' Ask stores the style and shows the form as a dialog. Load reads that style to set the buttons,
' may swap the Yes and No positions, and loads the editor. The Yes and No click handlers write the
' shared response field that Ask returns.
Option Strict Off
Option Explicit On

Public Class frmXMLWarningPrompt


#Region "Member Variables"

    ''' <summary>
    ''' Registry section passed to GetSetting, under the application title, when the button-swap
    ''' option is read.
    ''' </summary>
    Private Const m_section As String = "SafeguardSend"
    Private Const m_friendlyName As String = "Safeguard Send"

    Private m_messageText As String

    Private m_displayButtons As MsgBoxStyle
    Private m_displayButtonDefault As MsgBoxStyle

    ''' <summary>
    ''' Starts as No in both Ask and Load, so closing the form without clicking Yes or No still
    ''' yields No.
    ''' </summary>
    Private m_response As MsgBoxResult

    'Stores the form's data language strings
    Private m_langStrings As Collection

#End Region


#Region "External API Calls"

    Private Declare Function SetActiveWindow Lib "user32" (ByVal hWnd As Integer) As Integer

#End Region


    Public Property MessageText() As String
        Get
            MessageText = m_messageText
        End Get
        Set(ByVal Value As String)
            m_messageText = Value
        End Set
    End Property

    Public Property LangStrings() As Collection
        Get
            LangStrings = m_langStrings
        End Get
        Set(ByVal Value As Collection)
            m_langStrings = Value
        End Set
    End Property

    Public Property DisplayButtons() As MsgBoxStyle
        Get
            DisplayButtons = m_displayButtons
        End Get
        Set(ByVal Value As MsgBoxStyle)
            m_displayButtons = Value
        End Set
    End Property

    Public Property DisplayButtonDefault() As MsgBoxStyle
        Get
            DisplayButtonDefault = m_displayButtonDefault
        End Get
        Set(ByVal Value As MsgBoxStyle)
            m_displayButtonDefault = Value
        End Set
    End Property

    Public ReadOnly Property Response() As Integer
        Get
            Response = m_response
        End Get
    End Property


    ''' <summary>
    ''' On Error Resume Next lets Close run even if disposing the editor fails.
    ''' </summary>
    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        On Error Resume Next
        m_response = MsgBoxResult.No
        C1Editor1.Dispose()
        Me.Close()
    End Sub


    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        On Error Resume Next
        m_response = MsgBoxResult.Yes
        Me.Close()
    End Sub


    ''' <summary>
    ''' Must set the style before ShowDialog, because Load reads m_displayButtons while the dialog
    ''' opens.
    ''' </summary>
    Public Function Ask(ByVal values As MsgBoxStyle, ByVal friendlyName As String, ByVal forceManualModal As Boolean) As MsgBoxResult
        On Error GoTo UI_ErrorHandler
        m_response = MsgBoxResult.No
        ' The buttons Load shows follow the style asked for.
        m_displayButtons = values

        Me.Text = friendlyName
        Me.TopLevel = True
        Me.ShowDialog()
        Ask = m_response
        Exit Function

' Ask is never assigned on this path, so the caller gets 0, which is neither Yes nor No.
UI_ErrorHandler:
        Dim sMessage As String
        sMessage = "Error occurred.  Reason: " & Err.Description & " Error Number: {" & Err.Number & "}"
        ElnetoShared.CYSUtil.YSUtil_MsgBox(sMessage, MsgBoxStyle.OkOnly, "SafeguardSendfrmXMLWarningPrompt.Ask")
    End Function


    Private Sub frmXMLWarningPrompt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo UI_ErrorHandler
        m_response = MsgBoxResult.No

        ElnetoShared.CYSUtil.YSUtil_SetTheme(Me)

        SetControlsWithLocalStrings()

        cmdOkOnly.Visible = False
        ' Only the captions change here. cmdNo still reports No and cmdYes still reports Yes,
        ' whether they read Cancel/Ok or Update/Continue.
        If (m_displayButtons = MsgBoxStyle.OkCancel) Then
            cmdOkOnly.Visible = False
            cmdNo.Text = "&Cancel"
            cmdYes.Text = "&Ok"
        ElseIf (m_displayButtons = MsgBoxStyle.OkOnly) Then
            cmdOkOnly.Visible = True
            cmdNo.Visible = False
            cmdYes.Visible = False
        ElseIf (m_displayButtons = MsgBoxStyle.RetryCancel) Then
            cmdOkOnly.Visible = False
            cmdNo.Text = "&Update"
            cmdYes.Text = "&Continue"
        Else
            cmdOkOnly.Visible = False
            cmdNo.UseMnemonic = True
            cmdNo.Text = "&No"
            cmdYes.UseMnemonic = True
            cmdYes.Text = "&Yes"
        End If

        ' Gives initial focus to the No-side button, so pressing Enter picks the cautious choice
        ' rather than Yes.
        cmdNo.Select()

        ' The stored text must convert with CBool. Text that cannot be converted raises an error,
        ' which jumps to the handler and skips loading the editor.
        If CBool(GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), m_section, "ButtonRandomPlacementsWanted", "False")) Then
            Dim boolSwitch As Boolean = False
            Dim oRand As New Random(Now().Millisecond)
            ' Next(1, 10) returns 1 through 9, and values 1 to 4 swap. For example, 3 swaps the
            ' buttons and 7 leaves them in place, which gives a swap chance of 4 in 9.
            Dim randomValue As Integer = oRand.Next(1, 10)
            oRand = Nothing
            WriteToLog("frmXMLWarningPromptHTML.Load", "Swapping button randomizer: " & randomValue, False)
            If randomValue < 5 Then
                boolSwitch = True
            End If
            If boolSwitch = True Then
                WriteToLog("frmXMLWarningPromptHTML.Load", "Swapping button locations", False)
                Dim yesLocation As Point = cmdNo.Location
                cmdNo.Location = cmdYes.Location
                cmdYes.Location = yesLocation
            End If
        End If

        ' The file name is joined with no separator, so the folder string must already end in one.
        Dim sXMLFilePath As String = ElnetoShared.CYSUtil.YSUtil_GetAppDataFolder(False) & "EditorContents.xml"

        C1Editor1.AcceptsTab = False

        C1Editor1.LoadXml(sXMLFilePath)

        Me.TopLevel = True
        Me.Refresh()
        Me.Activate()


        Exit Sub

UI_ErrorHandler:
        Dim sMessage As String
        sMessage = "Error occurred.  Reason: " & Err.Description
        ElnetoShared.CYSUtil.YSUtil_MsgBox(sMessage, MsgBoxResult.Ok, "SafeguardSendfrmHTMLWarningPrompt.Form_Load")

    End Sub

    Private Sub SetControlsWithLocalStrings()


    End Sub

    ''' <summary>
    ''' Marks every key pressed in the editor as handled.
    ''' </summary>
    Private Sub C1Editor1_KeyDown(sender As Object, e As KeyEventArgs) Handles C1Editor1.KeyDown
        e.Handled = True
    End Sub
End Class
