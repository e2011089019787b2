' Stand-in for the maker's licence check (outside code that can't be had here). It always refuses:
' no licence can be checked without the maker's licence server, no key is made, nothing passes it.
Imports XDMessaging

Namespace ElnetoRegistration

    Public Class frmSecurity

        Public Property AddInId As Integer

        ''' <summary>Whether the module may run: never, as no licence can be checked here.</summary>
        Public Function ModuleCanRun(ByVal engine As IXDBroadcaster, ByVal friendlyName As String, ByVal section As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
