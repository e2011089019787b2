' Stand-in for an add-in's installer (the maker's installers can't be had here), held by the upgrade
' server's stand-in. It installs nothing: it writes a line to StandInSetup.log beside itself saying
' that it was started, and ends.
Imports System.IO

Module Program

    Sub Main(ByVal args As String())
        Dim exePath As String = Reflection.Assembly.GetExecutingAssembly().Location
        Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & exePath & " started (stand-in installer: nothing is installed)"
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(exePath), "StandInSetup.log"), line & Environment.NewLine)
    End Sub

End Module
