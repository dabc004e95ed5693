' A mission: started from the hub's list, played in Form1, closed by the report.
Public Class PruebaMision
    ''' <summary>
    ''' The three tables run in parallel. Direction D is the arrow Flechas(D), which steps by
    ''' (DX(D), DY(D)): Left (-1, 0), Right (1, 0), Up (0, -1), Down (0, 1).
    ''' </summary>
    Private Shared ReadOnly Flechas As Keys() = {Keys.Left, Keys.Right, Keys.Up, Keys.Down}
    Private Shared ReadOnly DX As Integer() = {-1, 1, 0, 0}
    Private Shared ReadOnly DY As Integer() = {0, 0, -1, 1}

    ''' <summary>Puts the player on a free cell beside (PX, PY) and returns the arrow that faces it, or Keys.None.</summary>
    Private Shared Function Junto(ByVal F As El_proyecto.Form1, ByVal PX As Integer, ByVal PY As Integer) As Keys
        For D As Integer = 0 To 3
            ' The player goes on the cell opposite the step, (PX - DX, PY - DY), so arrow D points
            ' at the target; D = 0 (Left) puts the player at PX + 1. And evaluates both sides, so
            ' Math.Max keeps the Mapa index from falling below 0.
            If Not F.Ocupado(PX - DX(D), PY - DY(D), -1) And Mapa(Math.Max(0, PX - DX(D)), Math.Max(0, PY - DY(D))) = 0 Then
                ' The player is placed by setting F.X and F.Y directly, without a key press.
                F.X = PX - DX(D) : F.Y = PY - DY(D)
                Return Flechas(D)
            End If
        Next
        Return Keys.None
    End Function

    ''' <summary>The first active, armed enemy that has a free cell beside it; the player stands there facing it.</summary>
    Private Shared Function FrenteAUnEnemigo(ByVal F As El_proyecto.Form1) As Integer
        For I As Integer = 0 To UBound(MatEnemigos)
            ' Araknobots are skipped, as are inactive enemies and those with TArma 0.
            If MatEnemigos(I).Activo And MatEnemigos(I).TArma > 0 And MatEnemigos(I).Nombre <> "Araknobot" Then
                Dim Flecha = Junto(F, MatEnemigos(I).eX, MatEnemigos(I).eY)
                If Flecha <> Keys.None Then
                    ' The arrow points at the enemy's occupied cell, so the player stays put and
                    ' faces it. The firing test then expects MiraLocked.wav.
                    Tecla(F, Flecha)
                    Return I
                End If
            End If
        Next
        ' If no candidate has a free side, the test fails here.
        Throw New Exception("Ningún enemigo tiene una celda libre al lado.")
    End Function

    <Fact>
    Public Sub La_prueba_de_acceso_cumplida_asciende_a_soldado()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(0)
        ContestaSiempre(DialogResult.OK)
        Misión(AddressOf AlObjetivo)
        Puerta(1, 0)
        Assert.Contains("[voz] ¡Objetivo conseguido!", Dicho())
        Assert.Contains("Resultado: Misión Completada.", Dicho())
        Assert.Contains("[voz] Ascenso: ¡Enhorabuena! Ya es un soldado", Dicho())
        Assert.Equal(1, Perfil_Rango)
        ' The access test pays 200 credits and 1000 points.
        Assert.Equal(200, Perfil_Créditos)
        Assert.Equal(1, Perfil_NumMisionesRealizadas)
        Assert.Equal(1000, Perfil_Puntos)
        Puerta(1)
        ' After promotion, door 1 lists three entries.
        Assert.Equal(3, Hub.CMS.Items.Count)
        Assert.False(Hub.IsDisposed)
    End Sub

    <Fact>
    Public Sub La_prueba_de_acceso_abandonada_expulsa_al_aspirante()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(0)
        ContestaSiempre(DialogResult.Yes)
        Misión(Sub(F)
                   ' Range(2, UBound - 1) yields rooms 2 to UBound, so room 1 is never chosen. The
                   ' room must be wider and taller than 2 cells so (x1 + 1, y1 + 1) is inside it.
                   Dim Sala = Enumerable.Range(2, UBound(MatSalas) - 1).First(Function(S) MatSalas(S).x2 - MatSalas(S).x1 > 2 And MatSalas(S).y2 - MatSalas(S).y1 > 2)
                   F.X = MatSalas(Sala).x1 + 1 : F.Y = MatSalas(Sala).y1 + 1
                   ' Escape, answered Yes, abandons the mission. For an aspirant this ends the
                   ' career and returns to the start menu.
                   Tecla(F, Keys.Escape)
               End Sub)
        Puerta(1, 0)
        Assert.True(OAbortado)
        Assert.False(RegresoLegal)
        Assert.Contains("Expulsión inmediata del aspirante", Dicho())
        Assert.Contains("[sonido] Mensajes\MsgGo2.wav", Dicho())
        Assert.True(Hub.IsDisposed)
        Assert.True(Formas.FRMMenuIni.Visible)
    End Sub

    <Fact>
    Public Sub Una_misión_cumplida_paga_créditos_y_el_bonus_de_tiempo()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(3)
        ' With two missions pending, entry 1 plays mission 01, and "05|" is left afterwards.
        Perfil_MisionesPendientes = "05|01|"
        Perfil_Créditos = 1000
        ContestaSiempre(DialogResult.OK)
        Misión(AddressOf AlObjetivo)
        Puerta(1, 1)
        Assert.True(DatoDistancia > 0)
        ' The bonus pays 1.3 credits for each second under DatoDistancia; the mission took under two.
        Dim Bonus = Perfil_Créditos - 1000 - 400
        Assert.Contains(Bonus, {CInt(DatoDistancia * 1.3), CInt((DatoDistancia - 1) * 1.3)})
        Assert.Contains("bonus de " & Bonus & " créditos", Dicho())
        Assert.Equal("05|", Perfil_MisionesPendientes)
        Assert.Equal(3, Perfil_Rango)

        ' A mission of an hour and a second or two earns no bonus.
        Salida.GetStringBuilder().Clear()
        Misión(Sub(F)
                   ' TiempoInicio is private and is set by reflection before the objective is
                   ' reached.
                   GetType(El_proyecto.FRMComplejo).GetField("TiempoInicio", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Hub, Now.AddHours(-1))
                   AlObjetivo(F)
               End Sub)
        Puerta(1, 0)
        Assert.Contains("Resultado: Misión Completada.", Dicho())
        Assert.DoesNotContain("bonus", Dicho())
    End Sub

    <Fact>
    Public Sub Abandonar_una_misión_cuesta_créditos_y_puntos()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(3)
        Perfil_MisionesPendientes = "05|"
        Perfil_Créditos = 1000 : Perfil_Puntos = 3000
        ContestaSiempre(DialogResult.Yes)
        Misión(Sub(F)
                   ' The player stands on the objective and abandons. That costs 840 credits and
                   ' 840 points and counts one uncompleted mission, but the mission stays pending.
                   F.X = XObjetivo : F.Y = YObjetivo
                   Tecla(F, Keys.Escape)
               End Sub)
        Puerta(1, 0)
        Assert.Equal(1000 - 840, Perfil_Créditos)
        Assert.Equal(3000 - 840, Perfil_Puntos)
        Assert.Equal(1, Perfil_NumMisionesNoCompletadas)
        Assert.Equal("05|", Perfil_MisionesPendientes)

        ' Back on the platform without the objective: only the legal 20 %.
        Misión(Sub(F)
               End Sub)
        Puerta(1, 0)
        ' Credits go from 160 to 80.
        Assert.Equal(160 - 80, Perfil_Créditos)
    End Sub

    <Fact>
    Public Sub Morir_acaba_la_partida_y_una_buena_puntuación_entra_en_la_tabla()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(2)
        ' With no shield and 1 health point, a single AtaqueAlien hit kills.
        Perfil_Puntos = 13000 : Perfil_escudoActual = 0 : Perfil_salud = 1
        ContestaSiempre(DialogResult.OK)
        Misión(Sub(F) F.AtaqueAlien(FrenteAUnEnemigo(F)))
        Puerta(1, 0)
        Assert.Contains("[sonido] Sonidos\Grito5.wav", Dicho())
        Assert.Contains("Hoy honramos el final de la carrera del Soldado de primera Pérez", Dicho())
        ' 13000 enters the table at index 2 and pushes Mayor O'neal down to 3.
        Assert.Equal("Soldado de primera Pérez", puntNombres(2))
        Assert.Equal(13000L, PuntPuntos(2))
        Assert.Equal("Mayor O'neal", puntNombres(3))
        Assert.True(Hub.IsDisposed)
        ' The entry is blanked and the menu reloads the table, which proves it was written to
        ' disk.
        puntNombres(2) = ""
        Formas.FRMMenuIni.Close()
        Formas.FRMMenuIni.Show()
        Assert.Equal("Soldado de primera Pérez", puntNombres(2))
    End Sub

    <Fact>
    Public Sub Moverse_las_puertas_dicen_la_sala_y_los_muros_paran()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(1)
        ContestaSiempre(DialogResult.OK)
        Dim Entrada As Integer = -1
        Misión(Sub(F)
                   ' A wall stops the player, in silence.
                   Salida.GetStringBuilder().Clear()
                   For D As Integer = 0 To 3
                       ' Ranges stop one short of each border, so PX + DX and PY + DY stay inside
                       ' Mapa.
                       Dim Fila = Enumerable.Range(1, UBound(Mapa, 2) - 1)
                       Dim Celdas = From PX In Enumerable.Range(1, UBound(Mapa, 1) - 1) From PY In Fila
                                    Where Mapa(PX, PY) = 0 And Not F.Ocupado(PX, PY, -1) And Mapa(PX + DX(D), PY + DY(D)) = 1 Select New Drawing.Point(PX, PY)
                       Dim Celda = Celdas.First()
                       F.X = Celda.X : F.Y = Celda.Y
                       Tecla(F, Flechas(D))
                       Assert.Equal(Celda, New Drawing.Point(F.X, F.Y))
                   Next
                   Assert.DoesNotContain("[voz]", Dicho())
                   ' A piece of furniture stops the player and says its name.
                   Dim Flecha As Keys
                   ' Skip(1) leaves MatMuebles(0) out. Flecha is set inside the predicate, so
                   ' after First it holds the arrow of the piece that matched.
                   Dim Mueble = MatMuebles.Skip(1).First(Function(M)
                                                             Flecha = Junto(F, M.X1, M.Y1)
                                                             Return Flecha <> Keys.None
                                                         End Function)
                   Dim Antes = New Drawing.Point(F.X, F.Y)
                   Tecla(F, Flecha)
                   Assert.Equal(Antes, New Drawing.Point(F.X, F.Y))
                   ' The vbLf makes the spoken line end right after the name.
                   Assert.Contains("[voz] " & Mueble.Nombre & vbLf, Dicho())
                   ' Through a door into another room.
                   For PX As Integer = 1 To UBound(Mapa, 1) - 1
                       For PY As Integer = 1 To UBound(Mapa, 2) - 1
                           For D As Integer = 0 To 3
                               ' The code looks for a door cell (Mapa 2) that is free, with free
                               ' floor before it and a free cell after, where the rooms on either
                               ' side differ. Two presses are needed: one onto the door and one
                               ' into the next room. Entrada < 0 makes only the first door found
                               ' get used.
                               If Entrada < 0 AndAlso Mapa(PX, PY) = 2 AndAlso Mapa(PX - DX(D), PY - DY(D)) = 0 AndAlso Not F.Ocupado(PX - DX(D), PY - DY(D), -1) AndAlso
                                  Not F.Ocupado(PX, PY, -1) AndAlso Not F.Ocupado(PX + DX(D), PY + DY(D), -1) AndAlso BuscaSala(PX + DX(D), PY + DY(D)) <> BuscaSala(PX - DX(D), PY - DY(D)) Then
                                   F.X = PX - DX(D) : F.Y = PY - DY(D)
                                   Tecla(F, Flechas(D))
                                   Tecla(F, Flechas(D))
                                   Assert.Equal(New Drawing.Point(PX + DX(D), PY + DY(D)), New Drawing.Point(F.X, F.Y))
                                   Entrada = BuscaSala(F.X, F.Y)
                               End If
                           Next
                       Next
                   Next
               End Sub)
        Puerta(1, 0)
        Assert.True(Entrada > 0)
        Assert.Contains("[sonido] Sonidos\Puerta.wav", Dicho())
        ' The room entered is announced, played with the door sound and marked visited.
        Assert.Contains("[voz] Entra en " & MatSalas(Entrada).Descrip & ".", Dicho())
        Assert.True(MatSalas(Entrada).Visitada)
    End Sub

    <Fact>
    Public Sub Un_ascensor_lleva_a_la_otra_planta()
        If Aparte() Then Exit Sub
        ' These ships have three floors; UBound(NavePisos) is 2.
        Dim Hub = Complejo(11)
        Perfil_Créditos = 100000
        ContestaSiempre(DialogResult.OK)
        ' A lift pair from each floor to the next: on the ship as built, then placed again with no
        ' room of the types ConectaPlantas prefers, when it draws the rooms. On every ship the right
        ' and bottom border are wall, the objective is on the deepest floor and no pad hides anything.
        For Nave As Integer = 1 To 20
            Misión(Sub(F)
                       Assert.Equal(2, UBound(NavePisos))
                       ' The right column and the bottom row are all wall.
                       For A As Integer = 0 To UBound(Mapa, 2) : Assert.Equal(1, Mapa(UBound(Mapa, 1), A)) : Next
                       For A As Integer = 0 To UBound(Mapa, 1) : Assert.Equal(1, Mapa(A, UBound(Mapa, 2))) : Next
                       ' Floor K holds rooms salasPiso(K - 1) + 1 to salasPiso(K), so the
                       ' objective is on floor 2.
                       Assert.InRange(BuscaSala(XObjetivo, YObjetivo), salasPiso(1) + 1, salasPiso(2))
                       Assert.DoesNotContain(MatMuebles, Function(M) M.Contiene And M.Nombre = "Un ancho cilindro de luz")
                       For Vez As Integer = 1 To 2
                           For K As Integer = 0 To 1
                               ' Lift K starts at (CoorAscensores(0, K), (1, K)). Pressing into it
                               ' sets the player on (2, K), (3, K), on floor K + 1, and announces
                               ' that floor.
                               Tecla(F, Junto(F, CoorAscensores(0, K), CoorAscensores(1, K)))
                               Assert.Equal(New Drawing.Point(CoorAscensores(2, K), CoorAscensores(3, K)), New Drawing.Point(F.X, F.Y))
                               Assert.InRange(BuscaSala(F.X, F.Y), salasPiso(K) + 1, salasPiso(K + 1))
                               Assert.Contains("[voz] El ascensor le lleva a la planta " & K + 1 & ".", Dicho())
                           Next
                           ' The second pass repeats the ride with every room set to Tipo 3, the
                           ' lifts cleared and placed again by ConectaPlantas. The placement made
                           ' after the second pass is not ridden.
                           For S As Integer = 1 To UBound(MatSalas)
                               MatSalas(S).Tipo = 3
                           Next
                           ReDim CoorAscensores(3, 2)
                           ConectaPlantas()
                       Next
                   End Sub)
            Puerta(1, 0)
        Next
    End Sub

    <Fact>
    Public Sub Disparar_recargar_y_cambiar_de_arma()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(1)
        ContestaSiempre(DialogResult.OK)
        ' Weapon 5 is owned with 3 rounds. The digit keys select weapons by index: D2 is 2, D3 is
        ' 3 and D5 is 5.
        Perfil_Armas(1, 5) = 1 : Perfil_Armas(0, 5) = 3
        Misión(Sub(F)
                   Tecla(F, Keys.D2)
                   Assert.Contains("[voz] Pistola bolter, 10 de munición", Dicho())
                   Dim Blanco = FrenteAUnEnemigo(F)
                   Assert.Contains("[sonido] Sonidos\MiraLocked.wav", Dicho())
                   Dim Disparos = 0
                   ' The test fires until the enemy is inactive. Its Vida ends in (-7, 0], and
                   ' each shot spends one pistol round.
                   Do While MatEnemigos(Blanco).Activo
                       Tecla(F, Keys.Space)
                       Disparos += 1
                   Loop
                   Assert.True(MatEnemigos(Blanco).Vida <= 0 And MatEnemigos(Blanco).Vida > -7)
                   Assert.Equal(10 - Disparos, Perfil_Armas(0, 2))
                   Assert.Equal(1, Misión_EnemigosMat)
                   Assert.Equal(1, Perfil_enemigosMat)

                   ' Empty, then reloaded from a clip.
                   Perfil_Armas(0, 2) = 0 : Perfil_Cargadores(2) = 0
                   ' With no rounds and no clips, both Space and R play CargadorVacío.wav, giving
                   ' the two lines counted.
                   Tecla(F, Keys.Space)
                   Tecla(F, Keys.R)
                   Assert.Equal(2, Dicho().Split(vbLf).Count(Function(L) L.Contains("CargadorVacío.wav")))
                   Perfil_Cargadores(2) = 1
                   ' One clip refills the pistol to 10.
                   Tecla(F, Keys.R)
                   Assert.Equal(10, Perfil_Armas(0, 2))
                   Assert.Equal(0, Perfil_Cargadores(2))
                   Assert.Contains("[sonido] Sonidos\Recargar.wav", Dicho())

                   ' The missile launcher kills at once; a weapon not owned is refused.
                   Tecla(F, Keys.D3)
                   ' D3 is refused because the Bolter is not owned.
                   Assert.Contains("[voz] No tiene esa arma.", Dicho())
                   Tecla(F, Keys.D5)
                   Blanco = FrenteAUnEnemigo(F)
                   ' The launcher kills in one shot, so the mission counts two kills.
                   Tecla(F, Keys.Space)
                   Assert.False(MatEnemigos(Blanco).Activo)
                   Assert.Equal(2, Misión_EnemigosMat)
               End Sub)
        Puerta(1, 0)
        Assert.Contains("[sonido] Sonidos\Dies-", Dicho())
        Assert.Contains("Enemigos eliminados: 2.", Dicho())
    End Sub

    <Fact>
    Public Sub Un_objeto_de_un_mueble_se_recoge_y_se_vende_en_el_desguace()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(1)
        ContestaSiempre(DialogResult.Yes)
        Dim Nombre As String = Nothing
        Misión(Sub(F)
                   For I As Integer = 1 To UBound(MatMuebles)
                       ' The gift, not the cheap parts, whose offers can fall below zero.
                       If MatMuebles(I).Contiene AndAlso MatMuebles(I).Contenido.Valor >= 1000 And Nombre Is Nothing Then
                           Dim Flecha = Junto(F, MatMuebles(I).X1, MatMuebles(I).Y1)
                           If Flecha = Keys.None Then Continue For
                           Tecla(F, Flecha)
                           ' Enter towards the furniture picks up its content. This empties the
                           ' piece, adds the object to the inventory and counts one recovered
                           ' object.
                           Tecla(F, Keys.Enter)
                           Nombre = MatMuebles(I).Contenido.Nombre
                           Assert.False(MatMuebles(I).Contiene)
                       End If
                   Next
               End Sub)
        Puerta(1, 0)
        Assert.Equal(Nombre, Inventario.Single().Nombre)
        Assert.Equal(1, perfil_ORecuperados)
        Assert.Contains("[voz] Recoge " & Nombre & ".", Dicho())
        Dim Créditos = Perfil_Créditos
        ' A Yes to the yard's offer sells the object, so credits rise and the inventory empties.
        Puerta(5, 0)
        Assert.Empty(Inventario)
        Assert.True(Perfil_Créditos > Créditos)
    End Sub

    <Fact>
    Public Sub La_brújula_da_la_distancia_y_rota_no_dice_nada()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(1)
        ContestaSiempre(DialogResult.OK)
        Misión(Sub(F)
                   ' The distance is Manhattan distance, and the message also gives its horizontal
                   ' part. Equal X takes the " a la derecha" branch. For example, an objective 3
                   ' cells left and 4 up gives "7 casillas: 3 a la izquierda".
                   Dim Distancia = Math.Abs(XObjetivo - F.X) + Math.Abs(YObjetivo - F.Y)
                   Tecla(F, Keys.C)
                   Assert.Contains("[voz] El objetivo está a " & Distancia & " casillas: " & Math.Abs(XObjetivo - F.X) & If(XObjetivo < F.X, " a la izquierda", " a la derecha"), Dicho())
                   ' A broken compass gives no distance.
                   BrújulaRota = True
                   Tecla(F, Keys.C)
                   Assert.Contains("[voz] La brújula está rota.", Dicho())
               End Sub)
        Puerta(1, 0)
    End Sub

    <Fact>
    Public Sub La_nave_tiene_un_mueble_por_sala_y_el_objetivo_en_la_última_sala()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(4)
        ContestaSiempre(DialogResult.OK)
        Misión(Sub(F)
                   ' Counting only Id > 0 and no light cylinders, every room but one holds one
                   ' piece.
                   Assert.Equal(UBound(MatSalas) - 1, MatMuebles.Count(Function(M) M.Id > 0 And M.Nombre <> "Un ancho cilindro de luz"))
                   For I As Integer = 1 To UBound(MatSalas) - 1
                       Assert.Equal(I + 1, BuscaSala(MatMuebles(I).X1, MatMuebles(I).Y1))
                       Assert.Equal(MatMuebles(I).X1, MatMuebles(I).X2)
                       Assert.True(Mapa(MatMuebles(I).X1, MatMuebles(I).Y1) = 0 Or Mapa(MatMuebles(I).X1, MatMuebles(I).Y1) >= 1000)
                   Next
                   ' On this one-floor ship, salasPiso(0) is the last room.
                   Assert.Equal(salasPiso(0), BuscaSala(XObjetivo, YObjetivo))
                   Assert.True(MatMuebles.Count(Function(M) M.Contiene) >= 3)
               End Sub)
        Puerta(1, 0)
    End Sub

    <Fact>
    Public Sub Ocupado_ve_muros_muebles_jugador_y_enemigos_activos()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(1)
        ContestaSiempre(DialogResult.OK)
        Misión(Sub(F)
                   ' Cells outside Mapa count as occupied, as do furniture and the player's own
                   ' cell, whether -1 or 0 is passed.
                   Assert.True(F.Ocupado(-1, 0, -1))
                   Assert.True(F.Ocupado(0, UBound(Mapa, 2) + 1, -1))
                   Assert.True(F.Ocupado(MatMuebles(1).X1, MatMuebles(1).Y1, -1))
                   Assert.True(F.Ocupado(F.X, F.Y, -1))
                   Assert.True(F.Ocupado(F.X, F.Y, 0))
                   With MatEnemigos(0)
                       Assert.True(F.Ocupado(.eX, .eY, -1))
                       .Activo = False
                       ' An inactive enemy no longer blocks. What remains is whatever wall or
                       ' furniture is under it.
                       Assert.Equal(Mapa(.eX, .eY) = 1 Or MatMuebles.Skip(1).Any(Function(M) M.Sobre(.eX, .eY)), F.Ocupado(.eX, .eY, -1))
                   End With
                   Dim Muro = (From PX In Enumerable.Range(0, UBound(Mapa, 1)) From PY In Enumerable.Range(0, UBound(Mapa, 2)) Where Mapa(PX, PY) = 1).First()
                   Assert.True(F.Ocupado(Muro.PX, Muro.PY, -1))
               End Sub)
        Puerta(1, 0)
    End Sub

    <Fact>
    Public Sub Un_disparo_enemigo_gasta_el_escudo_y_luego_la_salud()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(1)
        ContestaSiempre(DialogResult.OK)
        Misión(Sub(F)
                   Dim I = FrenteAUnEnemigo(F)
                   ' On the tick it first sees the player, the enemy waits half its delay.
                   With MatEnemigos(I)
                       ' Retardo - 1 makes Acción's tick the one where the enemy first sees the
                       ' player. DirMira faces the player: 0 to the left, 2 to the right, 1 down,
                       ' 3 up.
                       .Apuntando = False : .ContaRetardo = .Retardo - 1
                       .DirMira = If(F.X < .eX, 0, If(F.X > .eX, 2, If(F.Y > .eY, 1, 3)))
                       .Acción()
                       Assert.True(.Apuntando)
                       ' Integer division, so a Retardo of 7 leaves 3.
                       Assert.Equal(.Retardo \ 2, .ContaRetardo)
                   End With
                   Dim Daño = ArmasAlien(MatEnemigos(I).TArma).Daño
                   Dim Salud = Perfil_salud
                   ' With Daño + 1 shield, the first hit leaves 1 and no health loss. The second
                   ' hit takes that 1 and Daño - 1 health and breaks the compass. With Daño 8, the
                   ' shield goes 9 to 1 to 0 and health loses 7.
                   Perfil_escudoActual = Daño + 1
                   F.AtaqueAlien(I)
                   Assert.Equal(1, Perfil_escudoActual)
                   Assert.Equal(Salud, Perfil_salud)
                   Assert.False(BrújulaRota)
                   F.AtaqueAlien(I)
                   Assert.Equal(0, Perfil_escudoActual)
                   Assert.Equal(Salud - (Daño - 1), Perfil_salud)
                   Assert.True(BrújulaRota)
                   Assert.Contains("[sonido] Sonidos\Escudo2.wav", Dicho())
                   Assert.Contains("[sonido] Sonidos\Grito1.wav", Dicho())

                   ' Out of reach, and behind a wall: no hit.
                   Salud = Perfil_salud
                   ' The player stands one cell beyond Alcance on the enemy's row.
                   F.X = MatEnemigos(I).eX + ArmasAlien(MatEnemigos(I).TArma).Alcance + 1 : F.Y = MatEnemigos(I).eY
                   F.AtaqueAlien(I)
                   Dim Interior = Enumerable.Range(1, UBound(Mapa, 1) - 1)
                   ' The code takes the first row with an interior wall and that row's first wall
                   ' cell. Interior columns keep WX ± 1 inside Mapa. The enemy goes left of the
                   ' wall and the player right; neither shot may cost health.
                   Dim WY = Enumerable.Range(0, UBound(Mapa, 2)).First(Function(RY) Interior.Any(Function(RX) Mapa(RX, RY) = 1))
                   Dim WX = Interior.First(Function(RX) Mapa(RX, WY) = 1)
                   MatEnemigos(I).eX = WX - 1 : MatEnemigos(I).eY = WY : F.X = WX + 1 : F.Y = WY
                   F.AtaqueAlien(I)
                   Assert.Equal(Salud, Perfil_salud)
               End Sub)
        Puerta(1, 0)
    End Sub

    <Fact>
    Public Sub Los_araknobots_persiguen_y_los_enemigos_huyen()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(3)
        ContestaSiempre(DialogResult.OK)
        Misión(Sub(F)
                   Dim A = UBound(MatEnemigos)
                   Assert.Equal("Araknobot", MatEnemigos(A).Nombre)
                   Dim Sala = MatSalas(MatEnemigos(A).NumSalaContiene)
                   ' Enemy and player go to the two top interior corners of the araknobot's room,
                   ' on one row.
                   MatEnemigos(A).eX = Sala.x1 + 1 : MatEnemigos(A).eY = Sala.y1 + 1
                   F.X = Sala.x2 - 1 : F.Y = Sala.y1 + 1
                   Dim Antes = F.X - MatEnemigos(A).eX
                   F.MueveArac(A)
                   ' The gap must shrink unless the cell to its right is occupied; passing A
                   ' excludes the araknobot itself.
                   Assert.True(F.X - MatEnemigos(A).eX < Antes Or F.Ocupado(MatEnemigos(A).eX + 1, MatEnemigos(A).eY, A))
                   ' A step onto the player costs its contact damage.
                   F.X = MatEnemigos(A).eX + 1 : F.Y = MatEnemigos(A).eY
                   Dim Escudo = Perfil_escudoActual
                   F.MueveArac(A)
                   Assert.Equal(Escudo - MatEnemigos(A).DañoContacto, Perfil_escudoActual)
                   ' It stays at F.X - 1, so the contact hit does not move it onto the player.
                   Assert.Equal(F.X - 1, MatEnemigos(A).eX)

                   Dim I = FrenteAUnEnemigo(F)
                   Dim Lejos = Math.Abs(MatEnemigos(I).eX - F.X) + Math.Abs(MatEnemigos(I).eY - F.Y)
                   ' Called with -I, the enemy ends exactly one cell farther away.
                   F.AlienHuye(-I)
                   Assert.Equal(Lejos + 1, Math.Abs(MatEnemigos(I).eX - F.X) + Math.Abs(MatEnemigos(I).eY - F.Y))
               End Sub)
        Puerta(1, 0)

        ' With no room over 55 cells, the araknobot goes to the one room of the upper half that is not an office.
        ReDim MatSalas(5)
        ' Each room spans 0 to 5, so it has at most 36 cells, under 55. All rooms are offices
        ' except room 3, which has Tipo 4.
        For K As Integer = 1 To 5
            MatSalas(K).x2 = 5 : MatSalas(K).y2 = 5 : MatSalas(K).Tipo = 3
        Next
        MatSalas(3).Tipo = 4
        ' One araknobot is added as the last enemy and must go to room 3.
        AñadeAraknos(1)
        Assert.Equal(3, MatEnemigos(UBound(MatEnemigos)).NumSalaContiene)
    End Sub
End Class
