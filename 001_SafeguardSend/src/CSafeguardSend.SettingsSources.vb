' Reads Safeguard Send settings text from a local file, from an item in an Exchange public folder
' opened through a Redemption session, or from a file at a network path. The two fetch methods
' hand the text they find to ReadSettingsFromXML and return its result, logging each step through
' WriteToLog. Every method uses an On Error handler that shows a message box and exits, so a
' failure yields the default return value rather than an exception.
Imports System.Runtime.InteropServices.Marshal
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports Microsoft.Office.Interop.Outlook
Imports Redemption
Imports Elneto.HookLibrary
Imports ElnetoTimers
Imports C1.Win

Imports Gnostice.PDFOne
Imports Gnostice.PDFOneStudio
Imports System.Timers
Imports System.IO

Partial Public Class CSafeguardSend
    Implements IModuleAPI

    ' Exposes the access to the engine methods.

    Private Function LoadFromFile(myFilePath As String) As String

        ' On any read failure the user sees a message box and the function returns Nothing instead
        ' of text.
        On Error GoTo eh
        Dim loReader As IO.StreamReader

        loReader = New IO.StreamReader(myFilePath)
        LoadFromFile = loReader.ReadToEnd()
        loReader.Close()
        loReader.Dispose()
        loReader = Nothing
        Exit Function

eh:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.LoadFromFile")
        If loReader IsNot Nothing Then loReader.Dispose()
        Exit Function

    End Function

    Private Function FetchSettingsFromExchange(ByRef thePublicFolder As String) As Boolean

        On Error GoTo eh
        Dim olApp As Microsoft.Office.Interop.Outlook.Application
        Dim olNameSpace
        Dim oSession As Redemption.RDOSession
        Dim oFolder As Redemption.RDOFolder
        Dim oItem

        Dim bOK As Boolean = False

        olApp = m_engine.olApp
        olNameSpace = olApp.Session

        ' The session is created by COM ProgID and logged on with no arguments, so it uses
        ' whatever profile Logon picks by default.
        oSession = CreateObject("SSOutlook.SSRDOSession")
        oSession.Logon()

        WriteToLog("FetchSettingsFromExchange", "Logged on: " & oSession.LoggedOn, False)
        oFolder = oSession.GetFolderFromPath(thePublicFolder)

        WriteToLog("FetchSettingsFromExchange", "Fetching public folder from " & thePublicFolder, False)

        ' The settings item is looked up by its subject text; when no item is found, bOK stays
        ' False and only a log line is written.
        oItem = oFolder.Items("Safeguard Send Settings")
        If oItem IsNot Nothing Then
            ' The body format is read and logged only when the Outlook version string does not
            ' start with "9".
            If Left(olApp.Version, 1) = "9" Then
                WriteToLog("FetchSettingsFromExchange", "Found 'Safeguard Send Settings'")
            Else
                WriteToLog("FetchSettingsFromExchange", "Found 'Safeguard Send Settings'" & "; Format: " & oItem.BodyFormat.ToString)
            End If
            ' The item's body is treated as the settings XML, and the parse result becomes the
            ' function's result.
            bOK = ReadSettingsFromXML(oItem.Body)
            WriteToLog("FetchSettingsFromExchange", "Read settings successfully: " & bOK)

        Else
            WriteToLog("FetchSettingsFromExchange", "Failed to find 'Safeguard Send Settings'")
        End If

        oItem = Nothing
        oFolder = Nothing
        oSession = Nothing
        olNameSpace = Nothing
        olApp = Nothing

        Return bOK

' The function result is never assigned on this path, so any error returns False after the message
' box.
eh:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.FetchSettingsFromExchange")
        Exit Function

    End Function

    Private Function FetchSettingsFromNetworkLocation(theNetworkLocation As String) As Boolean

        On Error GoTo eh
        Dim reader As StreamReader
        Dim settingsXml As String

        Dim bOK As Boolean = False

        ' A missing file is only logged, with no message box, and the function returns False.
        If File.Exists(theNetworkLocation) Then
            WriteToLog("FetchSettingsFromNetworkLocation", "Fetching file from " & theNetworkLocation, False)

            ' Open the file to read from.
            reader = New StreamReader(theNetworkLocation)
            settingsXml = reader.ReadToEnd
            bOK = ReadSettingsFromXML(settingsXml)
            WriteToLog("FetchSettingsFromNetworkLocation", "Read settings successfully: " & bOK)
            reader.Close()
        Else
            WriteToLog("FetchSettingsFromNetworkLocation", "Could not find file at " & theNetworkLocation)
        End If

        Return bOK

' As in the Exchange fetch, an error returns False, and the handler closes the reader if it was
' opened.
eh:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.FetchSettingsFromNetworkLocation")
        If reader IsNot Nothing Then reader.Close()
        Exit Function

    End Function

End Class
