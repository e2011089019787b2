' Stand-in for the engine (ElnetoInterfaceEngine): the host program that loads the modules inside
' Outlook. It is outside code that can't be had here; this holds only what the modules use.

Namespace ElnetoInterfaceEngine

    ''' <summary>The engine's MAPI helper. A module imports it, but none of its members is used.</summary>
    Public Class CElnetoMapiHandler
    End Class

End Namespace
