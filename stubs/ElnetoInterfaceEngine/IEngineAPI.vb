' Stand-in for the engine (ElnetoInterfaceEngine): the host program that loads the modules inside
' Outlook. It is outside code that can't be had here; this holds only what the modules use.

Namespace ElnetoInterfaceEngine

    ''' <summary>What a module reads from the engine that started it.</summary>
    Public Interface IEngineAPI

        ''' <summary>The Outlook the engine runs in.</summary>
        ReadOnly Property olApp() As Microsoft.Office.Interop.Outlook.Application

    End Interface

End Namespace
