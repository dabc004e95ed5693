Module ModuleLectores
    ' La voz del sistema (SAPI.SpVoice), creada una sola vez.
    Dim Voz As Object

    ''' <summary>
    ''' Lee el texto con la voz del sistema sin esperar a que termine (1). Con Interrumpir, calla
    ''' antes lo que se estuviera leyendo (2).
    ''' </summary>
    Public Sub Leer(ByVal Texto As String, ByVal Interrumpir As Boolean)
        If Voz Is Nothing Then Voz = CreateObject("SAPI.SpVoice")
        Voz.Speak(Texto, IIf(Interrumpir, 1 + 2, 1))
    End Sub
End Module
