' The rules the menu's jobs rest on: the scores file and its encoding.
Public Class PruebaReglas
    <Fact>
    Public Sub Encriptar_vuelve_al_texto_con_la_clave_de_las_puntuaciones()
        Dim Texto = "Coronel Hudson:14320" & vbCrLf & "Mayor O'neal:12800"
        ' Encriptar encrypts with True and decrypts with False under the same key, so the round
        ' trip must rebuild the exact text, line break included.
        Dim Cifrado = Encriptar(Texto, "Merlín", True)
        Assert.NotEqual(Texto, Cifrado)
        Assert.Equal(Texto, Encriptar(Cifrado, "Merlín", False))
    End Sub

    <Fact>
    Public Sub Las_puntuaciones_guardadas_se_vuelven_a_cargar()
        If Aparte() Then Exit Sub
        For I As Integer = 0 To 5
            puntNombres(I) = "Cabo Núñez: " & I
            PuntPuntos(I) = 1000 - I
        Next
        GuardaPuntuaciones()
        ' Slot 3 is cleared after saving, so only a reload can restore it.
        puntNombres(3) = ""
        PuntPuntos(3) = 0
        ' The asserts below expect showing the menu form to reload the saved scores.
        Formas.FRMMenuIni.Show()
        Assert.Equal("Cabo Núñez: 3", puntNombres(3))
        ' Slot 3 was saved as 1000 - 3, giving 997.
        Assert.Equal(997L, PuntPuntos(3))
    End Sub
End Class
