' Registers a caller-named event source in the local machine's Application log, then writes
' entries under it with a "Safeguard Send: " prefix. Initialize must run before WriteEntry,
' because Initialize sets the source name that WriteEntry uses for every entry.
Imports ElnetoShared

Namespace SafeguardSendShared
Public Class CEventLog
    Private m_eventSourceCreationData As System.Diagnostics.EventSourceCreationData
    Private m_source As String
    Private Const m_log As String = "Application"
    Private m_machine As String = My.Computer.Name

    Public Function Initialize(ByVal source As String) As Boolean

        On Error GoTo Err_Initialize

        Dim lineNum As Integer = 2

        ' Entries are written under the caller's source name in the Application log.
        m_source = source

        If Not EventLog.SourceExists(m_source, m_machine) Then
            m_eventSourceCreationData = New EventSourceCreationData(m_source, m_log)
            EventLog.CreateEventSource(m_eventSourceCreationData)
        End If

        Return True

Err_Initialize:
        ' The function result is never set on this path, so a failure shows a message box and
        ' returns False.
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, , "SafeguardSend.CEventLog.Initialize")
        Exit Function

    End Function

    Public Function WriteEntry(ByVal message As String, Optional ByVal eventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal eventId As Integer = 1000, Optional ByVal category As Short = 0) As Boolean

        ' Each call opens a new log object and disposes it after writing, so no handle is kept
        ' between writes.
        Dim Log = New EventLog(m_log, m_machine, m_source)

        Log.WriteEntry("Safeguard Send: " & message, eventType, eventId, category)
        Log.Dispose()

        Return True

    End Function

End Class
End Namespace
