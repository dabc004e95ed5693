Imports IrrKlang
''' <summary>
''' La misión: el jugador recorre la nave de Module1 celda a celda, con las teclas, mientras el
''' reloj hace actuar a la tripulación de MatEnemigos.
''' </summary>
Public Class Form1
    Dim Engi As New ISoundEngine
    Dim Pasos As ISound
    Public X As Integer
    Public Y As Integer
    Dim DX As Integer = 1 'Hacia dónde mira el jugador
    Dim DY As Integer = 0
    Dim XInicio As Integer, YInicio As Integer
    Dim SalaActual As Integer
    Dim ArmaActual As Integer = 1
    Dim Detectado As Boolean = False

    Public ReadOnly Property Ancho As Integer
        Get
            Return UBound(Mapa, 1)
        End Get
    End Property
    Public ReadOnly Property Alto As Integer
        Get
            Return UBound(Mapa, 2)
        End Get
    End Property

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'El jugador aparece en la plataforma espacial, la sala 1.
        CeldaLibre(1, X, Y)
        XInicio = X : YInicio = Y
        SalaActual = 1
        DatoDistancia = Math.Abs(X - XObjetivo) + Math.Abs(Y - YObjetivo)
        For n As Integer = 1 To 10
            If Perfil_Armas(1, n) > 0 Then ArmaActual = n
        Next
        Leer("Está en " & MatSalas(1).Descrip & ". Lleva " & MatArmas(ArmaActual).nombre & ". Pulse C para consultar la brújula y escape en la plataforma para volver a la base.", False)
        Reloj.Start()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Reloj.Stop()
    End Sub

    ''' <summary>
    ''' Cada tic es una acción de cada enemigo (Retardo cuenta estos tics).
    ''' </summary>
    Private Sub Reloj_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Reloj.Tick
        Dim Apuntaba As Boolean
        For i As Integer = 0 To UBound(MatEnemigos)
            Apuntaba = MatEnemigos(i).Apuntando
            MatEnemigos(i).Acción()
            If MatEnemigos(i).Apuntando And Not Apuntaba Then
                Engi.Play2D("Sonidos\MiraOn.wav", False, False)
                If Not Detectado Then Engi.Play2D("Sonidos\Alarma.wav", False, False)
                Detectado = True
            End If
            If Perfil_salud <= 0 Then Exit For
        Next
    End Sub

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                Dim Flecha As Integer = 1 + Array.IndexOf({Keys.Left, Keys.Right, Keys.Up, Keys.Down}, e.KeyCode)
                DX = Choose(Flecha, -1, 1, 0, 0)
                DY = Choose(Flecha, 0, 0, -1, 1)
                Avanza()
                If EnemigoEnLínea() >= 0 Then Engi.Play2D("Sonidos\MiraLocked.wav", False, False)
            Case Keys.Space
                Dispara()
            Case Keys.R
                If Perfil_Cargadores(ArmaActual) > 0 And MatArmas(ArmaActual).MaxMunición > 0 Then
                    Perfil_Cargadores(ArmaActual) -= 1
                    Perfil_Armas(0, ArmaActual) = MatArmas(ArmaActual).MaxMunición
                    Engi.Play2D("Sonidos\Recargar.wav", False, False)
                Else
                    Engi.Play2D("Sonidos\CargadorVacío.wav", False, False)
                End If
            Case Keys.D0 To Keys.D9
                Dim n As Integer = IIf(e.KeyCode = Keys.D0, 10, e.KeyCode - Keys.D0)
                If Perfil_Armas(1, n) > 0 Then
                    ArmaActual = n
                    Leer(MatArmas(n).nombre & IIf(MatArmas(n).MaxMunición > 0, ", " & Perfil_Armas(0, n) & " de munición", ""), True)
                Else
                    Leer("No tiene esa arma.", True)
                End If
            Case Keys.Enter
                Recoge()
            Case Keys.C
                Brújula()
            Case Keys.Escape
                If BuscaSala(X, Y) = 1 Then
                    Close()
                ElseIf MsgBox("¿Seguro que quiere abandonar la misión?", MsgBoxStyle.YesNo, "Abandonar la misión") = MsgBoxResult.Yes Then
                    OAbortado = True
                    RegresoLegal = False
                    Close()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Un paso en la dirección en que se mira: muros, muebles y enemigos activos lo impiden; un
    ''' ascensor lleva a su pareja.
    ''' </summary>
    Private Sub Avanza()
        Dim NX As Integer = X + DX, NY As Integer = Y + DY
        Dim Sala As Integer
        'La pareja k une las plantas k y k + 1.
        For k As Integer = 0 To UBound(NavePisos) - 1
            If NX = CoorAscensores(0, k) And NY = CoorAscensores(1, k) Then
                X = CoorAscensores(2, k) : Y = CoorAscensores(3, k)
                Leer("El ascensor le lleva a la planta " & k + 1 & ".", True)
                Exit Sub
            ElseIf NX = CoorAscensores(2, k) And NY = CoorAscensores(3, k) Then
                X = CoorAscensores(0, k) : Y = CoorAscensores(1, k)
                Leer("El ascensor le lleva a la planta " & k & ".", True)
                Exit Sub
            End If
        Next
        'Un mueble dice su nombre al topar con él; un muro calla.
        For i As Integer = 1 To UBound(MatMuebles)
            If MatMuebles(i).Sobre(NX, NY) Then
                Leer(MatMuebles(i).Nombre, True)
                Exit Sub
            End If
        Next
        If Ocupado(NX, NY, -1) Then Exit Sub
        X = NX : Y = NY
        If Mapa(X, Y) = 2 Then Engi.Play2D("Sonidos\Puerta.wav", False, False)
        Sala = BuscaSala(X, Y)
        If Sala > 0 And Sala <> SalaActual Then
            SalaActual = Sala
            MatSalas(Sala).Visitada = True
            Leer("Entra en " & MatSalas(Sala).Descrip & ".", True)
        End If
    End Sub

    ''' <summary>
    ''' El primer enemigo activo en la línea en que se mira, al alcance del arma en la mano (0 o menos:
    ''' hasta un muro); -1 si no hay ninguno.
    ''' </summary>
    Private Function EnemigoEnLínea() As Integer
        Dim PX As Integer = X, PY As Integer = Y
        For Paso As Integer = 1 To IIf(MatArmas(ArmaActual).Alcance > 0, MatArmas(ArmaActual).Alcance, Ancho + Alto)
            PX += DX : PY += DY
            If PX < 0 Or PY < 0 Or PX > Ancho Or PY > Alto Then Return -1
            If Mapa(PX, PY) = 1 Then Return -1
            For i As Integer = 0 To UBound(MatEnemigos)
                If MatEnemigos(i).Activo And MatEnemigos(i).eX = PX And MatEnemigos(i).eY = PY Then Return i
            Next
        Next
        Return -1
    End Function

    Private Sub Dispara()
        Dim Blanco As Integer
        With MatArmas(ArmaActual)
            If .Gasta > Perfil_Armas(0, ArmaActual) Then
                Engi.Play2D("Sonidos\CargadorVacío.wav", False, False)
                Exit Sub
            End If
            Perfil_Armas(0, ArmaActual) -= .Gasta
            Blanco = EnemigoEnLínea()
            If Blanco < 0 Then Exit Sub
            'Un daño negativo (lanzamisiles, cinturón G) mata de una vez.
            If .Daño < 0 Then MatEnemigos(Blanco).Vida = 0 Else MatEnemigos(Blanco).Vida -= .Daño
        End With
        If MatEnemigos(Blanco).Vida <= 0 Then
            MatEnemigos(Blanco).Activo = False
            Engi.Play2D("Sonidos\Dies-" & 1 + Int(Rnd() * 3) & ".wav", False, False)
            Misión_EnemigosMat += 1
            Perfil_enemigosMat += 1
        End If
    End Sub

    ''' <summary>
    ''' Enter: el objetivo, el contenido del mueble de enfrente o el bolsillo de un enemigo caído.
    ''' </summary>
    Private Sub Recoge()
        If X = XObjetivo And Y = YObjetivo Then
            OConseguido = True
            Leer("¡Objetivo conseguido! Vuelva a la plataforma espacial.", True)
            Exit Sub
        End If
        For i As Integer = 1 To UBound(MatMuebles)
            If MatMuebles(i).Sobre(X + DX, Y + DY) And MatMuebles(i).Contiene Then
                If Guarda(MatMuebles(i).Contenido) Then MatMuebles(i).Contiene = False
                Exit Sub
            End If
        Next
        For i As Integer = 0 To UBound(MatEnemigos)
            If Not MatEnemigos(i).Activo And MatEnemigos(i).eX = X And MatEnemigos(i).eY = Y And Not MatEnemigos(i).BolsilloVacío Then
                If Guarda(MatEnemigos(i).Bolsillo) Then MatEnemigos(i).BolsilloVacío = True
                Exit Sub
            End If
        Next
    End Sub

    Private Function Guarda(ByVal Objeto As TObjeto) As Boolean
        If Inventario.Count >= 5 Then
            Leer("No puede llevar más de cinco cosas en el inventario.", True)
            Return False
        End If
        Inventario.Add(Objeto)
        perfil_ORecuperados += 1
        Leer("Recoge " & Objeto.Nombre & ".", True)
        Return True
    End Function

    Private Sub Brújula()
        Dim HX As Integer = IIf(OConseguido, XInicio, XObjetivo) - X
        Dim HY As Integer = IIf(OConseguido, YInicio, YObjetivo) - Y
        If BrújulaRota Then
            Leer("La brújula está rota.", True)
        Else
            Leer(IIf(OConseguido, "La plataforma", "El objetivo") & " está a " & Math.Abs(HX) + Math.Abs(HY) & " casillas: " & Math.Abs(HX) & IIf(HX < 0, " a la izquierda", " a la derecha") & " y " & Math.Abs(HY) & IIf(HY < 0, " hacia arriba.", " hacia abajo."), True)
        End If
    End Sub

    ''' <summary>
    ''' Fuera del mapa, un muro, un mueble, el jugador u otro enemigo activo.
    ''' </summary>
    Public Function Ocupado(ByVal X As Integer, ByVal Y As Integer, ByVal Id As Integer) As Boolean
        If X < 0 Or Y < 0 Or X > Ancho Or Y > Alto Then Return True
        If Mapa(X, Y) = 1 Then Return True
        For i As Integer = 1 To UBound(MatMuebles)
            If MatMuebles(i).Sobre(X, Y) Then Return True
        Next
        If X = Me.X And Y = Me.Y Then Return True
        For i As Integer = 0 To UBound(MatEnemigos)
            If i <> Id And MatEnemigos(i).Activo And MatEnemigos(i).eX = X And MatEnemigos(i).eY = Y Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Los pasos de un enemigo oídos desde la celda del jugador, como en BT_GotFocus del complejo.
    ''' </summary>
    Public Sub SonidoGiroAlien(ByVal EX As Integer, ByVal EY As Integer, ByVal Nombre As String)
        Dim Distancia As Double = Math.Sqrt((EX - X) ^ 2 + (EY - Y) ^ 2)
        If Distancia > 10 Then Exit Sub
        Pasos = Engi.Play2D("Sonidos\PasosComplejo.wav", False, True, StreamMode.NoStreaming, False)
        Pasos.Pan = (X - EX) / 10
        Pasos.Volume = 1 - (Distancia / 10)
        Pasos.Paused = False
    End Sub

    ''' <summary>
    ''' Un paso de un Araknobot: hacia el jugador si está en su sala, si no de esquina en esquina de
    ''' su recorrido (DatoAuxiliar cuenta la esquina). Chocar con el jugador le hace DañoContacto.
    ''' </summary>
    Public Sub MueveArac(ByVal Id As Integer)
        Dim HX As Integer, HY As Integer, NX As Integer, NY As Integer
        With MatEnemigos(Id)
            If BuscaSala(X, Y) = .NumSalaContiene Then
                HX = X : HY = Y
            Else
                HX = IIf(.DatoAuxiliar = 0 Or .DatoAuxiliar = 3, .TL.X, .BR.X)
                HY = IIf(.DatoAuxiliar < 2, .TL.Y, .BR.Y)
                If .eX = HX And .eY = HY Then .DatoAuxiliar = (.DatoAuxiliar + 1) Mod 4
            End If
            NX = .eX : NY = .eY
            If .eX <> HX Then NX += Math.Sign(HX - .eX) Else NY += Math.Sign(HY - .eY)
            If NX = .eX And NY = .eY Then Exit Sub
            If NX = X And NY = Y Then
                RecibeDaño(.DañoContacto)
            ElseIf Not Ocupado(NX, NY, Id) Then
                .DirMira = IIf(NX < .eX, 0, IIf(NX > .eX, 2, IIf(NY > .eY, 1, 3)))
                .eX = NX : .eY = NY
                SonidoGiroAlien(NX, NY, .Nombre)
            End If
        End With
    End Sub

    ''' <summary>
    ''' El enemigo Abs(Id) da un paso a una celda libre más lejos del jugador.
    ''' </summary>
    Public Sub AlienHuye(ByVal Id As Integer)
        Id = Math.Abs(Id)
        With MatEnemigos(Id)
            Dim Mejor As Integer = Math.Abs(.eX - X) + Math.Abs(.eY - Y)
            Dim MX As Integer = .eX, MY As Integer = .eY
            For Each D As Point In {New Point(1, 0), New Point(-1, 0), New Point(0, 1), New Point(0, -1)}
                If Math.Abs(.eX + D.X - X) + Math.Abs(.eY + D.Y - Y) > Mejor And Not Ocupado(.eX + D.X, .eY + D.Y, Id) Then
                    Mejor = Math.Abs(.eX + D.X - X) + Math.Abs(.eY + D.Y - Y)
                    MX = .eX + D.X : MY = .eY + D.Y
                End If
            Next
            .eX = MX : .eY = MY
        End With
    End Sub

    ''' <summary>
    ''' El enemigo dispara su arma: no alcanza más allá de su Alcance, ni a través de un muro o de un
    ''' mueble que no deja pasar las balas.
    ''' </summary>
    Public Sub AtaqueAlien(ByVal Id As Integer)
        Dim PX As Integer, PY As Integer
        With MatEnemigos(Id)
            If Math.Abs(.eX - X) + Math.Abs(.eY - Y) > ArmasAlien(.TArma).Alcance Then Exit Sub
            PX = .eX : PY = .eY
            Do
                PX += Math.Sign(X - PX) : PY += Math.Sign(Y - PY)
                If PX = X And PY = Y Then Exit Do
                If Mapa(PX, PY) = 1 Then Exit Sub
                For i As Integer = 1 To UBound(MatMuebles)
                    If MatMuebles(i).Sobre(PX, PY) And Not MatMuebles(i).BalasPasan Then Exit Sub
                Next
            Loop
            RecibeDaño(ArmasAlien(.TArma).Daño)
        End With
    End Sub

    ''' <summary>
    ''' El daño se lleva primero el escudo (que al llegar a 0 rompe la brújula) y el resto la salud.
    ''' </summary>
    Private Sub RecibeDaño(ByVal Daño As Integer)
        If Perfil_escudoActual > 0 Then
            Engi.Play2D("Sonidos\Escudo2.wav", False, False)
            Daño -= Perfil_escudoActual
            Perfil_escudoActual = Math.Max(0, -Daño)
            If Perfil_escudoActual = 0 Then BrújulaRota = True
        End If
        If Daño <= 0 Then Exit Sub
        Perfil_salud -= Daño
        If Perfil_salud > 0 Then
            Engi.Play2D("Sonidos\Grito1.wav", False, False)
        Else
            Engi.Play2D("Sonidos\Grito5.wav", False, False)
            Close()
        End If
    End Sub
End Class
