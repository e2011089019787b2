' Holds the add-in's shared names, a thread-safe cache of distribution-list records keyed by
' string, and a logging helper that files messages under one section name.
Option Strict Off
Option Explicit On

Module Globals

    Public Const m_friendlyName As String = "Safeguard Send"
	Public Const m_section As String = "SafeguardSend"
	Public m_DLCache As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Globals.DLCache)
	
	Structure DLCache
		Dim Members As List(Of String)
		Dim Name As String
		Dim SMTPAddress As String
	End Structure

    ''' <summary>
    ''' Each call creates a fresh logger and passes m_section, so all entries land in the same
    ''' section; forceIt is passed through unchanged.
    ''' </summary>
    Public Sub WriteToLog(ByVal functionName As String, ByVal msg As String, Optional ByVal forceIt As Boolean = False)
        Dim myLog As New ElnetoShared.CLog
        myLog.SaveMessage(m_section, functionName, msg, forceIt)
        myLog = Nothing
    End Sub
End Module
