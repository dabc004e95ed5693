Public Class PruebaMenu
    <Fact>
    Public Sub Mejores_puntuaciones()
        If Aparte() Then Exit Sub
        Dim Menú = Formas.FRMMenuIni
        Menú.Show()
        Contesta(DialogResult.OK)
        Menú.Button4.PerformClick()
        Assert.Contains("[voz] Mejores puntuaciones:", Salida.ToString())
    End Sub
End Class
