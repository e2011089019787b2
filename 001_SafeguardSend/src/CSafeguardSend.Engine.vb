Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports ElnetoInterfaceEngine

Partial Public Class CSafeguardSend
    Implements IModuleAPI

    Private WithEvents m_olApp As Microsoft.Office.Interop.Outlook.Application

    ''' <summary>
    ''' Called by the engine once it has loaded the module: keeps the engine, opens the RDO session on
    ''' Outlook's, reads the current user, imports the settings and checks every send from then on.
    ''' </summary>
    Public Sub Startup(ByVal engine As IEngineAPI) Implements IModuleAPI.Startup
        m_engine = engine
        m_olApp = engine.olApp

        m_RDOSession = CreateObject("SSOutlook.SSRDOSession")
        m_RDOSession.MAPIOBJECT = m_olApp.Session.MAPIOBJECT
        m_currentUserName = m_RDOSession.CurrentUser.Name
        m_currentEmailAddress = m_RDOSession.CurrentUser.SMTPAddress
        WriteToLog("Startup", "Current user: " & m_currentUserName & " <" & m_currentEmailAddress & ">", False)

        EnsureResiliencyAddInDefaults()

        Dim networkLocation As String = GetSetting(YSUtil_GetAppTitle(), m_section, m_prefFetchSettingsNetworkLocation, "")
        If networkLocation <> "" Then
            FetchSettingsFromNetworkLocation(networkLocation)
        End If

        Dim publicFolder As String = GetSetting(YSUtil_GetAppTitle(), m_section, m_prefFetchSettingsExchangePublicFolder, "")
        If publicFolder <> "" Then
            FetchSettingsFromExchange(publicFolder)
        End If

        FormXMLWarningPrompt()
    End Sub

    ''' <summary>Called by the engine before it lets the module go: stops checking sends.</summary>
    Public Sub Shutdown() Implements IModuleAPI.Shutdown
        m_olApp = Nothing
        m_RDOSession = Nothing
        m_engine = Nothing
    End Sub

    ''' <summary>The user named by the volume licence, if one was read.</summary>
    Public ReadOnly Property User As String
        Get
            Return YSUtil_GetUserNameFromVolumeLicenses()
        End Get
    End Property

    Private Sub m_olApp_ItemSend(ByVal Item As Object, ByRef Cancel As Boolean) Handles m_olApp.ItemSend
        If Not AllowedToSend(Item) Then
            Cancel = True
        End If
    End Sub

End Class
