' Stand-in for the Windows speech voice (the COM class SAPI.SpVoice): instead of speaking, it
' prints each text on standard output, one line a call, marked as speech.
Imports System.Runtime.InteropServices

<ProgId("SAPI.SpVoice")>
Public Class SpVoice
    Public Function Speak(ByVal Text As String, Optional ByVal Flags As Integer = 0) As Integer
        Console.WriteLine("[voz] " & Text)
        Return 0
    End Function
End Class
