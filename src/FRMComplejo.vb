' Runs the base hub between missions: eight buttons laid out in a ring act as doors. Each door is
' spoken aloud and placed in stereo with irrKlang when it gets focus, and clicking it fills the
' shared context menu CMS, whose item clicks are dispatched by MenúActual. A chosen mission goes
' through IniciaMisión, which builds the level, shows Form1 modally and times it, then hands the
' outcome to GameOver or Reporte. Reporte can call Ascenso, which refills
' Perfil_MisionesPendientes and may lock the base for a trip. The flags BloqueoOpciones,
' BloqueoViaje and BazarAbierto are shared between handlers and decide what each door does, while
' profile, inventory and score data are read and written directly from outside this class.
Imports IrrKlang
Public Class FRMComplejo
 
    ''' <summary>
    ''' One engine plays every sound of this form; each ISound field below keeps a handle so that a
    ''' sound can be stopped, re-panned or waited on.
    ''' </summary>
    Dim Engi As New ISoundEngine
    ''' <summary>
    ''' Footstep sound of the last focused button, replaced on every focus change.
    ''' </summary>
    Dim SHandler As ISound
    ''' <summary>
    ''' Looping background track, started in Load and stopped in FormClosing; F12 changes its
    ''' volume.
    ''' </summary>
    Dim Musica As ISound
    ''' <summary>
    ''' Takeoff sound, kept so that CMS_ItemClicked can loop until it reports Finished.
    ''' </summary>
    Dim Despegue As ISound
    ''' <summary>
    ''' Voice message of the current button or notice; the old one is stopped before a new one
    ''' starts so two never overlap, and it is waited on while options are locked.
    ''' </summary>
    Dim MsgSound As ISound
    ''' <summary>
    ''' Set from the clicked button's number in BT_click and read by CMS_ItemClicked, which only has
    ''' menu handling for 1, 2, 5 and 8.
    ''' </summary>
    Dim MenúActual As Integer 'El menú actual en que se encuentra el usuario. Determina también a grandes rasgos el contenido del menú CMS que se va a mostrar.
    ''' <summary>
    ''' Indexed by mission code: the two-digit codes in Perfil_MisionesPendientes, such as "07",
    ''' convert to the index, so code 7 reads the eighth entry. Ascenso produces codes 1 to 17.
    ''' </summary>
    Dim Perfiles() As String = {"Misión perfil R7Alpha: Exploración", "Misión perfil OBeta7: Infiltración", "Misión perfil E9Gamma: Eliminación", "Misión perfil E Delta f: Eliminación", "Misión perfil D Iota 7: Destrucción", "Misión perfil Kappa v 3: Destrucción", "Misión perfil O z Lambda: Recuperación", "Misión perfil x mu r: Recuperación", "Misión perfil c nu l: Recuperación", "Misión perfil a csi 3: Recuperación", "Misión perfil Ómicron 3: Entrega", "Misión perfil Pi 4x: destrucción", "Misión perfil 4 ro s : recuperación", "Misión perfil l sigma 9: Captura", "Misión perfil v 6 Tau: Destrucción", "Misión perfil 9 W Ípsilon: Recuperación", "Misión perfil fi z x : caza", "Misión perfil z omega: obtención+ transporte"}
    ''' <summary>
    ''' Filled in the same loop and order as the mission items of CMS, so a clicked item's index
    ''' picks its code here; it is cleared on every door click.
    ''' </summary>
    Dim TiposPerfilMostrados As New List(Of Integer) 'Vector que aloja los tipos de perfil mostrados en el menú para informar de las características de dichos perfiles.
    ''' <summary>
    ''' Cleared by Regateo when the dealer runs out of offers, and set back to True by IniciaMisión
    ''' after each mission.
    ''' </summary>
    Dim BazarAbierto As Boolean = True 'Indica si el usuario se presenta a negociar en horas autorizadas.
    ''' <summary>
    ''' Set by Ascenso at ranks 5 and 10. While it is True only door 2 opens, and its single item
    ''' starts the trip, which clears the flag.
    ''' </summary>
    Dim BloqueoViaje As Boolean = False
    ''' <summary>
    ''' True while a blocking sound is waited on with DoEvents. During that time BT_click ignores
    ''' clicks, and Bt_KeyDown only lets Escape, Space or Enter stop MsgSound.
    ''' </summary>
    Dim BloqueoOpciones As Boolean = False
    ''' <summary>
    ''' TiempoInicio and TiempoFin bracket the modal Form1; their difference, TiempoTotal, gives
    ''' Reporte the time it shows and the speed bonus.
    ''' </summary>
    Dim TiempoInicio As DateTime
    Dim TiempoFin As DateTime
    Dim TiempoTotal As TimeSpan
    ''' <summary>
    ''' All eight door buttons in creation order; the first one is also kept on its own in BotónAux.
    ''' </summary>
    Dim Botones As New List(Of Button)
    Dim BotónAux As New Button

    Public Sub New()
        InitializeComponent()
        ' Registered once here, not through Handles, so each menu click runs CMS_ItemClicked a
        ' single time.
        AddHandler CMS.ItemClicked, AddressOf CMS_ItemClicked
    End Sub

    Private Sub FRMComplejo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only the music is stopped; the start menu form is then shown again, which is also how
        ' Cargar partida, GameOver and the rank 0 expulsion return to it.
        Musica.Stop()
        FRMMenuIni.Show()
    End Sub
    Private Sub FRMComplejo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F12 Then
            ' Each press moves the music volume by 0.1: Shift+F12 lowers it and F12 alone raises
            ' it.
            If e.Shift Then Musica.Volume -= 0.1 Else Musica.Volume += 0.1
        End If
    End Sub 'Subir o bajar el volúmen

    Private Sub FRMComplejo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' CreaBotones must run first, because ColocaBotones finds the buttons by their names BT1
        ' to BT8.
        CreaBotones()
        ColocaBotones()
        ' The track is started looped and paused so that its volume is set before anything is
        ' heard; Paused = False then starts it.
        Musica = Engi.Play2D("Música\02.mp3", True, True)
        Musica.Volume = 0.5
        Musica.Paused = False
    End Sub
    ''' <summary>
    ''' Draws a large ellipse centred in the form and a smaller one sharing its top-left corner, as
    ''' a backdrop behind the buttons.
    ''' </summary>
    Private Sub FRMComplejo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim Alto As Integer
        Dim Ancho As Integer
        Dim A As Graphics
        Dim F As Graphics
        Dim PincelEliasV As SolidBrush = New SolidBrush(Color.MidnightBlue)
        Dim PincelEliasR As SolidBrush = New SolidBrush(Color.Silver)
        A = Me.CreateGraphics
        F = Me.CreateGraphics
        Ancho = 600 : Alto = 550
        ' Centring uses the outer form size; for example, an 800 by 650 form gives PosX 100 and
        ' PosY 50.
        Dim PosX As Integer = (Me.Width - Ancho) / 2
        Dim PosY As Integer = (Me.Height - Alto) / 2

        A.FillEllipse(PincelEliasV, New Rectangle(PosX, PosY, Ancho, Alto))

        ' Only the size changes, so the second ellipse starts at the same PosX and PosY as the
        ' first.
        Ancho = 200 : Alto = 320

        F.FillEllipse(PincelEliasR, New Rectangle(PosX, PosY, Ancho, Alto))
        ' Both Graphics objects and both brushes are released on every paint.
        A.Dispose()
        F.Dispose()
        PincelEliasV.Dispose()
        PincelEliasR.Dispose()
    End Sub

    Private Sub CreaBotones()
        ' Entry 0 is empty so that each text's index equals the number in the button name, BT1 to
        ' BT8.
        Dim TextosBotones() As String = {"", "Iniciar nueva misión", "Alojamientos", "Sala de trofeos", "Armería", "Desguace estelar", "Taller de reparaciones", "Hospital de El proyecto", "Opciones"}
        Dim Boton As Button

        ' The first button is built separately into the BotónAux field; the loop below makes the
        ' other seven with the same settings.
        With BotónAux
            .AutoSizeMode = AutoSizeMode.GrowAndShrink
            .AutoSize = True
            .Text = TextosBotones(1)
            .Enabled = True
            .Visible = True
            .BackColor = Color.Silver
            ' Every door shares the same three handlers, which recover the door number from the
            ' last character of the Name.
            AddHandler .Click, AddressOf BT_click
            AddHandler .GotFocus, AddressOf BT_GotFocus
            AddHandler .KeyDown, AddressOf Bt_KeyDown
            ' The name is the key: ColocaBotones and all the handlers read it, and one-digit
            ' numbers keep Strings.Right(Name, 1) valid.
            .Name = "BT1"
            Botones.Add(BotónAux)
            Me.Controls.Add(BotónAux)
        End With
        ' X runs from 2 to 8 so that each button's name and text index match.
        For X As Integer = 2 To 8
            Boton = New Button

            With Boton
                .AutoSizeMode = AutoSizeMode.GrowAndShrink
                .AutoSize = True
                .Text = TextosBotones(X)
                .Enabled = True
                .Visible = True
                .BackColor = Color.Silver
                AddHandler .Click, AddressOf BT_click
                AddHandler .GotFocus, AddressOf BT_GotFocus
                AddHandler .KeyDown, AddressOf Bt_KeyDown
                .Name = "BT" & X
                Botones.Add(Boton)
                Me.Controls.Add(Boton)
            End With
        Next
    End Sub
    Private Sub ColocaBotones()
        Dim X As Integer
        Dim Y As Integer
        Dim Botón As Control

        For W As Integer = 1 To 8
            ' Choose picks the W-th value, placing the doors clockwise around a ring centred near
            ' X 400, Y 284: BT1 at the top (400, 100), BT3 at the right (600, 284), BT5 at the
            ' bottom (400, 468) and BT7 at the left (200, 284).
            X = Choose(W, 400, 540, 600, 540, 400, 260, 200, 260)
            Y = Choose(W, 100, 192, 284, 376, 468, 376, 284, 192)
            Botón = Me.Controls("BT" & W)
            ' X is the intended centre, so half of the button's current Width is taken off to get
            ' its left edge.
            Botón.Left = X - (Botón.Width / 2)
            Botón.Top = Y
            Botón = Nothing
        Next
    End Sub

    Private Sub BT_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim X As Integer = 0
        Dim Y As Integer = 0
        Dim Boton As Button = sender
        Dim MsgNum As Integer = 0

        ' The door name is read aloud first; the sounds below are positioned from the button's
        ' place on the form.
        Leer(Boton.Text, False)
        ' X is the horizontal centre of the button, and Y is its top flipped so that higher
        ' buttons get larger values.
        X = Boton.Left + (Boton.Width / 2)
        Y = Boton.Top
        Y = 600 - Y
        SHandler = Engi.Play2D("Sonidos\PasosComplejo.wav", False, True, StreamMode.NoStreaming, False)
        ' Pan is 0 for a button centred at X 400 and grows with distance from it: X 200 gives 0.8
        ' and X 600 gives -0.8.
        SHandler.Pan = (400 - X) / 250
        ' Since Y is 600 minus Top, this equals Top / 600: the top door (Top 100) plays at about
        ' 0.17 and the bottom one (Top 468) at 0.78.
        SHandler.Volume = 1 - (Y / 600)
        SHandler.Paused = False

        ' The door number selects the message file, so names BT1 to BT8 play MsgC1 to MsgC8.
        MsgNum = Strings.Right(Boton.Name, 1)
        ' Stopping the previous message is wrapped so that a failure there does not prevent the
        ' new one from playing.
        Try
            If MsgSound IsNot Nothing Then MsgSound.Stop()
        Catch ex As Exception

        End Try
        MsgSound = Engi.Play2D("Mensajes\MsgC" & MsgNum & ".wav", False, True)
        ' The divisor is larger than for the footsteps, so the message is panned less: X 600 gives
        ' about -0.29.
        MsgSound.Pan = (400 - X) / 700 '1400/2
        MsgSound.Paused = False
    End Sub
    Private Sub Bt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' sender is late bound here; ID is the last digit of the button name.
        Dim ID As Integer = Strings.Right(sender.name, 1)

        ' While a blocking sound plays, only Escape, Space or Enter do anything, and what they do
        ' is stop MsgSound; the Despegue wait uses its own handle and is not touched.
        If BloqueoOpciones Then
            If MsgSound IsNot Nothing Then
                If e.KeyCode = Keys.Escape Or e.KeyCode = Keys.Space Or e.KeyCode = Keys.Enter Then
                    MsgSound.Stop()
                End If
            End If
        Else

            ' F1 gives spoken help for the focused door.
            If e.KeyCode = Keys.F1 Then
                ' Rank 0 may only use door 1, so the other doors answer with the same MsgNm
                ' message that BT_click plays.
                If Perfil_Rango = 0 And ID > 1 Then
                    If MsgSound IsNot Nothing Then MsgSound.Stop()
                    MsgSound = Engi.Play2D("Mensajes\MsgNm.wav", False, False)
                Else
                    Select Case ID
                        Case 1
                            Leer("Permite entrar en acción, eligiendo la siguiente misión a realizar.", False)
                        Case 2
                            Leer("Le permitirá revisar sus posesiones, comprobar su estado físico, y descansar durante los largos viajes intergalácticos.", False)
                        Case 3
                            Leer("Aquí podrá recordar el historial de los mejores héroes en la historia de ""El proyecto"".", False)
                        Case 4
                            Leer("Cuando tenga suficientes créditos, aquí podrá adquirir nuevas armas, o un escudo más resistente, si las que recibió al ser admitido no le parecen suficientes.", False)
                        Case 5
                            Leer("si en sus misiones recoge algunos objetos y tiene la suerte de que no sean reclamados por el alto mando, quizá pueda obtener un buen precio por ellos regateando aquí.", False)
                        Case 6
                            Leer("Muy sencillo: aquí podrá reparar su escudo y sus armas si resultan dañados. Esto consumirá también parte de los créditos que vaya ganando.", False)
                        Case 7
                            Leer("¿Ha sufrido heridas durante su último trabajo? Pase por aquí antes de aventurarse en nuevas misiones.", False)
                        Case 8
                            Leer("Permite guardar la partida, recuperar partidas guardadas, y salir del juego.", False)
                    End Select
                End If
            End If
        End If
    End Sub
    Private Sub BT_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ID As Integer 'La opción de menú elegida, o lo que es lo mismo, el Boton pulsado
        Dim Datos As String = ""
        Dim Campos() As String
        Dim Contador As Integer
        Dim DatoAUsar As String
        Dim Respuesta As String
        Dim CuantosCréditosUsa As Integer

        ' Locked while a blocking sound plays, which also covers clicks that DoEvents lets through
        ' during those waits.
        If BloqueoOpciones Then Exit Sub
        ' MenúActual is set before any early exit, so a later menu click is read against this
        ' door.
        ID = Strings.Right(sender.name, 1)
        MenúActual = ID

        CMS.AccessibleName = "Elija una opción"
        ' The menu and its parallel code list are emptied first so that no item from an earlier
        ' door survives.
        CMS.Items.Clear()
        TiposPerfilMostrados.Clear()

        ' This check comes before the travel lock, so a rank 0 player hears MsgNm rather than the
        ' travel notice.
        If Perfil_Rango = 0 And ID > 1 Then
            If MsgSound IsNot Nothing Then MsgSound.Stop()
            MsgSound = Engi.Play2D("Mensajes\MsgNm.wav", False, False)
            Exit Sub
        End If
        ' While a trip is pending, only Alojamientos (door 2) opens.
        If BloqueoViaje And ID <> 2 Then
            Leer("Esa puerta está cerrada. Un mensaje repite insistentemente por la megafonía: Diríjanse a sus alojamientos para poder iniciar el despegue.", False)
            Exit Sub
        End If

        Select Case ID
            Case 1  'Iniciar nueva misión
                ' An empty pending list, for example after Ascenso ends the run at low difficulty,
                ' leaves nothing to play.
                If Perfil_MisionesPendientes = "" Then
                    Leer("No hay misiones disponibles para usted. Salga del juego e inicie una nueva partida.", False)
                    MsgBox("No hay misiones disponibles para usted. Salga del juego e inicie una nueva partida.", , "No hay misiones disponibles.")
                    Exit Sub
                End If

                ' At rank 0 the MsgIm briefing plays first; DoEvents keeps the form responsive
                ' while BloqueoOpciones holds the other doors shut.
                If Perfil_Rango = 0 Then
                    MsgSound = Engi.Play2D("Mensajes\MsgIm.wav", False, False)
                    BloqueoOpciones = True
                    Do Until MsgSound.Finished
                        Application.DoEvents()
                    Loop
                    BloqueoOpciones = False
                    CMS.AccessibleName = "Elija una misión"
                End If

                'Menú 1: Elección de misión.
                'Se carga el vector con las misiones disponibles para el usuario.
                Campos = Split(Perfil_MisionesPendientes, "|")
                ' The list ends with "|", so Split leaves an empty last entry: "07|01|" gives
                ' "07", "01", "" and this line trims it to two entries.
                If "" = Campos(UBound(Campos)) Then ReDim Preserve Campos(UBound(Campos) - 1)

                For Contador = 0 To UBound(Campos)
                    ' Items are numbered from 1 and titled from Perfiles using the code, which
                    ' converts from its two-digit text.
                    CMS.Items.Add((Contador + 1) & ". " & Perfiles(Campos(Contador)))
                    ' Added in the same order as the items above, which keeps the index alignment
                    ' that CMS_ItemClicked relies on.
                    TiposPerfilMostrados.Add(Campos(Contador))
                    CMS.Show()
                Next
            Case 2 'Alojamientos
                CMS.Items.Clear()
                ' With a trip pending, the room offers only the single item that starts takeoff,
                ' and CMS_ItemClicked treats any item as that one.
                If BloqueoViaje Then
                    CMS.Items.Add("Tumbarse en la litera y pulsar el botón de ""Listo para viajar"" ")
                    CMS.Show()
                    Exit Sub
                Else
                    ' Order matters, because CMS_ItemClicked reads these items by index 0 to 4.
                    CMS.Items.Add("Ver puntuación")
                    CMS.Items.Add("Ver historial de misiones")
                    CMS.Items.Add("Ver Objetos")
                    CMS.Items.Add("Recolocar objetos")
                    CMS.Items.Add("Ver estado actual")
                End If
            Case 3 'Sala de trofeos
                Datos = "Mejores puntuaciones: " & vbNewLine

                ' Shows the six entries, indexes 0 to 5, of the high score table kept in
                ' puntNombres and PuntPuntos, the same table that GameOver updates.
                For Contador = 0 To 5
                    Datos &= puntNombres(Contador) & ": " & PuntPuntos(Contador) & " puntos" & vbNewLine
                Next
                Leer(Datos, False)
                MsgBox(Datos)
            Case 4 'Armería
                DlgArmería.Show()
            Case 5 'Bazar
                ' Closed after a failed haggle in Regateo, until the next mission returns.
                If BazarAbierto = False Then
                    MsgBox("El desguace ha cerrado sus puertas por el día de hoy. Vuelva mañana.", , "Desguace estelar")
                    Exit Sub
                End If
                MenúActual = 5
                CMS.Items.Clear()
                ' Inventory names come first, then those in the store; Regateo searches in the
                ' same order, so with duplicate names the inventory copy is the one sold.
                For Contador = 0 To Inventario.Count - 1
                    CMS.Items.Add(Inventario.Item(Contador).Nombre)
                Next

                For Contador = 0 To Almacén.Count - 1
                    CMS.Items.Add(Almacén.Item(Contador).Nombre)
                Next
                ' The menu is only shown when there is at least one item; the shared display at
                ' the end of this method shows it again at the form centre.
                If CMS.Items.Count > 0 Then
                    MsgBox("Bienvenido a mi establecimiento. Elija lo que desea vender, y negociaremos su precio.", , "Bazar estelar")
                    CMS.Show()
                Else
                    MsgBox("Me temo que no tiene nada que pueda vender aquí. Cuando recoja algún objeto durante una misión y desee cambiarlo por unos buenos créditos, no dude en volver.", , "Bazar estelar")
                End If
            Case 6 'Taller
                ' Repair only runs when the shield is below its maximum and the player has some
                ' credits.
                If Perfil_escudoActual = Perfil_EscudoMax Then
                    Leer("Su escudo está en perfecto estado y no necesita reparaciones. Vuelva cuando quiera.", False)
                Else
                    If Perfil_Créditos = 0 Then
                        Leer("En este momento no tiene créditos para invertir en la reparación de su escudo. Vuelva cuando quiera.", False)
                        Exit Sub
                    End If
                    Respuesta = ""
                    ' Each shield point costs 3 credits.
                    DatoAUsar = "Su escudo tiene un nivel de energía de " & Perfil_escudoActual & " de un máximo de " & Perfil_EscudoMax & " puntos. Recuperar un punto de carga tiene un coste de 3 créditos, y usted tiene actualmente " & Perfil_Créditos & " créditos en su cuenta. ¿Cuántos créditos desea invertir en reparar su escudo?"

                    Leer(DatoAUsar, False)
                    Respuesta = InputBox(DatoAUsar)

                    ' Val gives 0 for an empty or cancelled InputBox and for non-numeric text, so
                    ' those cases all cancel, as does a negative amount.
                    If Val(Respuesta) <= 0 Then
                        Leer("Cancelado", False)
                        Exit Sub
                    End If
                    ' An amount above the credit balance refuses the whole request rather than
                    ' spending what is available.
                    If Val(Respuesta) > Perfil_Créditos Then
                        Leer("No tiene tantos créditos", False)
                        Exit Sub
                    End If
                    ' Despite its name, this holds shield points: the credits divided by 3 and
                    ' rounded down, so 20 credits buy 6 points and amounts of 1 or 2 buy none.
                    CuantosCréditosUsa = Val(Respuesta) \ 3
                    If CuantosCréditosUsa * 3 > Perfil_Créditos Then CuantosCréditosUsa = Perfil_Créditos \ 3
                    ' Capped at the missing points: with shield 95 of 100, an offer of 50 credits
                    ' gives 16 points, cut to 5, so only 15 credits are charged.
                    If Perfil_escudoActual + CuantosCréditosUsa > Perfil_EscudoMax Then CuantosCréditosUsa = Perfil_EscudoMax - Perfil_escudoActual
                    Perfil_escudoActual += CuantosCréditosUsa
                    Perfil_Créditos -= (CuantosCréditosUsa * 3)
                    Leer("finalmente invierte " & (CuantosCréditosUsa * 3) & " créditos en la reparación de su escudo, que queda con una carga de " & Perfil_escudoActual & " puntos de un máximo de " & Perfil_EscudoMax & " puntos.", False)
                    ' BrújulaRota is cleared whenever this repair branch is carried out.
                    BrújulaRota = False
                End If
            Case 7 'Hospital
                Hospital()
            Case 8 'Salir de la partida
                MenúActual = 8
                CMS.Items.Clear()
                ' Index 0 saves, 1 loads and 2 quits, as CMS_ItemClicked reads them.
                CMS.Items.Add("Guardar partida")
                CMS.Items.Add("Cargar partida")
                CMS.Items.Add("Salir de la partida")
        End Select
        ' Doors that only speak or open a dialog add no items, so no menu appears for them;
        ' otherwise the menu opens at the form centre.
        If CMS.Items.Count > 0 Then CMS.Show(Me, New Point(Me.Width / 2, Me.Height / 2))
    End Sub

    Private Sub fijaTamañoNave()
        ' The rank decides how many entries NavePisos has and each value: one entry for ranks 0 to
        ' 5, two for 6 to 10 and three from 11 up, with ranks above 15 getting the same as 15.
        ' IniciaMisión sizes salasPiso and CoorAscensores from its upper bound, so this must run
        ' first.
        Select Case Perfil_Rango
            Case 0
                ReDim NavePisos(0)
                NavePisos(0) = 3
            Case 1
                ReDim NavePisos(0)
                NavePisos(0) = 3
            Case 2
                ReDim NavePisos(0)
                NavePisos(0) = 4
            Case 3
                ReDim NavePisos(0)
                NavePisos(0) = 4
            Case 4
                ReDim NavePisos(0)
                NavePisos(0) = 5
            Case 5
                ReDim NavePisos(0)
                NavePisos(0) = 5
            Case 6
                ReDim NavePisos(1)
                NavePisos(0) = 3
                NavePisos(1) = 2
            Case 7
                ReDim NavePisos(1)
                NavePisos(0) = 3
                NavePisos(1) = 2
            Case 8
                ReDim NavePisos(1)
                NavePisos(0) = 3
                NavePisos(1) = 3
            Case 9
                ReDim NavePisos(1)
                NavePisos(0) = 4
                NavePisos(1) = 3
            Case 10
                ReDim NavePisos(1)
                NavePisos(0) = 4
                NavePisos(1) = 4
            Case 11
                ReDim NavePisos(2)
                NavePisos(0) = 4
                NavePisos(1) = 2
                NavePisos(2) = 4
            Case 12
                ReDim NavePisos(2)
                NavePisos(0) = 4
                NavePisos(1) = 3
                NavePisos(2) = 4
            Case 13
                ReDim NavePisos(2)
                NavePisos(0) = 5
                NavePisos(1) = 2
                NavePisos(2) = 5
            Case 14
                ReDim NavePisos(2)
                NavePisos(0) = 5
                NavePisos(1) = 4
                NavePisos(2) = 5
            Case 15
                ReDim NavePisos(2)
                NavePisos(0) = 5
                NavePisos(1) = 5
                NavePisos(2) = 5
            Case Else
                ReDim NavePisos(2)
                NavePisos(0) = 5
                NavePisos(1) = 5
                NavePisos(2) = 5
        End Select
    End Sub
    Private Sub Reporte()
        Dim Texto As String
        Dim Auxiliar As Integer

        ' Walks backwards so that RemoveAt does not shift items not yet visited; every Bloqueado
        ' item is dropped before the report.
        For z As Integer = Inventario.Count - 1 To 0 Step -1
            With Inventario.Item(z)
                If .Bloqueado Then Inventario.RemoveAt(z)
            End With
        Next

        Texto = ""
        ' The report is titled by the mission's profile; IniciaMisión stores the code as the only
        ' entry of TiposODisponibles.
        Texto = Perfiles(TiposODisponibles(0)) & "." & vbNewLine

        Texto &= "Ejecutor: " & Rangos(Perfil_Rango) & " " & Perfil_Nombre & vbNewLine & "Resultado: " & "Misión " & IIf(OConseguido, "Completada.", "no completada.") & vbNewLine & "Otros datos: " & vbNewLine
        Texto &= "Enemigos eliminados: " & Misión_EnemigosMat & ". " & vbNewLine
        ' Only Minutes and Seconds are shown, so any whole hours are left out of the text.
        Texto &= "Tiempo empleado: " & TiempoTotal.Minutes & "minutos y " & TiempoTotal.Seconds & " segundos ." & vbNewLine
        Texto &= vbNewLine & "Nuevas órdenes: " & vbNewLine
        ' Rank 0 is the entry test: failure closes the form, and success promotes straight away.
        If Perfil_Rango = 0 Then

            If OConseguido = False Then
                Texto &= "Expulsión inmediata del aspirante de las instalaciones de ""El proyecto"". "
                Leer("Reporte de la misión: " & Texto, False)
                MsgBox(Texto, , "Reporte de la misión")
                Engi.Play2D("Mensajes\MsgGo2.wav", False, False)
                ' Waits for the farewell message to end before closing, since closing returns to
                ' the start menu.
                Do
                Loop Until Engi.IsCurrentlyPlaying("Mensajes\MsgGo2.wav") = False
                Me.Close()
                Exit Sub
            Else
                Texto &= "Admisión del aspirante en ""El proyecto"" y ascenso al grado de soldado. " & vbNewLine & "Bienvenido soldado " & Perfil_Nombre & "."
                Leer("Reporte de la misión: " & Texto, False)
                MsgBox(Texto, , "Reporte de la misión")
                Ascenso()
            End If
        Else
            If OConseguido = False Then
                ' Failure at rank 1 or higher leaves the mission in the pending list and charges a
                ' penalty.
                Perfil_NumMisionesNoCompletadas += 1
                Texto = Texto & Rangos(Perfil_Rango) & Perfil_Nombre & ", "
                ' Int(Rnd() * 5) is 0 to 4, so Auxiliar is 1 to 5 and picks one of the five
                ' remarks.
                Auxiliar = 1 + Int(Rnd() * 5)
                Texto &= Choose(Auxiliar, "su actuación nos ha dejado muy decepcionados, así que", "su actuación ha sido realmente poco profesional, así que", "Ha demostrado ser muy poco eficiente a la hora de entrar en acción, así que", "lamentable es el mejor calificativo que se puede aplicar a su actuación de hoy, de modo que", "esperamos que no vuelva a tener un comportamiento tan desastroso como el de hoy, de manera que")
                If Perfil_salud < 100 Then Texto &= ", vaya a que le curen sus heridas y"
                Texto &= " recupérese rápido porque esa misión aún está pendiente de ser cumplida."

                ' The base penalty is 100 per rank plus one. At rank 3 that is 400: a legal return
                ' charges Int(400 * 0.2) = 80, an illegal one charges Int(400 * 1.1) = 440, and an
                ' aborted mission adds 400 to either.
                Auxiliar = 100 * (1 + Perfil_Rango)
                If RegresoLegal Then
                    Auxiliar = Int(Auxiliar * 0.2)
                    Texto &= " Le notificamos que se le han descontado " & Auxiliar & " créditos en concepto de los gastos que ha ocasionado al proyecto."
                    If OAbortado Then
                        Texto &= " Además se le ha puesto una multa de " & 100 * (1 + Perfil_Rango) & " créditos por su desobediencia a las órdenes. Esperamos que no vuelva a hacerlo."
                        Auxiliar += 100 * (1 + Perfil_Rango)
                    End If
                    ' The same amount comes off both credits and points.
                    Perfil_Créditos -= Auxiliar : Perfil_Puntos -= Auxiliar
                Else
                    Auxiliar = Int(Auxiliar * 1.1)
                    Texto &= "Le notificamos que,por su incumplimiento de la misión, unido a la forma irregular en que ha regresado a la base, recibirá una sanción de " & Auxiliar & " créditos, que se descontarán de su cuenta."
                    If OAbortado Then
                        Texto &= " Además se le ha puesto una multa de " & 100 * (1 + Perfil_Rango) & " créditos por su desobediencia a las órdenes. Esperamos que no vuelva a hacerlo."
                        Auxiliar += 100 * (1 + Perfil_Rango)
                    End If
                    Perfil_Créditos -= Auxiliar : Perfil_Puntos -= Auxiliar
                End If
                Leer("Reporte de la misión: " & Texto, False)
                MsgBox(Texto, , "Reporte de la misión")
            Else
                'Al conseguir el objetivo concreto...
                If Perfil_Rango < 15 Then
                    'La misión completada se da por hecha y se borra de los pendientes.
                    Perfil_MisionesPendientes = Replace(Perfil_MisionesPendientes, Format$(TipoObjetivo, "00") & "|", "", 1, 1)
                End If
                ' The reward is 100 per rank plus one, for example 500 at rank 4. Before it, the
                ' first occurrence of the code with its "|" is removed from the pending list (7
                ' becomes "07|"); only one is removed because Ascenso may draw the same code
                ' several times. At rank 15 and above nothing is removed, so the list never
                ' empties and Ascenso is not reached again from here.
                Perfil_Créditos += 100 * (1 + Perfil_Rango)

                Texto &= "¡Felicidades " & Rangos(Perfil_Rango) & Perfil_Nombre & "!, "
                Auxiliar = 1 + Int(Rnd() * 5)
                Texto &= Choose(Auxiliar, "ha llevado a cabo su misión de manera muy satisfactoria.", "ha cumplido plenamente los objetivos de su misión.", "Ha demostrado ser realmente efectivo cuando entra en acción.", "Su actuación de hoy ha sido realmente brillante.", "Una ejecución de las órdenes que raya en la perfección. siga así.")
                'Dependiendo del tiempo empleado en llegar al objetivo, se da un plus de créditos.
                If Int(TiempoTotal.TotalSeconds) < DatoDistancia Then
                    ' Bonus for finishing in fewer seconds than DatoDistancia: with DatoDistancia
                    ' 300, 240 seconds and rank 4, it gives 60 * 1.4 = 84 credits, and a tenth of
                    ' that in points.
                    Auxiliar = (DatoDistancia - Int(TiempoTotal.TotalSeconds)) * (1 + Perfil_Rango / 10)
                    Texto &= " Por su eficiencia en llevar a cabo esta misión en concreto va a recibir además un bonus de " & Auxiliar & " créditos. Enhorabuena."
                    Perfil_Créditos += Auxiliar : Perfil_Puntos += Auxiliar / 10
                End If

                ' An empty list after the removal above means every assigned mission is done,
                ' which triggers promotion.
                If Perfil_MisionesPendientes <> "" Then
                    Texto &= " Ahora puede tomarse un pequeño descanso y recuperar fuerzas hasta que esté listo para una nueva misión."
                Else
                    Texto &= " Su desempeño durante las últimas misiones le han hecho merecer un nuevo ascenso."
                End If
                Leer("Reporte de la misión: " & Texto, False)
                MsgBox(Texto, , "Reporte de la misión")

                If Perfil_MisionesPendientes = "" Then Ascenso()
            End If
        End If

    End Sub
    Private Sub Ascenso()
        Dim Texto As String = ""
        Dim Contador As Integer
        Dim Local As New List(Of Integer)
        Dim Numero As Integer
        Dim Cadena As String

        ' With difficulty below 2 the run stops at rank 4: the list is emptied so that door 1 then
        ' reports no missions, and no rank is added.
        If Perfil_Rango >= 4 And Dificultad < 2 Then
            Perfil_MisionesPendientes = ""
            Texto = "Aquí terminan las pruebas. Hasta ahora ha ido superando las misiones que se le han encomendado, pero usted sabía que había pedido hacer misiones más fáciles de lo normal, " & "y que eso no iba a durar para siempre. " & "Si ya se siente preparado, vuelva a entrar en ""El proyecto""  desde el principio, y ahora no sea miedoso y elija, al menos, la dificultad normal, y podrá progresar hasta lo más alto. De todas maneras, gracias por los servicios prestados."
            Leer(Texto, False)
            MsgBox(Texto)
        Else
            ' Each promotion adds one rank, 1000 points and 0.1 difficulty before the new rank's
            ' mission list is built.
            Perfil_Rango += 1
            Perfil_Puntos += 1000
            Dificultad += 0.1
            ' Each case rebuilds Perfil_MisionesPendientes as two-digit codes each followed by
            ' "|", usually one fixed code plus several draws from Local. Draws are made with
            ' replacement, so a code can appear more than once and must then be completed that
            ' many times.
            Select Case Perfil_Rango
                Case 1 'Soldado Raso. 1000 puntos.
                    ' Rank 1 sets credits to 200 instead of adding to them; it also restores
                    ' shield and health and starts the mission count at 1.
                    Perfil_Créditos = 200
                    Perfil_escudoActual = 100
                    Perfil_EscudoMax = 100
                    Perfil_NumMisionesRealizadas = 1
                    Perfil_MisionesPendientes = ""
                    Perfil_salud = 100

                    Texto = "¡Enhorabuena! Ya es un soldado de ""El proyecto"". Con este ascenso, además de una gratificación en forma de 200 créditos, recibirá todo lo necesario para trabajar en nuestra organización: el traje, el escudo, un par de armas, y la curación de las posibles heridas que haya podido subrir durante la prueba de acceso. Buena suerte, y cuando esté listo, encontrará  nuevas misiones aguardándole."
                    Local.Clear()
                    Local.Add(1)
                    Local.Add(6)
                    Local.Add(8)

                    For Contador = 1 To 3
                        ' Int(Rnd() * Count) picks an index from 0 to Count - 1; three draws from
                        ' 1, 6 and 8 can give "06|01|06|".
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                Case 2 'Soldado de primera : 2000 puntos
                    ' Rank 2 always includes code 07 plus one random code.
                    Perfil_MisionesPendientes = "07|"
                    Local.Clear()
                    Local.Add(1)
                    Local.Add(6)
                    Local.Add(8)

                    Numero = Int(Rnd() * Local.Count)
                    Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                    Perfil_MisionesPendientes &= Cadena & "|"

                    Texto = "¡Enhorabuena! Ya es un soldado de primera de ""El proyecto"". Le espera una misión que probará si tiene el temple necesario para seguir adelante, y otra como las que realizan los soldados rasos, y cuando las cumpla podrá volver a promocionar. Ánimo y adelante."
                Case 3 'Cabo : 3000 puntos
                    Perfil_MisionesPendientes = ""
                    Local.Clear()
                    Local.Add(1)
                    Local.Add(5)
                    Local.Add(6)
                    Local.Add(7)
                    For Contador = 1 To 4
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next

                    Texto = "Felicidades. Queda ascendido al rango de cabo de "" el proyecto"". Esperamos que haga honor a él completando las misiones que le esperan."
                Case 4 'Sargento segundo : 4000 puntos
                    Perfil_MisionesPendientes = ""
                    Local.Clear()
                    Local.Add(4)
                    Local.Add(5)
                    Local.Add(7)
                    Local.Add(8)
                    For Contador = 1 To 4
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Enhorabuena.Está realizando una gran labor para nuestros intereses y si sigue así seguro que llega a lo más alto, sargento segundo " & Perfil_Nombre
                Case 5 'Sargento primero.: 5000 puntos
                    Perfil_MisionesPendientes = ""
                    Local.Clear()
                    Local.Add(2)
                    Local.Add(4)
                    Local.Add(6)
                    Local.Add(7)
                    For Contador = 1 To 4
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Mi más sincera enhorabuena. Desde que llegó al proyecto sus éxitos han venido uno detrás de otro y esperamos que continúe así. Felicitaciones, sargento primero " & Perfil_Nombre & ". "
                    ' Rank 5 moves the base to race 2 and locks travel; the notice after the
                    ' switch sends the player to the quarters.
                    Perfil_RazaEnemActual = 2
                    BloqueoViaje = True
                Case 6 'Subteniente : 6000 puntos
                    Perfil_MisionesPendientes = "09|"
                    Local.Clear()
                    Local.Add(1)
                    Local.Add(2)
                    Local.Add(4)
                    Local.Add(5)
                    For Contador = 1 To 4
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Por el presente acto queda ascendido al rango de subteniente, señor " & Perfil_Nombre & ". Esperamos que siga progresando como hasta ahora, y que demuestre la responsabilidad que se espera de alguien como usted al realizar las misiones que se le encomendarán desde este momento en adelante."
                Case 7 'Teniente: 7000 puntos
                    Perfil_MisionesPendientes = "10|"
                    Local.Clear()
                    Local.Add(4)
                    Local.Add(5)
                    Local.Add(7)
                    Local.Add(8)
                    Local.Add(9)
                    For Contador = 1 To 5
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Es para mi un honor entregar hoy el acta de nombramiento al teniente " & Perfil_Nombre & ", que desde su ingreso en esta organización ha demostrado una y otra vez su capacidad, su valor y su sentido del honor. Esperamos que siga trabajando para "" el proyecto"" tan duro como lo ha hecho hasta ahora."
                Case 8 'Capitán segundo: 8000 puntos.
                    Perfil_MisionesPendientes = "11|"
                    Local.Clear()
                    Local.Add(2)
                    Local.Add(3)
                    Local.Add(5)
                    Local.Add(7)
                    Local.Add(10)
                    For Contador = 1 To 5
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Los galones que hoy se le entregan, capitán segundo " & Perfil_Nombre & ", son tan solo una pequeña muestra del gran trabajo que ha realizado llevando a cabo las misiones acometidas, y haciéndolo siempre con esfuerzo y eficacia. Enhorabuena."
                Case 9 'Capitán primero : 9000 puntos
                    Perfil_MisionesPendientes = "12|"
                    Local.Clear()
                    Local.Add(2)
                    Local.Add(4)
                    Local.Add(5)
                    Local.Add(6)
                    Local.Add(9)
                    For Contador = 1 To 6
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Capitán primero " & Perfil_Nombre & ", es la forma en que todos deberán dirigirse a usted. El honor que supone recibir este nombramiento es poco para usted en comparación con el esfuerzo que ha realizado para llegar aquí. Enhorabuena."
                Case 10 'Comandante: 10000 puntos.
                    Perfil_MisionesPendientes = "14|"
                    Local.Clear()
                    Local.Add(4)
                    Local.Add(7)
                    Local.Add(9)
                    Local.Add(10)
                    For Contador = 1 To 6
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Al firmar su nombramiento como mayor de ""el proyecto"", señor " & Perfil_Nombre & ", no he podido dejar de recordar sus anteriores ascensos y el gran trabajo que ha realizado desde que entró a mis órdenes. Enhorabuena y siga así."
                    ' Rank 10 starts the second trip, to race 3.
                    Perfil_RazaEnemActual = 3
                    BloqueoViaje = True
                Case 11 'Teniente coronel: 11000 puntos.
                    Perfil_MisionesPendientes = "13|"
                    Local.Clear()
                    Local.Add(2)
                    Local.Add(6)
                    Local.Add(10)
                    Local.Add(11)
                    For Contador = 1 To 7
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "El nombramiento como teniente coronel, mi estimado " & Perfil_Nombre & ", " & " es uno de los mayores honores que se conceden dentro de la estructura de ""El proyecto"" y actualmente ya hay un número muy reducido de personas por encima. No necesito explicarle lo que se espera de usted a partir de ahora, simplemente felicitarle y celebrar su ascenso con alegría."
                Case 12 'Coronel: 12000 puntos
                    Perfil_MisionesPendientes = "15|"
                    Local.Clear()
                    Local.Add(2)
                    Local.Add(4)
                    Local.Add(5)
                    Local.Add(7)
                    Local.Add(11)
                    Local.Add(13)
                    For Contador = 1 To 7
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Con la entrega del distintivo que lucirá a partir de ahora en su uniforme y que lo distingue como coronel, le hago presente el reconocimiento de toda la flota por su honor y valentía demostrados a través de las muchas misiones en combate que ha llevado a cabo hasta ahora. Enhorabuena."

                Case 13 'General de brigada : 13000 puntos
                    Perfil_MisionesPendientes = "16|"
                    Local.Clear()
                    Local.Add(5)
                    Local.Add(9)
                    Local.Add(10)
                    Local.Add(11)
                    Local.Add(12)
                    Local.Add(13)
                    For Contador = 1 To 8
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Con la entrega del distintivo que lucirá a partir de ahora en su uniforme y que lo distingue como coronel, le hago presente el reconocimiento de toda la flota por su honor y valentía demostrados a través de las muchas misiones en combate que ha llevado a cabo hasta ahora. Enhorabuena."

                Case 14 'General de división : 14000 puntos
                    Perfil_MisionesPendientes = "17|" 'Misión 17
                    Local.Clear()
                    Local.Add(10)
                    Local.Add(11)
                    Local.Add(12)
                    Local.Add(13)
                    Local.Add(15)
                    For Contador = 1 To 8
                        Numero = Int(Rnd() * Local.Count)
                        Numero = Local.Item(Numero) : Cadena = Format$(Numero, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "Señor " & Perfil_Nombre & ", reciba este documento que le acredita a partir de ahora como general de división, el distintivo que le acreditará como tal, y, si me lo permite, mi enhorabuena. Como ya conoce, sólo un ascenso más le separa de la máxima graduación dentro del proyecto, y nadie duda que la alcanzará en breve."
                Case 15 'Ascenso extra. Necesita 17 misiones completadas
                    Perfil_MisionesPendientes = ""
                    ' Rank 15 assigns every code from 01 to 17 once, and Reporte no longer removes
                    ' codes at this rank.
                    For Contador = 1 To 17
                        Cadena = Format$(Contador, "00")
                        Perfil_MisionesPendientes &= Cadena & "|"
                    Next
                    Texto = "En una ceremonia privada a la que sólo asisten personas de los rangos más altos, un general de división desplazado desde la otra punta de la galaxia le hace entrega de un documento y un distintivo, mientras dice: General de división " & Perfil_Nombre & ", sea bienvenido al grupo más selecto de todo el proyecto. A partir de ahora se dedicará a labores más elevadas como la planificación de estrategias, o la toma de decisiones sobre nuestros próximos objetivos, aunque, si lo desea, puede realizar alguna misión de combate del tipo que más le guste. A partir de ahora es dueño de sus actos. Felicidades.  "
            End Select
            'Bonus de créditos en algunos ascensos.
            If Perfil_Rango > 1 Then Perfil_Créditos += SueldoBase * Perfil_Rango

            ' Ranks 2 and up have also just received SueldoBase times the new rank in credits, so
            ' rank 6 gets six times SueldoBase.
            Leer("Ascenso: " & Texto, False)
            MsgBox(Texto, , "Ascenso")
            ' The travel notice names the new zone from NombresRazas, using the race that was just
            ' set.
            If BloqueoViaje Then
                Texto = "Atención a todo el personal, atención a todo el personal. Se ha completado la revisión de todos los sistemas y en breve iniciaremos el viaje a nuestra nueva zona de trabajo, junto a los planetas y las naves de los " & NombresRazas(Perfil_RazaEnemActual) & ". Cierren todas las instalaciones y diríjanse a sus alojamientos para poder iniciar el despegue. Repito: Cierren todas las instalaciones y diríjanse a sus alojamientos para poder iniciar el despegue."
                Leer(Texto, False)
                MsgBox(Texto)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lo elegido en el menú CMS. MenúActual dice de qué puerta viene: 1 misiones, 2 alojamientos,
    ''' 5 desguace y 8 opciones.
    ''' </summary>
    Private Sub CMS_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        ' Position in the menu; for missions it matches TiposPerfilMostrados because both were
        ' filled in one loop.
        Dim Índice As Integer = CMS.Items.IndexOf(e.ClickedItem)
        Dim Texto As String = ""

        ' The menu is closed before any dialog or blocking wait below.
        CMS.Close()
        Select Case MenúActual
            Case 1 'Misión elegida
                IniciaMisión(TiposPerfilMostrados(Índice))
            Case 2 'Alojamientos
                If BloqueoViaje Then
                    'El viaje: se espera al despegue como a MsgIm en BT_click.
                    Despegue = Engi.Play2D("Sonidos\Despegue.wav", False, False)
                    BloqueoOpciones = True
                    Do Until Despegue.Finished
                        Application.DoEvents()
                    Loop
                    BloqueoOpciones = False
                    BloqueoViaje = False
                    Texto = "Tras un largo viaje, la base ha llegado a su nueva zona de trabajo, junto a los planetas y las naves de los " & NombresRazas(Perfil_RazaEnemActual) & "."
                Else
                    ' These indexes follow the five items that BT_click adds for door 2.
                    Select Case Índice
                        Case 0 'Ver puntuación
                            Texto = Rangos(Perfil_Rango) & " " & Perfil_Nombre & ": " & Perfil_Puntos & " puntos."
                        Case 1 'Ver historial de misiones
                            Texto = "Misiones realizadas: " & Perfil_NumMisionesRealizadas & ". Misiones no completadas: " & Perfil_NumMisionesNoCompletadas & ". Enemigos eliminados: " & Perfil_enemigosMat & ". Objetos recuperados: " & perfil_ORecuperados & "."
                        Case 2 'Ver Objetos
                            ' Names are joined with commas; if both lists are empty, the next line
                            ' replaces the text.
                            Texto = "Inventario: " & String.Join(", ", Inventario.ConvertAll(Function(O) O.Nombre)) & "." & vbNewLine & "Almacén: " & String.Join(", ", Almacén.ConvertAll(Function(O) O.Nombre)) & "."
                            If Inventario.Count = 0 And Almacén.Count = 0 Then Texto = "No tiene ningún objeto."
                        Case 3 'Recolocar objetos
                            ' The dialog is modal and nothing is spoken afterwards, hence the
                            ' early exit.
                            DlgIntercambio.ShowDialog()
                            Exit Sub
                        Case 4 'Ver estado actual
                            Texto = "Salud: " & Perfil_salud & " por ciento. Escudo: " & Perfil_escudoActual & " de " & Perfil_EscudoMax & " puntos. Créditos: " & Perfil_Créditos & "." & vbNewLine & "Armas:" & vbNewLine
                            ' Lists weapons 1 to 10 that have a positive entry in row 1 of
                            ' Perfil_Armas, with row 0 as their ammunition.
                            For b As Integer = 1 To 10
                                If Perfil_Armas(1, b) > 0 Then Texto &= MatArmas(b).nombre & ": " & Perfil_Armas(0, b) & " de munición y " & Perfil_Cargadores(b) & " cargadores." & vbNewLine
                            Next
                    End Select
                End If
                Leer(Texto, False)
                MsgBox(Texto, , "Alojamientos")
            Case 5 'Desguace estelar
                ' The clicked text is the item name, which Regateo looks up again.
                Regateo(e.ClickedItem.Text)
            Case 8 'Opciones
                Select Case Índice
                    Case 0 'Guardar partida
                        GuardaPartida()
                    Case 1 'Cargar partida: la carga es la del menú inicial, que se muestra al cerrar.
                        ' Closing runs FormClosing, which shows the start menu; clicking its
                        ' Button2 then starts loading a game there.
                        Me.Close()
                        FRMMenuIni.Button2.PerformClick()
                    Case 2 'Salir de la partida
                        Me.Close()
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Crea la nave en el orden que piden los comentarios de Module1, juega la misión en un Form1
    ''' nuevo y da el reporte, o el fin de la partida si el jugador ha muerto.
    ''' </summary>
    Private Sub IniciaMisión(ByVal Código As Integer)
        ' The mission uses the enemy race of the current zone, which only Ascenso changes.
        Razaenemigos = Perfil_RazaEnemActual
        fijaTamañoNave()
        ' Both arrays take one slot per NavePisos entry, so fijaTamañoNave must come first.
        ReDim salasPiso(UBound(NavePisos))
        ReDim CoorAscensores(3, UBound(NavePisos))
        CreaMapa()
        CreaArmasAlien()
        CreaEnemigos()
        CreaMuebles()
        CreaRegalos()
        ConectaPlantas() 'Tras los regalos, para que ninguno quede en una plataforma del ascensor.
        ' One Arakno is added per three ranks: rank 7 adds 2, and ranks 0 to 2 add none.
        AñadeAraknos(Perfil_Rango \ 3)
        ColocaObjetivo()
        ' The mission code and outcome flags are reset before each mission; Reporte reads them
        ' afterwards.
        TipoObjetivo = Código
        TiposODisponibles.Clear()
        TiposODisponibles.Add(Código)
        OConseguido = False
        OAbortado = False
        MisiónAbortada = False
        RegresoLegal = True
        Misión_EnemigosMat = 0

        TiempoInicio = Now
        ' Blocks until the mission ends, and only this call falls inside the timed span.
        Form1.ShowDialog()
        ' Drops the default instance so that the next mission gets a new Form1.
        My.Forms.Form1 = Nothing
        BazarAbierto = True 'El desguace abre de nuevo a la vuelta de cada misión.
        TiempoFin = Now
        TiempoTotal = TiempoFin - TiempoInicio

        ' Health at or below zero ends the career; otherwise only a success counts as a completed
        ' mission before the report.
        If Perfil_salud <= 0 Then
            GameOver()
        Else
            If OConseguido Then Perfil_NumMisionesRealizadas += 1
            Reporte()
        End If
    End Sub

    ''' <summary>
    ''' Escribe la partida en el formato que lee FRMMenuIni.Button2_Click: 46 campos unidos por "#".
    ''' </summary>
    Private Sub GuardaPartida()
        Dim GuardarFichero As New SaveFileDialog
        Dim ElDirectorio As String
        ' The first 13 fields go in a fixed order; weapons, magazines, difficulty and objects are
        ' appended below, giving 46 in all.
        Dim Campos As New List(Of Object) From {Perfil_Créditos, Perfil_enemigosMat, Perfil_escudoActual, Perfil_EscudoMax, Perfil_MisionesPendientes, Perfil_Nombre, Perfil_NumMisionesNoCompletadas, Perfil_NumMisionesRealizadas, perfil_ORecuperados, Perfil_Puntos, Perfil_Rango, Perfil_RazaEnemActual, Perfil_salud}

        GuardarFichero.Filter = "Partidas de El proyecto|*.sav"
        GuardarFichero.Title = "Guardar partida"
        ElDirectorio = Application.StartupPath
        ' Makes sure there is a separator before the folder name.
        If Strings.Right(ElDirectorio, 1) <> "\" Then ElDirectorio = ElDirectorio & "\"
        ElDirectorio = ElDirectorio & "PartidasGuardadas"
        ' The folder is created if it is missing so that the dialog can open in it.
        IO.Directory.CreateDirectory(ElDirectorio)
        GuardarFichero.InitialDirectory = ElDirectorio
        GuardarFichero.ShowDialog()

        ' Cancelling leaves FileName empty, so nothing is written.
        If GuardarFichero.FileName = "" Then Exit Sub

        ' For each weapon 0 to 9, the ammunition and the row 1 value are stored as a pair, 20
        ' fields in all.
        For B As Integer = 0 To 9
            Campos.Add(Perfil_Armas(0, B))
            Campos.Add(Perfil_Armas(1, B))
        Next
        For B As Integer = 0 To 9
            Campos.Add(Perfil_Cargadores(B))
        Next
        Campos.Add(Dificultad)
        ' Objects are stored as their ToString text joined by "|", one field for the inventory and
        ' one for the store.
        Campos.Add(String.Join("|", Inventario.ConvertAll(Function(O) O.ToString())))
        Campos.Add(String.Join("|", Almacén.ConvertAll(Function(O) O.ToString())))
        ' The whole list becomes a single "#"-separated line, overwriting any existing file.
        IO.File.WriteAllText(GuardarFichero.FileName, String.Join("#", Campos))

        Leer("Partida guardada.", False)
        MsgBox("Partida guardada.", , "Guardar partida")
    End Sub
    Private Sub Hospital()
        Dim CuantoSale As Integer
        Dim Textohospital As String = ""
        Dim Respuesta As String
        Dim RespNum As Integer 'Creditos invertidos en curarse.
        Dim AUsar As Integer 'Salud que se puede recuperar con ese dinero..
        Dim AUsar2 As Integer 'dinero que se ha empleado finalmente en la curación.

        ' Only exactly 100 counts as full health.
        If Perfil_salud = 100 Then
            Leer("En este momento su salud es perfecta y no necesita los servicios de este hospital. Vuelva cuando quiera.", False)
            MsgBox("En este momento su salud es perfecta y no necesita los servicios de este hospital. Vuelva cuando quiera.", , "Hospital de el proyecto")
            Exit Sub
        End If
        If Perfil_Créditos <= 0 Then
            Leer("En este momento no dispone de créditos para invertir en la recuperación de su salud, por lo que lamentamos no poder ayudarle. Vuelva cuando quiera.", False)
            MsgBox("En este momento no dispone de créditos para invertir en la recuperación de su salud, por lo que lamentamos no poder ayudarle. Vuelva cuando quiera.", , "Hospital de el proyecto")
            Exit Sub
        End If
        Textohospital = "En estos momentos su salud se encuentra a un " & Perfil_salud & " por ciento de su nivel óptimo. Reponer su salud hasta el 100 por ciento tendrá un coste de "

        ' The full price sums tiered costs per missing point: 4 credits below 25, 3 from 25 to 49,
        ' 2 from 50 to 74 and 1 from 75 up. Health 40 therefore costs 10*3 + 25*2 + 25 = 105,
        ' which matches 75 + 10*3.
        If Perfil_salud < 25 Then
            CuantoSale = 150 + ((25 - Perfil_salud) * 4)
        ElseIf Perfil_salud < 50 Then
            CuantoSale = 75 + ((50 - Perfil_salud) * 3)
        ElseIf Perfil_salud < 75 Then
            CuantoSale = 25 + ((75 - Perfil_salud) * 2)
        Else
            CuantoSale = 100 - Perfil_salud
        End If

        Textohospital = Textohospital & CuantoSale & " créditos. Introduzca el número de créditos que desea invertir en recuperar su salud y pulse enter. Actualmente dispone de " & Perfil_Créditos & "."
        Respuesta = ""
        Leer(Textohospital, False)
        Respuesta = InputBox(Textohospital)
        ' Val gives 0 for empty, cancelled or non-numeric input, so those cases skip all the
        ' branches below.
        RespNum = Val(Respuesta)

        If RespNum > 0 Then
            If RespNum > Perfil_Créditos Then
                Leer("Sólo tiene " & Perfil_Créditos & " créditos, por lo que no puede gastarse " & RespNum, False)
                MsgBox("Sólo tiene " & Perfil_Créditos & " créditos, por lo que no puede gastarse " & RespNum, , "Hospital de el proyecto")
            ElseIf RespNum >= CuantoSale Then
                Textohospital = "se gasta " & CuantoSale & " créditos, y recupera completamente su salud. Vuelva cuando quiera."
                Perfil_Créditos -= CuantoSale
                Perfil_salud = 100
                Leer(Textohospital, False)
                MsgBox(Textohospital, , "Hospital de El proyecto")
            ElseIf RespNum < CuantoSale Then
                AUsar = 0
                AUsar2 = 0
                If Perfil_salud < 25 Then
                    AUsar = 25 - Perfil_salud
                    ' When the offer exactly covers the tier, the else branch below gives the same
                    ' result.
                    If RespNum > AUsar * 4 Then
                        Perfil_salud += AUsar
                        RespNum -= AUsar * 4
                        Perfil_Créditos -= (AUsar * 4)
                        AUsar2 = AUsar * 4
                    Else
                        AUsar = RespNum \ 4
                        Perfil_salud += AUsar
                        Perfil_Créditos -= (AUsar * 4)
                        AUsar2 = AUsar * 4
                        RespNum = 0
                    End If
                End If
                If Perfil_salud < 50 And RespNum > 0 Then
                    AUsar = 50 - Perfil_salud
                    If RespNum > AUsar * 3 Then
                        Perfil_salud += AUsar
                        RespNum -= AUsar * 3
                        Perfil_Créditos -= (AUsar * 3)
                        AUsar2 += AUsar * 3
                    Else
                        AUsar = RespNum \ 3
                        Perfil_salud += AUsar
                        Perfil_Créditos -= (AUsar * 3)
                        AUsar2 += AUsar * 3
                        RespNum = 0
                    End If
                End If
                If Perfil_salud < 75 And RespNum > 0 Then
                    AUsar = 75 - Perfil_salud
                    If RespNum > AUsar * 2 Then
                        Perfil_salud += AUsar
                        RespNum -= AUsar * 2
                        Perfil_Créditos -= (AUsar * 2)
                        AUsar2 += AUsar * 2
                    Else
                        AUsar = RespNum \ 2
                        Perfil_salud += AUsar
                        Perfil_Créditos -= (AUsar * 2)
                        AUsar2 += AUsar * 2
                        RespNum = 0
                    End If
                End If
                If Perfil_salud < 100 And RespNum > 0 Then
                    AUsar = 100 - Perfil_salud
                    If RespNum > AUsar Then
                        Perfil_salud += AUsar
                        RespNum -= AUsar
                        Perfil_Créditos -= AUsar
                        AUsar2 += AUsar
                    Else
                        AUsar = RespNum
                        Perfil_salud += AUsar
                        Perfil_Créditos -= AUsar
                        AUsar2 += AUsar
                        RespNum = 0
                    End If
                End If
                Textohospital = "Finalmente ha invertido un total de " & AUsar2 & " créditos, y su salud ha quedado a un " & Perfil_salud & " por ciento del nivel óptimo. ¡Buena inversión! Vuelva cuando quiera."
                Leer(Textohospital, False)
                MsgBox(Textohospital, , "ospital de El proyecto")
            End If
        End If
    End Sub
    Private Sub GameOver()
        Dim Texto As String
        Dim Posicion As Integer

        Texto = "Hoy honramos el final de la carrera del " & Rangos(Perfil_Rango) & " " & Perfil_Nombre & " enviando su cuerpo al espacio donde vagará mientras no sea atrapado en la órbita de algún astro masivo. Descanse en paz."
        Leer(Texto, False)
        MsgBox(Texto)
        ' The table is sorted high to low, with the lowest score at index 5; not beating it skips
        ' the update.
        If Perfil_Puntos <= PuntPuntos(5) Then
            Me.Close()
            Exit Sub
        End If

        ' Moves up while the player beats the entry above: with scores 900, 800, 700, 600, 500,
        ' 400, a total of 650 stops at index 3. Ties stay below the older score because the test
        ' is strict.
        Posicion = 6
        Do While Perfil_Puntos > PuntPuntos(Posicion - 1)
            Posicion -= 1
            ' Going past the top means index 0 is taken.
            If Posicion < 1 Then Exit Do
        Loop

        ' Shifts the lower entries down one slot, starting from the bottom and dropping the old
        ' last entry, to free Posicion.
        For PosDesca As Integer = 5 To Posicion + 1 Step -1
            puntNombres(PosDesca) = puntNombres(PosDesca - 1)
            PuntPuntos(PosDesca) = PuntPuntos(PosDesca - 1)
        Next

        ' The new entry stores rank and name together as one text.
        puntNombres(Posicion) = Rangos(Perfil_Rango) & " " & Perfil_Nombre
        PuntPuntos(Posicion) = Perfil_Puntos

        ' Saves the updated table before closing back to the start menu.
        GuardaPuntuaciones()
        Me.Close()
    End Sub
    Private Sub Regateo(ByVal Texto As String)
        Dim ID As Integer = -1
        Dim Data As New TObjeto
        Data.Nombre = ""
        Dim EsInv As Boolean
        Dim BLocal As String
        Dim Incremento As Integer
        Dim Comentario() As String = {"Veamos... en este momento puedo ofrecerle ", "Bien, eso tiene buena pinta, así que le ofreceré ", "De acuerdo, mi oferta es de ", "Me parece un objeto interesante, así que le ofreceré "}
        Dim Cant As Integer
        Dim Contador As Integer

        ' Finds the first object with this name, inventory first and then the store; EsInv and ID
        ' record where to remove it from.
        If ID = -1 Then 'Si no se encuentra en el inventario, lo buscamos en el almacén.
            For Contador = 0 To Inventario.Count - 1
                With Inventario.Item(Contador)
                    If .Nombre = Texto Then
                        EsInv = True
                        ID = Contador
                        Data = Inventario.Item(Contador)
                        With Inventario.Item(Contador)
                            ' The starting price is the value minus 50 to 250. Since each loop
                            ' adds 50 before offering, the first offer is the value minus 0 to
                            ' 200: a value of 400 with a draw of 3 offers 300, then 350, then 400.
                            Incremento = .Valor - ((1 + Int(Rnd() * 5)) * 50)
                            ' The number of offers, 1 to 5, before the dealer gives up.
                            Cant = 1 + Int(Rnd() * 5)
                            Exit For
                        End With
                    End If
                End With
            Next

            If ID = -1 Then

                For Contador = 0 To Almacén.Count - 1
                    With Almacén.Item(Contador)
                        If .Nombre = Texto Then
                            EsInv = False
                            ID = Contador
                            Data = Almacén.Item(Contador)
                            With Almacén.Item(Contador)
                                Incremento = .Valor - ((1 + Int(Rnd() * 5)) * 50)
                                Cant = 1 + Int(Rnd() * 5)
                                Exit For
                            End With
                        End If
                    End With
                Next
            End If
        End If

        Do
            Incremento += 50
            ' Each offer opens with a random phrase, and Data.masculino picks the article.
            BLocal = Comentario(Int(Rnd() * Comentario.Length))
            BLocal &= (Incremento & "créditos por " & IIf(Data.masculino, " ese ", " esa ") & Data.Nombre & ". ¿Acepta?")

            Leer(BLocal, False)
            If MsgBox(BLocal, MsgBoxStyle.YesNo, "regateo") = MsgBoxResult.Yes Then
                Perfil_Créditos += Incremento
                ' A sale also adds a tenth of the price to the points.
                Perfil_Puntos += Incremento / 10
                ' ID is still valid because nothing has been removed since the search.
                If EsInv Then Inventario.RemoveAt(ID) Else Almacén.RemoveAt(ID)
                Leer("Vendes tu " & Texto & " por " & Incremento & " Créditos.", False)
                MsgBox("Vendes tu " & Texto & " por " & Incremento & " Créditos.", , "Regateo")
                Exit Sub
            End If

            ' Each refusal uses up one offer; running out closes the bazaar until IniciaMisión
            ' reopens it after a mission.
            Cant -= 1
            If Cant <= 0 Then
                Leer("Me temo, señor mío, que esa era mi última oferta. De hecho, se nos ha ido el tiempo volando de tanto negociar, y debo cerrar mi desguace por el día de hoy. Pase a verme cuando vuelva de otra misión.", False)
                MsgBox("Me temo, señor mío, que esa era mi última oferta. De hecho, se nos ha ido el tiempo volando de tanto negociar, y debo cerrar mi desguace por el día de hoy. Pase a verme cuando vuelva de otra misión.", , "Regateo")
                BazarAbierto = False
                Exit Sub
            End If
        Loop Until Cant <= 0
    End Sub
End Class
