' The hub (FRMComplejo): its doors and the menus of the quarters, the salvage yard and the options.
Public Class PruebaComplejo
    <Fact>
    Public Sub Los_alojamientos_muestran_puntuación_historial_objetos_y_estado()
        ' Each test begins with this guard. When Aparte() is true the test returns before any
        ' assertion runs.
        If Aparte() Then Exit Sub
        ' Dicho() holds everything spoken and played so far. The Contains checks below therefore
        ' also see text from earlier steps. Tests clear Salida's builder when a later check must
        ' come from one step only.
        Dim Hub = Complejo()
        ' OK answers every message box raised here, so each report from the doors reaches Dicho()
        ' without the test stopping.
        ContestaSiempre(DialogResult.OK)
        Perfil_Puntos = 1234
        Puerta(2, 0)
        Assert.Contains("[voz] Soldado Pérez: 1234 puntos.", Dicho())
        Perfil_NumMisionesRealizadas = 3 : Perfil_NumMisionesNoCompletadas = 2 : Perfil_enemigosMat = 17 : perfil_ORecuperados = 4
        Puerta(2, 1)
        Assert.Contains("Misiones realizadas: 3. Misiones no completadas: 2. Enemigos eliminados: 17. Objetos recuperados: 4.", Dicho())
        Puerta(2, 2)
        Assert.Contains("[voz] No tiene ningún objeto.", Dicho())
        Inventario.Add(New TObjeto("Casco espacial"))
        Almacén.Add(New TObjeto("reloj atómico"))
        Almacén.Add(New TObjeto("Botiquín "))
        Puerta(2, 2)
        ' The inventory and the store are reported on two lines joined by vbNewLine. The trailing
        ' space of "Botiquín " survives, which gives "Botiquín .".
        Assert.Contains("[voz] Inventario: Casco espacial." & vbNewLine & "Almacén: reloj atómico, Botiquín .", Dicho())
        Perfil_Cargadores(2) = 2
        Puerta(2, 4)
        Assert.Contains("Salud: 100 por ciento. Escudo: 100 de 100 puntos. Créditos: 0.", Dicho())
        ' The machete is listed with -1 clips, the value a fresh profile gives it.
        Assert.Contains("Machete eléctrico: 0 de munición y -1 cargadores.", Dicho())
        Assert.Contains("Pistola bolter: 10 de munición y 2 cargadores.", Dicho())
        ' The match is case-sensitive, so "Pistola bolter:" does not satisfy it. Only a line for
        ' the Bolter itself would match, and a fresh profile does not own that weapon; the armory
        ' test reads Perfil_Armas(1, 3) as -1.
        Assert.DoesNotContain("Bolter:", Dicho())
    End Sub

    <Fact>
    Public Sub Tras_ascender_a_sargento_primero_el_viaje_sale_de_los_alojamientos()
        If Aparte() Then Exit Sub
        ' Complejo(4) reaches rank 5 after one promotion, and Complejo(0) is the aspirant in the
        ' other tests. The argument is the starting rank.
        Dim Hub = Complejo(4)
        Dificultad = 2
        ' There is a single pending mission, "04|", so entry 0 of door 1 plays it.
        Perfil_MisionesPendientes = "04|"
        ContestaSiempre(DialogResult.OK)
        Misión(AddressOf AlObjetivo)
        Puerta(1, 0)
        Assert.Equal(5, Perfil_Rango)
        Assert.Contains("diríjanse a sus alojamientos para poder iniciar el despegue", Dicho())
        ' While the takeoff is pending, door 3 is refused and door 2 offers one entry. After the
        ' takeoff both return, and door 2 offers five entries.
        Puerta(3)
        Assert.Contains("[voz] Esa puerta está cerrada.", Dicho())
        Puerta(2)
        Assert.Equal(1, Hub.CMS.Items.Count)
        Puerta(2, 0)
        Assert.Contains("[sonido] Sonidos\Despegue.wav", Dicho())
        Assert.Contains("la base ha llegado a su nueva zona de trabajo, junto a los planetas y las naves de los Xiloae.", Dicho())
        ' Cleared so that the high-score line checked next can only come from this second visit to
        ' door 3.
        Salida.GetStringBuilder().Clear()
        Puerta(3)
        Assert.Contains("[voz] Mejores puntuaciones:", Dicho())
        Puerta(2)
        Assert.Equal(5, Hub.CMS.Items.Count)

        ' Rank 10 travels on to the Zorne, whose guards are bounty hunters.
        Perfil_Rango = 9
        Perfil_MisionesPendientes = "04|"
        Misión(AddressOf AlObjetivo)
        Puerta(1, 0)
        Assert.Equal(10, Perfil_Rango)
        Puerta(2, 0)
        Assert.Contains("naves de los Zorne.", Dicho())
        ' This handler runs inside the Zorne mission before anything moves. It requires that no
        ' enemy name begin with "Guardia".
        Misión(Sub(F) Assert.DoesNotContain(MatEnemigos, Function(E) E.Nombre.StartsWith("Guardia")))
        Puerta(1, 0)
    End Sub

    <Fact>
    Public Sub Recolocar_objetos_los_pasa_entre_inventario_y_almacén()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        Almacén.Add(New TObjeto("reloj atómico"))
        For I As Integer = 1 To 5
            Inventario.Add(New TObjeto("Casco " & I))
        Next
        ' Two handlers for the exchange dialog are registered, with an OK answer between them. The
        ' expected end is a swap: Casco 1, the first carried object, goes to the store, and reloj
        ' atómico is appended after Casco 5.
        Responde(Function(F)
                     If Not TypeOf F Is El_proyecto.DlgIntercambio Then Return False
                     Dim D = CType(F, El_proyecto.DlgIntercambio)
                     D.ListBox2.SelectedIndex = 0
                     Tecla(D.ListBox2, Keys.Enter)
                     Return True
                 End Function)
        Contesta(DialogResult.OK)
        Responde(Function(F)
                     If Not TypeOf F Is El_proyecto.DlgIntercambio Then Return False
                     Dim D = CType(F, El_proyecto.DlgIntercambio)
                     D.ListBox1.SelectedIndex = 0
                     Tecla(D.ListBox1, Keys.Enter)
                     D.ListBox2.SelectedIndex = 0
                     Tecla(D.ListBox2, Keys.Enter)
                     D.CBOkey.PerformClick()
                     Return True
                 End Function)
        ' Entry 3 of door 2 opens the exchange. Its spoken hint is checked after the lists.
        Puerta(2, 3)
        Assert.Equal({"Casco 2", "Casco 3", "Casco 4", "Casco 5", "reloj atómico"}, Inventario.Select(Function(O) O.Nombre))
        Assert.Equal("Casco 1", Almacén.Single().Nombre)
        Assert.Contains("[voz] Haga click en un elemento para cambiarlo de sitio.", Dicho())
    End Sub

    <Fact>
    Public Sub En_el_desguace_una_oferta_aceptada_vende_el_objeto()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        Inventario.Add(New TObjeto("Casco espacial") With {.Valor = 1400})
        Almacén.Add(New TObjeto("reloj atómico") With {.Valor = 3200})
        Perfil_Créditos = 100 : Perfil_Puntos = 50
        ContestaSiempre(DialogResult.Yes)
        ' Entry 1 of the salvage yard with these two objects sells the store's reloj atómico and
        ' keeps the casco in the inventory.
        Puerta(5, 1)
        Dim Venta = Text.RegularExpressions.Regex.Match(Dicho(), "Vendes tu reloj atómico por (\d+) Créditos")
        Assert.True(Venta.Success, Dicho())
        Dim Precio = CInt(Venta.Groups(1).Value)
        ' The offer lies within 200 of Valor, so only the range 3000 to 3400 is certain. Credits
        ' grow by the price. Points grow by a tenth of it, and CInt rounds a half to even: a price
        ' of 3205 gives 50 + 320.5, which becomes 370.
        Assert.InRange(Precio, 3200 - 200, 3200 + 200)
        Assert.Equal(100 + Precio, Perfil_Créditos)
        Assert.Equal(CInt(50 + Precio / 10), Perfil_Puntos)
        Assert.Empty(Almacén)
        Assert.Single(Inventario)
    End Sub

    <Fact>
    Public Sub En_el_desguace_rechazar_todas_las_ofertas_lo_cierra()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        Inventario.Add(New TObjeto("Casco espacial") With {.Valor = 1400})
        ' Every offer is answered No. After the last one the dealer says "esa era mi última
        ' oferta" and nothing changes hands.
        ContestaSiempre(DialogResult.No)
        Puerta(5, 0)
        Assert.Contains("esa era mi última oferta", Dicho())
        Assert.Single(Inventario)
        Assert.Equal(0, Perfil_Créditos)
        Salida.GetStringBuilder().Clear()
        Puerta(5)
        ' After all offers are refused, door 5 shows an empty menu. It has one entry again once a
        ' mission has been played; the empty handler plays one without acting.
        Assert.Equal(0, Hub.CMS.Items.Count)
        ' It opens again after the next mission.
        Misión(Sub(F)
               End Sub)
        Puerta(1, 0)
        Puerta(5)
        Assert.Equal(1, Hub.CMS.Items.Count)
    End Sub

    <Fact>
    Public Sub Una_partida_guardada_vuelve_igual_al_cargarla()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(6)
        ' The save goes to PartidasGuardadas under the base directory. Deleting it first means the
        ' field count below comes from this save alone.
        Dim Fichero = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PartidasGuardadas", "ida y vuelta.sav")
        File.Delete(Fichero)
        ' Each field is moved away from its fresh value, so a field that the round trip lost would
        ' change Perfil().
        Perfil_Créditos = 4321 : Perfil_enemigosMat = 33 : Perfil_escudoActual = 70 : Perfil_EscudoMax = 130
        Perfil_MisionesPendientes = "09|01|" : Perfil_NumMisionesNoCompletadas = 2 : Perfil_NumMisionesRealizadas = 12
        perfil_ORecuperados = 5 : Perfil_Puntos = 6200 : Perfil_RazaEnemActual = 2 : Perfil_salud = 64
        ' Weapon 3 is owned with 7 rounds and 4 clips. A difficulty of 2.6 checks that a
        ' fractional value comes back unchanged.
        Perfil_Armas(1, 3) = 1 : Perfil_Armas(0, 3) = 7 : Perfil_Cargadores(3) = 4 : Dificultad = 2.6F
        Inventario.Add(New TObjeto("Casco espacial", True) With {.Valor = 1400, .id = 3})
        Almacén.Add(New TObjeto("Gafas protectoras", False) With {.Valor = 1100})
        ' An id of -33 and a Dato1 of 15 are the values the armory gives a bought Botiquín.
        Almacén.Add(New TObjeto("Botiquín ") With {.Dato1 = 15, .id = -33, .Valor = 500})
        Dim Antes = Perfil()
        Elige(Fichero)
        ContestaSiempre(DialogResult.OK)
        Puerta(8, 0)
        ' The 46 fields are: 13 profile values, 20 for ten weapons (rounds and owned flag each),
        ' 10 clip counts, the difficulty, the inventory and the store. PruebaMenu writes a file in
        ' this layout by hand.
        Assert.Equal(46, File.ReadAllText(Fichero).Split("#"c).Length)

        ' These are overwritten so the equality at the end holds only if loading restores them,
        ' the name included.
        Perfil_Créditos = 0 : Perfil_Nombre = "Otro" : Perfil_Armas(0, 3) = 0 : Dificultad = 1
        Inventario.Clear() : Almacén.Clear()
        Elige(Fichero)
        Puerta(8, 1)
        Assert.Equal(Antes, Perfil())
        Assert.True(Formas.FRMComplejo.Visible)
        ' Loading replaces the hub with a new, visible FRMComplejo.
        Assert.NotSame(Hub, Formas.FRMComplejo)
    End Sub

    ''' <summary>
    ''' Snapshot of the whole profile, the ten weapon slots and both object lists, built as one
    ''' string. The three joins are concatenated with no separator, which is enough to compare two
    ''' snapshots for equality.
    ''' </summary>
    Private Shared Function Perfil() As String
        Return String.Join(";", New Object() {Perfil_Créditos, Perfil_enemigosMat, Perfil_escudoActual, Perfil_EscudoMax, Perfil_MisionesPendientes, Perfil_Nombre,
            Perfil_NumMisionesNoCompletadas, Perfil_NumMisionesRealizadas, perfil_ORecuperados, Perfil_Puntos, Perfil_Rango, Perfil_RazaEnemActual, Perfil_salud, Dificultad}) &
            String.Join(";", Enumerable.Range(0, 10).Select(Function(B) Perfil_Armas(0, B) & "," & Perfil_Armas(1, B) & "," & Perfil_Cargadores(B))) &
            String.Join("|", Inventario.Select(Function(O) O.ToString())) & "/" & String.Join("|", Almacén.Select(Function(O) O.ToString()))
    End Function

    <Fact>
    Public Sub Guardar_cancelado_no_escribe_nada()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        Dim Carpeta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PartidasGuardadas")
        Dim Antes = If(Directory.Exists(Carpeta), Directory.GetFiles(Carpeta).Length, 0)
        ' With no file chosen, saving must neither add a file to the folder nor speak the saved
        ' message.
        Elige(Nothing)
        Puerta(8, 0)
        Assert.Equal(Antes, Directory.GetFiles(Carpeta).Length)
        Assert.DoesNotContain("Partida guardada", Dicho())
    End Sub

    <Fact>
    Public Sub Salir_de_la_partida_vuelve_al_menú()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        Salida.GetStringBuilder().Clear()
        Puerta(8, 2)
        ' Entry 2 of door 8 disposes the hub, shows the start menu and plays its music, 01.mp3.
        Assert.True(Hub.IsDisposed)
        Assert.True(Formas.FRMMenuIni.Visible)
        Assert.Contains("[sonido] Música\01.mp3", Dicho())
    End Sub

    <Fact>
    Public Sub Las_puertas_se_anuncian_y_ayudan_y_el_aspirante_solo_entra_en_la_primera()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo(0)
        ' Focusing BT3 announces the trophy room by voice and plays its own sound.
        Dim Trofeos = Hub.Controls("BT3")
        Trofeos.Focus()
        Assert.Contains("[voz] Sala de trofeos", Dicho())
        Assert.Contains("[sonido] Mensajes\MsgC3.wav", Dicho())
        Salida.GetStringBuilder().Clear()
        Tecla(Trofeos, Keys.F1)
        Puerta(3)
        ' At rank 0, F1 on BT3 and entering door 3 each play MsgNm.wav. That gives two such lines
        ' after the clear.
        Assert.Equal(2, Dicho().Split(vbLf).Count(Function(L) L.Contains("MsgNm.wav")))
        Perfil_Rango = 1
        ' From rank 1 the same F1 speaks the door's help instead.
        Tecla(Trofeos, Keys.F1)
        Assert.Contains("[voz] Aquí podrá recordar el historial", Dicho())

        ' The music player is a private field, read by reflection only for its Volume.
        Dim Música = GetType(El_proyecto.FRMComplejo).GetField("Musica", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Tecla(Hub, Keys.F12)
        ' F12 gives 0.6, and two Shift+F12 presses bring it to 0.4, so each press lowers it by
        ' 0.1. The last argument compares to three decimals.
        Assert.Equal(0.6F, CSng(Música.GetValue(Hub).Volume), 3)
        Tecla(Hub, Keys.F12 Or Keys.Shift)
        Tecla(Hub, Keys.F12 Or Keys.Shift)
        Assert.Equal(0.4F, CSng(Música.GetValue(Hub).Volume), 3)
    End Sub

    <Fact>
    Public Sub La_sala_de_trofeos_lee_las_mejores_puntuaciones()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        Contesta(DialogResult.OK)
        Puerta(3)
        ' These names come from the high-score table the start menu writes on first run.
        Assert.Contains("Coronel Hudson: 14320 puntos", Dicho())
        Assert.Contains("Sargento primero López: 6700 puntos", Dicho())
    End Sub

    Private Shared Function Armería() As El_proyecto.DlgArmería
        ' Opens door 4 and returns the armory dialog as Formas holds it.
        Puerta(4)
        Return Formas.DlgArmería
    End Function

    Private Shared Sub Compra(ByVal A As El_proyecto.DlgArmería, ByVal Nombre As String)
        ' Selects the first List1 entry that starts with Nombre. With StartsWith, "Bolter" never
        ' matches "Pistola bolter". First throws if no entry matches.
        A.List1.SelectedIndex = Enumerable.Range(0, A.List1.Items.Count).First(Function(I) A.List1.Items(I).ToString().StartsWith(Nombre))
        ' Enter on List1 adds the selected entry to the cart.
        Tecla(A.List1, Keys.Enter)
    End Sub

    <Fact>
    Public Sub En_la_armería_se_compran_armas_cargadores_botiquines_y_escudo()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        Perfil_Créditos = 60000
        Dim A = Armería()
        ' A Bolter, two Pistola bolter clips, a Botiquín and a shield upgrade to 110 add up to the
        ' 46700 shown.
        Compra(A, "Bolter")
        Compra(A, "Cargador para Pistola bolter")
        Compra(A, "Cargador para Pistola bolter")
        Compra(A, "Botiquín 15")
        Compra(A, "Ampliación escudo 110")
        Assert.Equal("Total: 46700 créditos", A.Text2.Text)
        Contesta(DialogResult.OK)
        ' With enough credits, OK pays, delivers everything and closes the dialog.
        A.OK_Button.PerformClick()
        Assert.Equal(60000 - 46700, Perfil_Créditos)
        ' The Bolter is weapon 3: owned flag 1 and 10 rounds. The clips go to index 2. The
        ' Botiquín lands in the store. The shield's maximum and current value both become 110.
        Assert.Equal(1, Perfil_Armas(1, 3))
        Assert.Equal(10, Perfil_Armas(0, 3))
        Assert.Equal(2, Perfil_Cargadores(2))
        Assert.Equal("Botiquín ", Almacén.Single().Nombre)
        Assert.Equal(15, Almacén.Single().Dato1)
        Assert.Equal(-33, Almacén.Single().id)
        Assert.Equal(110, Perfil_EscudoMax)
        Assert.Equal(110, Perfil_escudoActual)
        Assert.True(A.IsDisposed)
    End Sub

    <Fact>
    Public Sub La_armería_rechaza_un_carro_más_caro_que_los_créditos_y_dejarlo_todo_no_cambia_nada()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        Perfil_Créditos = 5000
        ' With the shield already at 200, no "Ampliación" entry is offered.
        Perfil_EscudoMax = 200
        Dim A = Armería()
        Assert.DoesNotContain(A.List1.Items.Cast(Of String), Function(S) S.StartsWith("Ampliación"))
        Compra(A, "Bolter")
        ' The Bolter alone costs more than 5000. The refusal keeps the dialog open and the weapon
        ' unowned.
        A.OK_Button.PerformClick()
        Assert.Contains("[voz] No tiene suficientes créditos", Dicho())
        Assert.False(A.IsDisposed)
        Assert.Equal(-1, Perfil_Armas(1, 3))
        ' Enter on the first cart entry removes it, so the total drops back to 0.
        A.List2.SelectedIndex = 0
        Tecla(A.List2, Keys.Enter)
        Assert.Equal("Total: 0 créditos", A.Text2.Text)
        Compra(A, "Botiquín 15")
        ' Cancel discards the Botiquín in the cart, so credits and store stay as they were.
        A.Cancel_Button.PerformClick()
        Assert.Equal(5000, Perfil_Créditos)
        Assert.Empty(Almacén)
        Assert.True(A.IsDisposed)
    End Sub

    <Fact>
    Public Sub El_taller_repara_el_escudo_a_tres_créditos_el_punto()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        Perfil_Créditos = 100 : Perfil_escudoActual = 90 : BrújulaRota = True
        ' The repair shop reads credits to spend. Points are credits \ 3, capped at the shield
        ' maximum, at 3 credits a point. Here 90 of 100 with "100" fits only 10 points, so 30
        ' credits are spent (100 to 70), and the broken compass is mended too.
        Escribe("100")
        Puerta(6)
        Assert.Equal(100, Perfil_escudoActual)
        Assert.Equal(70, Perfil_Créditos)
        Assert.False(BrújulaRota)
        Perfil_escudoActual = 40
        ' "abc" is cancelled. "500" is more than the 70 credits held and is refused. Neither
        ' changes the shield.
        Escribe("abc")
        Puerta(6)
        Escribe("500")
        Puerta(6)
        Assert.Contains("[voz] Cancelado", Dicho())
        Assert.Contains("[voz] No tiene tantos créditos", Dicho())
        ' "50" buys 50 \ 3 = 16 points for 48 credits: the shield goes from 40 to 56 and credits
        ' from 70 to 22.
        Escribe("50")
        Puerta(6)
        Assert.Equal(56, Perfil_escudoActual)
        Assert.Equal(22, Perfil_Créditos)
    End Sub

    <Fact>
    Public Sub El_hospital_cura_por_tramos()
        If Aparte() Then Exit Sub
        Dim Hub = Complejo()
        ContestaSiempre(DialogResult.OK)
        Perfil_salud = 20 : Perfil_Créditos = 40
        ' From 20 health, 38 of the 40 credits buy 11 points, to 31. Later 210 credits buy 90
        ' points, from 10 to the cap of 100. The price per point is therefore not flat.
        Escribe("40")
        Puerta(7)
        Assert.Equal(31, Perfil_salud)
        Assert.Equal(2, Perfil_Créditos)
        ' With 2 credits left, a request of 30 is refused with a message naming the balance.
        Escribe("30")
        Puerta(7)
        Assert.Contains("Sólo tiene 2 créditos", Dicho())
        Perfil_salud = 10 : Perfil_Créditos = 1000
        Escribe("1000")
        Puerta(7)
        Assert.Equal(100, Perfil_salud)
        Assert.Equal(1000 - 210, Perfil_Créditos)
    End Sub
End Class
