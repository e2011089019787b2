' Stand-in for the engine (ElnetoInterfaceEngine): the host program that loads the modules inside
' Outlook. It is outside code that can't be had here; this holds only what the modules use.

Namespace ElnetoInterfaceEngine

    ''' <summary>What the engine calls on a module: Startup once it has loaded it, Shutdown before it lets it go.</summary>
    Public Interface IModuleAPI

        Sub Startup(ByVal engine As IEngineAPI)

        Sub Shutdown()

    End Interface

End Namespace
