' Main menu form: on load it stacks and centers its buttons, loads the high-score table and starts
' looping background music. Each button announces itself with a recorded message when it gets
' focus. From the menu the player can start a new profile, load a saved game, cycle the
' difficulty, hear the scores or the intro, or quit. The new-game and load paths both fill the
' shared Perfil_* globals and Dificultad, then open FRMComplejo and close this form. Bloqueo mutes
' the focus announcements while dialogs move focus around.
Option Explicit On

Imports System.IO
Imports System.Media
Imports IrrKlang
Public Class FRMMenuIni
    ''' <summary>
    ''' One engine plays every sound in the form: music, announcements and intro clips.
    ''' </summary>
    Dim Engi As New IrrKlang.ISoundEngine
    ''' <summary>
    ''' Holds the most recent announcement or intro clip, so the next focus change can stop it.
    ''' </summary>
    Dim Soni As IrrKlang.ISound
    Dim Musica As IrrKlang.ISound
    ''' <summary>
    ''' True while the intro plays; the intro loop polls it, and KeyDown clears it to skip the
    ''' intro.
    ''' </summary>
    Dim Sonando As Boolean = False
    Dim Intro As Integer = 0
    ''' <summary>
    ''' Set only when no score file exists, so the intro plays on the first activation of a first
    ''' run.
    ''' </summary>
    Dim IntroInicial As Boolean = False
    ''' <summary>
    ''' While True, Button_GotFocus stops sounds but plays no new announcement.
    ''' </summary>
    Dim Bloqueo As Boolean = False
    ''' <summary>
    ''' Runs 1 to 3 and is copied into Dificultad only when a new game starts.
    ''' </summary>
    Dim GradoDificultad As Integer = 1


    ''' <summary>
    ''' The flag is cleared only after Introducción returns, so Button7 ignores clicks while this
    ''' first intro is playing.
    ''' </summary>
    Private Sub FRMMenuIni_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If IntroInicial Then
            Introducción()
            IntroInicial = False
        End If
    End Sub
    ''' <summary>
    ''' Enter, Space or Escape only clear Sonando; the intro loop notices this on its next DoEvents
    ''' and stops.
    ''' </summary>
    Private Sub FRMMenuIni_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Sonando Then
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Or e.KeyCode = Keys.Escape Then
                Sonando = False
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub FRMMenuIni_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Makes the relative paths used for music and messages resolve from the program folder.
        ChDir(Application.StartupPath)

        'Centra los botones
        Dim L As Integer     'Espacio vertical entre los botones
        Dim T As Integer     'Índice del control
        Dim Izq As Integer
        Dim De As Integer
        Izq = Me.Width
        De = Me.Height

        Dim titulo As Integer

        Dim Ctl As Control

        'Espaciado vertical
        L = CInt((Me.ClientSize.Height - Button1.Height * 7) / 8)

        ' Gap is (client height - 7 button heights) / 8, capped at one button height. E.g. height
        ' 365 and buttons 33 give (365 - 231) / 8 = 16.75, so 17.
        If L > Button1.Height Then L = Button1.Height

        'Posición del primer botón
        titulo = L

        ' Controls are walked from the last index to the first and stacked downwards; each is
        ' centered on the form width. Each top is the previous top plus its height plus L,
        ' starting at L.
        For T = Me.Controls.Count - 1 To 0 Step -1
            Ctl = Me.Controls.Item(T)
            Ctl.Left = CInt((Izq - Ctl.Width) / 2)
            Ctl.Top = titulo
            titulo = titulo + Ctl.Height + L
        Next

        'Carga el listado de puntuaciones
        CargaPuntuaciones()

        'Reproduce la música
        Musica = Engi.Play2D("Música\01.mp3", True, True)
        ' Play2D starts the looping track paused, so the volume is set before it becomes audible.
        Musica.Volume = 0.5
        Musica.Paused = False

    End Sub

    ''' <summary>
    ''' Starts a new game: it asks for the name, with the name stored in ElProyecto.ini offered as
    ''' the default, then resets the profile.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim NombreS As String = ""
        Dim Contenido As String = ""
        NombreS = Application.StartupPath
        NombreS = NombreS & "\ElProyecto.ini"

        If File.Exists(NombreS) Then
            Dim Fichero As StreamReader
            Fichero = New StreamReader(NombreS)
            Contenido = Fichero.ReadToEnd()
            Fichero.Close()
        End If

        ' Keeps the input and confirmation dialogs from setting off button announcements when
        ' focus returns.
        Bloqueo = True

        Engi.Play2D("Mensajes\MsgIn.wav", False, False)

        'Pregunta el nombre
        Perfil_Nombre = InputBox("Introduzca el nombre por el que quiere ser llamado, por ej. López  para ser llamado soldado López  :", "Introduzca su nombre", Contenido)

        'Si es nulo, vuelve a el menú
        If Perfil_Nombre = "" Then
            ' An empty name, which is also what Cancel returns, goes back to the menu without
            ' changing anything.
            Bloqueo = False
            Exit Sub
        End If

        Engi.RemoveSoundSource("Mensajes\MsgIn.wav")

        Engi.Play2D("Mensajes\MsgCn.wav", False, False)

        'Lo confirma
        If MsgBox("Soldado " & Perfil_Nombre & " confirme que su nombre está bien escrito.", vbQuestion + vbYesNo, "Confirmar nombre.") = vbNo Then
            Bloqueo = False
            Exit Sub
        End If

        'Escribe el nombre en el fichero de configuración
        Dim Fiche As StreamWriter
        ' If the name cannot be written, the error is ignored and the game still starts.
        Try
            Fiche = New StreamWriter(NombreS)
            Fiche.Write(Perfil_Nombre)

            Fiche.Close()
        Catch ex As Exception

        End Try

        ' A fresh profile starts with no rank, credits or kills and with full health and shield of
        ' 100.
        Perfil_Rango = 0
        Perfil_MisionesPendientes = "00|"
        Perfil_Créditos = 0
        Perfil_enemigosMat = 0
        Perfil_escudoActual = 100
        Perfil_EscudoMax = 100
        Perfil_NumMisionesRealizadas = 0
        Perfil_NumMisionesNoCompletadas = 0
        perfil_ORecuperados = 0
        Perfil_Puntos = 0
        Perfil_RazaEnemActual = 1
        Perfil_salud = 100

        ' Weapon and magazine slots 1 to 10 are marked -1, then slots 1 and 2 get a 1 in row 1.
        For b As Integer = 1 To 10
            Perfil_Armas(1, b) = -1
            Perfil_Cargadores(b) = -1
        Next

        Perfil_Armas(1, 1) = 1
        Perfil_Armas(1, 2) = 1

        CreaArmas()

        ' These values are set after CreaArmas runs.
        Perfil_Armas(0, 2) = 10
        Perfil_Cargadores(2) = 0

        Musica.Stop()
        Engi.RemoveSoundSource("Mensajes\MsgCn.wav")

        Soni = Engi.Play2D("Mensajes\msgnm.wav", False, False)
        ' Blocks until the confirmation clip ends so it is not cut off by the form change.
        Do While Not Soni.Finished
        Loop


        Dificultad = GradoDificultad

        'Muestra el formulario principal
        FRMComplejo.Show()
        Bloqueo = False
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Mensaje As String

        Dim AbrirFichero As New OpenFileDialog

        Dim ElDirectorio As String
        Dim Ficher As String
        Dim Fiche As StreamReader

        Dim PosClave As Integer

        Dim ParteObjetos As String() 'Cada uno de los objetos
        Dim CadenaObjetos As String() 'Cada uno de los objetos
        Dim Aux As TObjeto


        AbrirFichero.Filter = "Partidas de El proyecto|*.sav"
        AbrirFichero.Title = "Cargar partida"

        ElDirectorio = Application.StartupPath
        If Strings.Right(ElDirectorio, 1) <> "\" Then ElDirectorio = ElDirectorio & "\"
        ElDirectorio = ElDirectorio & "PartidasGuardadas"

        AbrirFichero.InitialDirectory = ElDirectorio
        AbrirFichero.ShowDialog()

        ' An empty FileName means the dialog was cancelled, and nothing is loaded.
        If AbrirFichero.FileName = "" Then Exit Sub
        Bloqueo = True

        Fiche = New StreamReader(AbrirFichero.FileName)

        Ficher = Fiche.ReadToEnd()
        Fiche.Close()

        CreaArmas()

        ' Save files are '#'-separated. Fields 0 to 12 are scalar profile values, and fields 13 to
        ' 32 are the two weapon rows for slots 0 to 9, interleaved. Fields 33 to 42 are magazines,
        ' 43 is the difficulty, 44 is the inventory and 45 is the warehouse.
        ParteObjetos = Split(Ficher, "#")

        Perfil_Créditos = CInt(ParteObjetos(0))
        Perfil_enemigosMat = CInt(ParteObjetos(1))
        Perfil_escudoActual = CInt(ParteObjetos(2))
        Perfil_EscudoMax = CInt(ParteObjetos(3))
        Perfil_MisionesPendientes = ParteObjetos(4)
        Perfil_Nombre = ParteObjetos(5)
        Perfil_NumMisionesNoCompletadas = CInt(ParteObjetos(6))
        Perfil_NumMisionesRealizadas = CInt(ParteObjetos(7))
        perfil_ORecuperados = CInt(ParteObjetos(8))
        Perfil_Puntos = CInt(ParteObjetos(9))
        Perfil_Rango = CInt(ParteObjetos(10))
        Perfil_RazaEnemActual = CInt(ParteObjetos(11))
        Perfil_salud = CInt(ParteObjetos(12))
        ' PosClave is pre-incremented, so the weapon loop reads fields 13 to 32, ending at 32, and
        ' the magazine loop ends at 42.
        PosClave = 12
        For B As Integer = 0 To 9
            PosClave = PosClave + 1
            Perfil_Armas(0, B) = CInt(ParteObjetos(PosClave))
            PosClave = PosClave + 1
            Perfil_Armas(1, B) = CInt(ParteObjetos(PosClave))
        Next
        For B As Integer = 0 To 9
            PosClave = PosClave + 1
            Perfil_Cargadores(B) = CInt(ParteObjetos(PosClave))
        Next

        'Añade el grado de dificultad
        PosClave = PosClave + 1
        Dificultad = CSng(ParteObjetos(PosClave))


        'Carga los objetos del inventario
        PosClave = PosClave + 1
        Inventario.Clear()
        ' An empty field means an empty list; splitting it would yield one blank object string
        ' instead.
        If ParteObjetos(PosClave) <> "" Then
            CadenaObjetos = Split(ParteObjetos(PosClave), "|")

            For B As Integer = 0 To CadenaObjetos.Length - 1
                Aux = New TObjeto("", True, False, False)
                Aux.FromString(CadenaObjetos(B))
                Inventario.Add(Aux)
            Next
        End If

        'Carga los objetos del Almacen
        PosClave = PosClave + 1
        Almacén.Clear()
        If ParteObjetos(PosClave) <> "" Then
            Dim CadenaAlmacén As String() 'Cada uno de los objetos
            Dim AuxAlmacén As TObjeto
            CadenaAlmacén = Split(ParteObjetos(PosClave), "|")

            For B As Integer = 0 To CadenaAlmacén.Length - 1
                AuxAlmacén = New TObjeto("", True, False, False)
                AuxAlmacén.FromString(CadenaAlmacén(B))
                Almacén.Add(AuxAlmacén)
            Next
        End If

        Musica.Stop()
        Soni.Stop()
        Soni = Engi.Play2D("Mensajes\MsgPc.wav", False, False)

        Mensaje = "Partida del " & Rangos(Perfil_Rango) & " " & Perfil_Nombre & " cargada."

        MsgBox(Mensaje)
        FRMComplejo.Show()
        Me.Close()
        Exit Sub
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Cycles 1, 2, 3, 1; e.g. 3 becomes 4, which wraps to 1.
        GradoDificultad = GradoDificultad + 1
        If GradoDificultad > 3 Then GradoDificultad = 1

        ' Choose is 1-based, so GradoDificultad picks the label directly; e.g. 2 gives intermedia
        ' and plays MsgI32.wav.
        Button3.Text = Choose(GradoDificultad, "Dificultad: fácil", "Dificultad: intermedia", "Dificultad: difícil")

        Soni = Engi.Play2D("Mensajes\MsgI3" & GradoDificultad & ".wav", False, False)


        Exit Sub

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Dim Texto As String = ""
        Texto = "Mejores puntuaciones: " & ControlChars.CrLf
        ' Builds six lines in "name: N puntos" form from the table CargaPuntuaciones filled.
        For I As Integer = 0 To 5
            Texto = Texto & puntNombres(I) & ": " & PuntPuntos(I) & " puntos" & ControlChars.CrLf
        Next

        Leer(Texto, False)

        MsgBox(Texto)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Opens the sound settings modally, so the menu waits until it closes.
        FrmSonidos.ShowDialog()
        Exit Sub
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Introducción()
        Exit Sub
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' Ignored while the first-run intro is still playing.
        If IntroInicial Then Exit Sub
        If Not Soni Is Nothing Then Soni.Stop()

        Me.Close()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Plays the three intro clips in order with Button1 to Button5 disabled; Button6 and Button7
    ''' stay usable. Controls are found by the names Button1 to Button5.
    ''' </summary>
    Private Sub Introducción()
        For I As Integer = 1 To 5
            Me.Controls.Item("Button" & I).Enabled = False
        Next

        Soni = Engi.Play2D("mensajes\intro01.mp3", False, False)
        Sonando = True
        ' DoEvents keeps KeyDown running during the clip. Once Sonando is cleared, the clip stops,
        ' the buttons are re-enabled and the whole intro ends.
        Do While Not Soni.Finished
            Application.DoEvents()
            If Not Sonando Then
                Soni.Stop()
                For I As Integer = 1 To 5
                    Me.Controls.Item("Button" & I).Enabled = True
                Next
                Exit Sub
            End If
        Loop

        Soni = Engi.Play2D("mensajes\intro02.mp3", False, False)
        Do While Not Soni.Finished
            Application.DoEvents()
            If Not Sonando Then
                Soni.Stop()
                For I As Integer = 1 To 5
                    Me.Controls.Item("Button" & I).Enabled = True
                Next
                Exit Sub
            End If
        Loop

        Soni = Engi.Play2D("mensajes\intro03.mp3", False, False)
        Do While Not Soni.Finished
            Application.DoEvents()
            If Not Sonando Then
                Soni.Stop()
                For I As Integer = 1 To 5
                    Me.Controls.Item("Button" & I).Enabled = True
                Next
                Exit Sub
            End If

        Loop

        ' This point is reached only if all three clips finished without a skip.
        For I As Integer = 1 To 5
            Me.Controls.Item("Button" & I).Enabled = True
        Next
        Sonando = False

    End Sub

    ''' <summary>
    ''' Fills puntNombres and PuntPuntos with six entries, either from Puntuaciones.dat or from
    ''' built-in defaults.
    ''' </summary>
    Private Sub CargaPuntuaciones()
        Dim NombreS As String = ""
        Dim Contenido As String = ""
        Dim Fichero As StreamReader
        NombreS = Application.StartupPath
        NombreS = NombreS & "\Puntuaciones.dat"

        If File.Exists(NombreS) Then
            Fichero = New StreamReader(NombreS)
            Contenido = Fichero.ReadToEnd()
            ' The file content is passed through Encriptar with the False flag before it is
            ' parsed.
            Contenido = Encriptar(Contenido, "Merlín", False)
            Fichero.Close()

            Dim Puntuaciones() As String
            Dim Posición As Integer
            Dim Elemento As Integer

            Puntuaciones = Split(Contenido, ControlChars.CrLf)
            Posición = 0

            For I As Integer = 0 To 5
                ' The last colon splits name from points, so a name may itself contain colons.
                ' E.g. "Teniente Green:8030" has its colon at 15, which gives name "Teniente
                ' Green" and points Val("8030") = 8030.
                Posición = InStrRev(Puntuaciones(I), ":")

                puntNombres(I) = Strings.Left(Puntuaciones(I), Posición - 1)
                PuntPuntos(I) = CLng(Val(Mid(Puntuaciones(I), Posición + 1)))
            Next
        Else
            ' Default table in descending order of points, saved at once so later runs read the
            ' file.
            puntNombres(0) = "Coronel Hudson"
            PuntPuntos(0) = 14320
            puntNombres(1) = "Teniente coronel Martínez"
            PuntPuntos(1) = 13415
            puntNombres(2) = "Mayor O'neal"
            PuntPuntos(2) = 12800
            puntNombres(3) = "Capitán primero Sánchez"
            PuntPuntos(3) = 11000
            puntNombres(4) = "Teniente Green"
            PuntPuntos(4) = 8030
            puntNombres(5) = "Sargento primero López"
            PuntPuntos(5) = 6700

            GuardaPuntuaciones()

            ' A missing score file is treated as a first run, so the intro is scheduled for
            ' activation.
            IntroInicial = True

            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Any focus change first stops the previous announcement, then plays the one for the focused
    ''' button unless Bloqueo is set.
    ''' </summary>
    Private Sub Button_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.GotFocus, Button2.GotFocus, _
     Button3.GotFocus, Button4.GotFocus, Button5.GotFocus, Button6.GotFocus, Button7.GotFocus
        If Not Soni Is Nothing Then Soni.Stop()

        If Bloqueo Then Exit Sub

        Dim Qué As Integer

        ' The button number is the last character of its name; e.g. Button4 gives 4, and a
        ' non-digit gives 0 and is skipped.
        Qué = CInt(Val(Strings.Right(sender.name, 1)))

        If (Qué < 1 Or Qué > 7) Then Exit Sub
        ' Button3's message also depends on the difficulty, e.g. Msgi31.wav for fácil.
        If Qué = 3 Then
            Soni = Engi.Play2D("Mensajes\Msgi" & Qué & GradoDificultad & ".wav", False, False)
        Else
            Soni = Engi.Play2D("Mensajes\Msgi" & Qué & ".wav", False, False)
        End If
        Exit Sub
    End Sub
End Class
