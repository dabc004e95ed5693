' The jobs of the start menu (FRMMenuIni), run as the player runs them.
Public Class PruebaMenu
    ''' <summary>
    ''' Base directory of the run. Puntuaciones.dat, ElProyecto.ini and PartidasGuardadas are looked
    ''' for here.
    ''' </summary>
    Private Shared ReadOnly Carpeta As String = AppDomain.CurrentDomain.BaseDirectory

    Private Shared Function Menú() As El_proyecto.FRMMenuIni
        Dim M = Formas.FRMMenuIni
        ' Shows the start menu and pumps messages once, so its startup handlers run before the
        ' test goes on.
        M.Show()
        Application.DoEvents()
        Return M
    End Function

    <Fact>
    Public Sub El_primer_arranque_escribe_las_puntuaciones_y_pone_la_introducción_una_vez()
        If Aparte() Then Exit Sub
        ' With no scores file, this start counts as the first.
        File.Delete(Path.Combine(Carpeta, "Puntuaciones.dat"))
        ' Set to Normal before showing, so the layout checks below measure a window that is
        ' neither minimized nor maximized.
        Formas.FRMMenuIni.WindowState = FormWindowState.Normal
        Dim M = Menú()
        ' Button1 is waited for together with intro03, the last part of the introduction played on
        ' this start.
        Espera(Function() Salida.ToString().Contains("intro03.mp3") And M.Button1.Enabled)
        Assert.True(File.Exists(Path.Combine(Carpeta, "Puntuaciones.dat")))
        Assert.Contains("[sonido] Música\01.mp3 (en bucle)", Salida.ToString())
        ' Left * 2 + Width is twice a control's horizontal centre. A spread of at most 2 therefore
        ' means every control is centred within one pixel.
        Dim Centros = M.Controls.Cast(Of Control).Select(Function(C) C.Left * 2 + C.Width)
        Assert.InRange(Centros.Max() - Centros.Min(), 0, 2)
        Assert.True(M.Button1.Top < M.Button2.Top And M.Button6.Top < M.Button7.Top)
        Assert.True(M.Button7.Bottom <= M.ClientSize.Height, "Salir queda fuera de la ventana.")
        M.Close()

        ' The second start reads the file back and skips the introduction.
        puntNombres(0) = ""
        ' puntNombres(0) was blanked, so reading "Coronel Hudson" back proves the file is read. A
        ' single intro01 line over both starts shows the second start skipped the introduction.
        M = Menú()
        Espera(Function() M.Button1.Enabled)
        Application.DoEvents()
        Assert.Equal("Coronel Hudson", puntNombres(0))
        Assert.Equal(14320L, PuntPuntos(0))
        Assert.Single(Salida.ToString().Split(vbLf).Where(Function(L) L.Contains("intro01")))
    End Sub

    <Fact>
    Public Sub Nueva_partida_pide_el_nombre_y_abre_el_complejo()
        If Aparte() Then Exit Sub
        ' ElProyecto.ini holds the last player name, which is offered as the default.
        File.WriteAllText(Path.Combine(Carpeta, "ElProyecto.ini"), "López")
        Dim M = Menú()
        Dim Propuesto As String = Nothing
        ' Any form with a TextBox is taken as the name prompt. The handler records the proposed
        ' text, empties it and accepts with OK. With an empty name no game starts.
        Responde(Function(F)
                     Dim Caja = Controles(F).OfType(Of TextBox).FirstOrDefault()
                     If Caja Is Nothing Then Return False
                     Propuesto = Caja.Text
                     Caja.Text = ""
                     F.DialogResult = DialogResult.OK
                     Return True
                 End Function)
        M.Button1.PerformClick()
        Assert.Equal("López", Propuesto)
        Assert.False(Formas.FRMComplejo.Visible)

        ' Values a new game must reset.
        Perfil_Rango = 7 : Perfil_salud = 3 : Perfil_Créditos = 900
        Escribe("Pérez")
        Contesta(DialogResult.Yes)
        M.Button1.PerformClick()
        Assert.Equal("Pérez", File.ReadAllText(Path.Combine(Carpeta, "ElProyecto.ini")))
        Assert.Equal("Pérez", Perfil_Nombre)
        Assert.Equal(0, Perfil_Rango)
        Assert.Equal(100, Perfil_salud)
        Assert.Equal(0, Perfil_Créditos)
        ' A fresh profile: rank 0, full health, no credits, only mission 00 pending, and the
        ' Pistola bolter (index 2) loaded with 10 rounds.
        Assert.Equal("00|", Perfil_MisionesPendientes)
        Assert.Equal(10, Perfil_Armas(0, 2))
        Assert.True(Formas.FRMComplejo.Visible)
        Assert.True(M.IsDisposed)
    End Sub

    <Fact>
    Public Sub Un_nombre_no_confirmado_vuelve_al_menú()
        If Aparte() Then Exit Sub
        Dim M = Menú()
        Escribe("Pérez")
        ' Answering No to the name confirmation leaves the menu open and starts nothing.
        Contesta(DialogResult.No)
        M.Button1.PerformClick()
        Assert.False(M.IsDisposed)
        Assert.False(Formas.FRMComplejo.Visible)
    End Sub

    <Fact>
    Public Sub Una_partida_guardada_se_carga_en_el_perfil()
        If Aparte() Then Exit Sub
        Dim Fichero = Path.Combine(Carpeta, "PartidasGuardadas", "prueba.sav")
        Directory.CreateDirectory(Path.GetDirectoryName(Fichero))
        ' Two fields per weapon: B rounds, and an owned flag of 1 for the first three and -1 for
        ' the rest.
        Dim Armas = String.Join("#", Enumerable.Range(0, 10).Select(Function(B) B & "#" & If(B < 3, 1, -1)))
        ' The file has 13 profile fields, 20 weapon fields, 10 clip counts (3 for index 2), a
        ' difficulty of 1.5, then the inventory and the store. Store items are split by '|' and
        ' object fields by backslash, with the id first (7, -33, 0) and Valor last.
        File.WriteAllText(Fichero, "1500#12#80#110#07|08|#Gómez#1#9#2#4000#4#1#90#" & Armas & "#0#0#3#0#0#0#0#0#0#0#1.5#7\Casco espacial\1\0\False\True\False\1400#-33\Botiquín \1\15\False\True\False\500|0\reloj atómico\1\0\False\True\False\3200")
        Dim M = Menú()
        Elige(Fichero)
        Contesta(DialogResult.OK)
        ' Button2 loads the chosen file into the profile and opens the hub.
        M.Button2.PerformClick()
        Assert.Equal("Gómez", Perfil_Nombre)
        Assert.Equal(1500, Perfil_Créditos)
        Assert.Equal(4, Perfil_Rango)
        Assert.Equal("07|08|", Perfil_MisionesPendientes)
        Assert.Equal(90, Perfil_salud)
        Assert.Equal(2, Perfil_Armas(0, 2))
        Assert.Equal(3, Perfil_Cargadores(2))
        Assert.Equal(1.5F, Dificultad)
        Assert.Equal("Casco espacial", Inventario.Single().Nombre)
        Assert.Equal({"Botiquín ", "reloj atómico"}, Almacén.Select(Function(O) O.Nombre))
        Assert.Contains("[sonido] Mensajes\MsgPc.wav", Salida.ToString())
        Assert.True(Formas.FRMComplejo.Visible)
    End Sub

    <Fact>
    Public Sub La_dificultad_cambia_en_ciclo_y_llega_a_la_partida()
        If Aparte() Then Exit Sub
        Dim M = Menú()
        M.Button3.PerformClick()
        Assert.Equal("Dificultad: intermedia", M.Button3.Text)
        M.Button3.PerformClick()
        Assert.Equal("Dificultad: difícil", M.Button3.Text)
        Assert.Contains("[sonido] Mensajes\MsgI33.wav", Salida.ToString())
        Escribe("Pérez")
        Contesta(DialogResult.Yes)
        M.Button1.PerformClick()
        ' "difícil" starts the game with a difficulty of 3.0.
        Assert.Equal(3.0F, Dificultad)
        Formas.FRMComplejo.Close()
        ' The earlier menu was disposed when the game started, so the menu is fetched again from
        ' Formas.
        M = Formas.FRMMenuIni
        ' This menu's first click gives "intermedia" again, and two more clicks reach "fácil". The
        ' cycle is fácil, intermedia, difícil and back to fácil.
        M.Button3.PerformClick()
        Assert.Equal("Dificultad: intermedia", M.Button3.Text)
        M.Button3.PerformClick()
        M.Button3.PerformClick()
        Assert.Equal("Dificultad: fácil", M.Button3.Text)
    End Sub

    <Fact>
    Public Sub Las_mejores_puntuaciones_se_leen_y_se_muestran()
        If Aparte() Then Exit Sub
        ' With the file deleted, the menu writes the default table, which is then listed.
        File.Delete(Path.Combine(Carpeta, "Puntuaciones.dat"))
        Dim M = Menú()
        Contesta(DialogResult.OK)
        M.Button4.PerformClick()
        ' Six entries, indices 0 to 5, are each spoken as "name: points puntos".
        For I As Integer = 0 To 5
            Assert.Contains(puntNombres(I) & ": " & PuntPuntos(I) & " puntos", Salida.ToString())
        Next
        Assert.Contains("Sargento primero López: 6700 puntos", Salida.ToString())
    End Sub

    <Fact>
    Public Sub Aprender_sonidos_recorre_la_lista_y_toca_cada_fichero()
        If Aparte() Then Exit Sub
        Dim M = Menú()
        ' Keys.Enter and Keys.Return are the same value, so the last press is another Enter. Enter
        ' and Space both play the selected sound with its description. The "Salir" entry closes
        ' the form.
        Responde(Function(F)
                     If Not TypeOf F Is El_proyecto.FrmSonidos Then Return False
                     Tecla(F, Keys.Down)
                     Tecla(F, Keys.Enter)
                     Tecla(F, Keys.Up)
                     Tecla(F, Keys.Up)
                     Tecla(F, Keys.Space)
                     Tecla(F, Keys.Down)
                     Tecla(F, Keys.Return)
                     Return True
                 End Function)
        M.Button5.PerformClick()
        Dim Texto = Salida.ToString()
        Assert.Contains("[voz] Alarma que indica que has sido detectado", Texto)
        Assert.Contains("[sonido] Sonidos\Alarma.wav", Texto)
        Assert.Contains("[voz] Puerta", Texto)
        Assert.Contains("[sonido] Sonidos\Puerta.wav", Texto)
        Assert.Contains("[voz] Salir", Texto)
        Assert.False(Formas.FrmSonidos.Visible)

        ' Escape also closes the sound list.
        Responde(Function(F)
                     If Not TypeOf F Is El_proyecto.FrmSonidos Then Return False
                     Tecla(F, Keys.Escape)
                     Return True
                 End Function)
        M.Button5.PerformClick()
    End Sub

    <Fact>
    Public Sub La_introducción_suena_entera_o_se_corta_con_una_tecla()
        If Aparte() Then Exit Sub
        Dim M = Menú()
        Espera(Function() M.Button1.Enabled)
        M.Button6.PerformClick()
        Assert.Contains("intro03.mp3", Salida.ToString())
        Salida.GetStringBuilder().Clear()
        ' The handler fires once intro01 has been played and sends Escape, so intro02 never
        ' starts.
        Responde(Function(F)
                     If Not Salida.ToString().Contains("intro01") Then Return False
                     Tecla(F, Keys.Escape)
                     Return True
                 End Function)
        M.Button6.PerformClick()
        Assert.DoesNotContain("intro02", Salida.ToString())
        ' Once the introduction is cut short, the menu buttons are enabled again.
        Assert.True(M.Button1.Enabled And M.Button5.Enabled)
    End Sub

    <Fact>
    Public Sub Cada_botón_suena_al_recibir_el_foco_y_salir_cierra()
        If Aparte() Then Exit Sub
        Dim M = Menú()
        Espera(Function() M.Button1.Enabled)
        ' Each button plays its own sound when focused: Button3 plays Msgi31.wav and Button4 plays
        ' Msgi4.wav.
        M.Button3.Focus()
        M.Button4.Focus()
        Application.DoEvents()
        Assert.Contains("[sonido] Mensajes\Msgi31.wav", Salida.ToString())
        Assert.Contains("[sonido] Mensajes\Msgi4.wav", Salida.ToString())
        M.Button7.PerformClick()
        Assert.True(M.IsDisposed)
    End Sub
End Class
