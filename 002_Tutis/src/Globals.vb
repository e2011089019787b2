Module Globals

    ''' <summary>The section that Tutis's log lines carry.</summary>
    Public Const m_section As String = "Tutis"

    ''' <summary>Appends the message to the log (see CLog) when logging is wanted or forceIt.</summary>
    Public Sub WriteToLog(ByVal functionName As String, ByVal msg As String, Optional ByVal forceIt As Boolean = False)
        Dim myLog As New ElnetoShared.CLog
        myLog.SaveMessage(m_section, functionName, msg, forceIt)
        myLog = Nothing
    End Sub

End Module
