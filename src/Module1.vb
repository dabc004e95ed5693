' Generates and holds one procedurally built ship level and the shared game state around it: the
' cell grid Mapa (floor, wall, door, or 1000 plus an enemy id), the room rectangles in MatSalas,
' enemies, furniture, weapon tables and profile values. CreaMapa lays out the top row of rooms,
' stacks more rows with AgregaFila and more floors with AgregaPlanta, then may mirror everything
' with GiraMapa2. These share the private Alto, Ancho, PosDivis and NDivis, and each row reads the
' wall positions the previous one left. CreaEnemigos then types the rooms by area and places
' enemies through NuevoEnemigo, and the later placers (CreaMuebles, ConectaPlantas,
' ColocaObjetivo, CreaRegalos, AñadeAraknos) read those types and arrays. During play each Enemigo
' steps through Acción, which calls back into the default Form1 instance for occupancy, sounds,
' fleeing and attacks.
Imports System.IO

Module Module1
    ''' <summary>
    ''' Windows Beep from kernel32 under the name Beep2: frequency in hertz, duration in
    ''' milliseconds, and the call blocks until the tone ends.
    ''' </summary>
    Public Declare Function Beep2 Lib "kernel32" _
    Alias "Beep" (ByVal soundFrequency As Integer, _
    ByVal soundDuration As Integer) As Integer

    ''' <summary>
    ''' A room as the rectangle that includes its bounding walls (or the map edge) in Mapa
    ''' coordinates, so neighbouring rooms share the coordinate of the wall between them. Tipo
    ''' indexes TiposSalas, with 0 meaning not typed yet; only the platform is created with Visitada
    ''' True.
    ''' </summary>
    Public Structure TSala
        Dim x1 As Integer
        Dim x2 As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim Tipo As Integer
        Dim Descrip As String
        Dim Visitada As Boolean
    End Structure

    'aqui:Length = num planetas
    Public NavePisos() As Integer
    ''' <summary>
    ''' NavePisos has one entry per floor giving that floor's row count. salasPiso(p) receives the
    ''' MatSalas index of the last room of floor p, so floor p owns rooms salasPiso(p-1)+1 through
    ''' salasPiso(p), with floor 0 starting at 1. Both must be dimensioned before CreaMapa, which
    ''' reads NavePisos(0) and writes salasPiso(0).
    ''' </summary>
    Public salasPiso() As Integer

    ''' <summary>
    ''' CoorAscensores(0,k) and (1,k) hold the x and y of the pad on the upper floor of link k;
    ''' (2,k) and (3,k) hold those on the lower floor. Link 0 joins floors 0 and 1, link 1 floors 1
    ''' and 2. A negative (0,k) means link k was not built, which ColocaObjetivo tests.
    ''' </summary>
    Public CoorAscensores(,) As Integer

    ''' <summary>
    ''' Indexed Mapa(x, y) with x from 0 to Ancho and y from 0 to Alto; y grows as rows are added,
    ''' and 2 marks a door. Rows can be appended with ReDim Preserve only because y is the last
    ''' dimension, the only one Preserve may resize, which is why generation grows the map in y and
    ''' keeps Ancho fixed.
    ''' </summary>
    Public Mapa(,) As Integer
    '0=suelo vacío
    '1=muro
    '>=1000 = enemigo + id   Mod 1000 para obtener el id del alien
    Public MatSalas() As TSala
    '0=nada
    '1= plataforma espacial
    '2= pasillo
    '3= despacho

    Public Const Desarrollador As Boolean = False
    Public Const SueldoBase As Integer = 700

    ''' <summary>
    ''' An enemy: the cell it stands on (eX, eY), a patrol rectangle TL..BR, a timer that spaces its
    ''' actions, and facing and aim flags refreshed each tick by Acción. NuevoEnemigo and
    ''' AñadeAraknos build instances field by field; an enemy whose Activo is False does nothing.
    ''' </summary>
    Public Structure Enemigo
        Public Id As Integer
        Public Activo As Boolean
        Public eX As Integer
        Public eY As Integer
        ''' <summary>
        ''' Corners of the patrol loop, used only through X and Y. Every generator here keeps TL.X
        ''' &lt;= BR.X but TL.Y &gt;= BR.Y, so TL holds the larger y; e_Mover and EnRecorrido depend
        ''' on that orientation.
        ''' </summary>
        Public TL As IrrKlang.Vector3D
        Public BR As IrrKlang.Vector3D
        Public Vida As Integer
        ''' <summary>
        ''' Ticks between actions; ContaRetardo counts up to it and goes back to 0 when the enemy
        ''' moves or fires.
        ''' </summary>
        Public Retardo As Integer
        Public ContaRetardo As Integer
        Public Móvil As Integer '0=estático,1=movimiento horizontal, 2 vertical
        Public DañoContacto As Integer
        Public DirMira As Integer '0= arr,1=abj,2=dcha, 3=izq
        Public Nombre As String
        Public SentidoGiro As Integer '0=arr-i-ab-d,1=arr-d-ab-i
        Public Apuntando As Boolean
        Public TArma As Integer
        ''' <summary>
        ''' Item the enemy carries; BolsilloVacío True means Bolsillo holds nothing meaningful.
        ''' CreaRegalos fills one enemy's pocket.
        ''' </summary>
        Public Bolsillo As TObjeto
        Public BolsilloVacío As Boolean
        ''' <summary>
        ''' Index in MatSalas of the room the enemy was created in; CambiaSala compares it to find
        ''' the enemies of a retyped room.
        ''' </summary>
        Public NumSalaContiene
        Public DatoAuxiliar As Integer

        ''' <summary>
        ''' Takes the rectangle as top, left, bottom, right: top and left go to TL, bottom and right
        ''' to BR, so a caller keeps the TL.Y &gt;= BR.Y orientation by passing the larger y as
        ''' iTop. Activo, DirMira and SentidoGiro keep their defaults (False, 0, 0), so the enemy
        ''' stays idle until Activo is set.
        ''' </summary>
        Public Sub New(ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iBottom As Integer, ByVal iRight As Integer, ByVal iVida As Integer, ByVal iRetardo As Integer, ByVal iMóvil As Integer, ByVal iID As Integer, ByVal INumsala As Integer)
            Me.TL.X = iLeft
            Me.TL.Y = iTop
            Me.BR.X = iRight
            Me.BR.Y = iBottom
            Me.Id = iID
            Me.Móvil = iMóvil
            Me.Retardo = iRetardo
            Me.ContaRetardo = 0

            Me.Vida = iVida
            Me.TArma = 0

            ' Each axis picks TL or BR independently with even odds, so the start is one of the
            ' four corners. With TL (3,9) and BR (7,4) it is (3,9), (3,4), (7,9) or (7,4), all on
            ' the loop e_Mover walks.
            If Rnd() < 0.5 Then
                eX = TL.X
            Else
                eX = BR.X
            End If
            If Rnd() < 0.5 Then
                eY = TL.Y
            Else
                eY = BR.Y
            End If
            Me.NumSalaContiene = INumsala
            Me.BolsilloVacío = True
        End Sub

        ''' <summary>
        ''' Puts the enemy on a random corner of its patrol rectangle, as New does; NuevoEnemigo
        ''' calls it after setting TL and BR so a patroller starts on its loop.
        ''' </summary>
        Public Sub Recoloca()
            If Rnd() < 0.5 Then
                eX = TL.X
            Else
                eX = BR.X
            End If
            If Rnd() < 0.5 Then
                eY = TL.Y
            Else
                eY = BR.Y
            End If
        End Sub

        ''' <summary>
        ''' One game tick. An inactive enemy drops its aim and returns. Otherwise the counter
        ''' advances, e_mira refreshes the aim, and once the counter reaches Retardo the enemy
        ''' either fires (if aiming) or moves, never both; with Retardo 15 that is one action per 15
        ''' calls.
        ''' </summary>
        Public Sub Acción()
            If Me.Activo = False Then
                Me.Apuntando = False
                Exit Sub
            End If

            Me.ContaRetardo += 1

            ' Sight is checked before the threshold test so that first sight can reset the counter
            ' within the same tick. Because e_mira sets the counter to Retardo \ 2 rather than
            ' raising it, an enemy whose counter reaches 12 of 15 on the tick it first spots the
            ' target drops back to 7 and acts 8 ticks later.
            e_mira()
            If Me.ContaRetardo >= Me.Retardo Then
                Me.ContaRetardo = 0
                If Me.Apuntando Then
                    e_Tira()
                Else
                    e_Mover()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Moves one step per action. Araknobots are moved by Form1.MueveArac instead. A static
        ''' enemy (Móvil 0) only turns, cycling DirMira 0, 1, 2, 3, 0. Any other enemy walks one
        ''' cell along the edge of its patrol rectangle in the direction chosen by SentidoGiro,
        ''' steps back toward the edge when off it, and undoes the step if Form1.Ocupado reports the
        ''' cell taken.
        ''' </summary>
        Public Sub e_Mover()
            Dim X As Integer, Y As Integer
            If Me.Nombre = "Araknobot" Then
                ' My.Forms.m_Form1 is the backing field of the default Form1 instance; testing it
                ' instead of Form1 avoids creating the form as a side effect, so these calls
                ' happen only while the form exists.
                If My.Forms.m_Form1 IsNot Nothing Then
                    Call Form1.MueveArac(Me.Id)
                End If
                Exit Sub
            End If

            If Me.Móvil = 0 Then
                'gira
                Me.DirMira += 1
                If Me.DirMira > 3 Then Me.DirMira = 0
            Else
                ' Saved so the step can be undone if the new cell turns out to be occupied.
                X = Me.eX
                Y = Me.eY
                ' SentidoGiro 0 walk, relying on TL.Y >= BR.Y: decreasing y on the TL.X side,
                ' increasing x on BR.Y, increasing y on the BR.X side, decreasing x on TL.Y. With
                ' TL (2,8) and BR (6,3), an enemy at (2,8) goes (2,7)..(2,3), (3,3)..(6,3),
                ' (6,4)..(6,8), (5,8)..(2,8). Only the first matching edge moves it, one cell per
                ' call, and each step sets DirMira to the direction e_mira will scan.
                If Me.SentidoGiro = 0 Then
                    If Me.eX = Me.TL.X And Me.eY > Me.BR.Y Then
                        Me.eY -= 1
                        Me.DirMira = 3
                        If My.Forms.m_Form1 IsNot Nothing Then
                            Call Form1.SonidoGiroAlien(Me.eX, Me.eY, Me.Nombre)
                        End If
                    ElseIf Me.eY = Me.BR.Y And Me.eX < Me.BR.X Then
                        Me.eX += 1
                        Me.DirMira = 2
                        If My.Forms.m_Form1 IsNot Nothing Then
                            Call Form1.SonidoGiroAlien(Me.eX, Me.eY, Me.Nombre)
                        End If
                    ElseIf Me.eX = Me.BR.X And Me.eY < Me.TL.Y Then
                        Me.eY += 1
                        Me.DirMira = 1
                        If My.Forms.m_Form1 IsNot Nothing Then
                            Call Form1.SonidoGiroAlien(Me.eX, Me.eY, Me.Nombre)
                        End If
                    ElseIf Me.eY = Me.TL.Y And Me.eX > Me.TL.X Then
                        Me.eX -= 1
                        Me.DirMira = 0
                        If My.Forms.m_Form1 IsNot Nothing Then
                            Call Form1.SonidoGiroAlien(Me.eX, Me.eY, Me.Nombre)
                        End If
                    End If
                Else
                    ' SentidoGiro 1 walks the same loop in reverse: increasing y on the TL.X side,
                    ' increasing x on TL.Y, decreasing y on the BR.X side, decreasing x on BR.Y.
                    If Me.eX = Me.TL.X And Me.eY < Me.TL.Y Then
                        Me.eY += 1
                        Me.DirMira = 1
                        If My.Forms.m_Form1 IsNot Nothing Then
                            Call Form1.SonidoGiroAlien(Me.eX, Me.eY, Me.Nombre)
                        End If
                    ElseIf Me.eY = Me.TL.Y And Me.eX < Me.BR.X Then
                        Me.eX += 1
                        Me.DirMira = 2
                        If My.Forms.m_Form1 IsNot Nothing Then
                            Call Form1.SonidoGiroAlien(Me.eX, Me.eY, Me.Nombre)
                        End If
                    ElseIf Me.eX = Me.BR.X And Me.eY > Me.BR.Y Then
                        Me.eY -= 1
                        Me.DirMira = 3
                        If My.Forms.m_Form1 IsNot Nothing Then
                            Call Form1.SonidoGiroAlien(Me.eX, Me.eY, Me.Nombre)
                        End If
                    ElseIf Me.eY = Me.BR.Y And Me.eX > Me.TL.X Then
                        Me.eX -= 1
                        Me.DirMira = 0
                        If My.Forms.m_Form1 IsNot Nothing Then
                            Call Form1.SonidoGiroAlien(Me.eX, Me.eY, Me.Nombre)
                        End If
                    End If
                End If
                ' Applies only when the enemy is not aiming and its cell lies on none of the four
                ' edge lines, whether inside or outside the rectangle. A ciborg instead calls
                ' Form1.AlienHuye with its id negated and stops there. Others move one cell on
                ' each axis: toward the rectangle when outside it on that axis, otherwise toward
                ' the nearer edge, with ties going to BR.X in x and BR.Y in y.
                If Me.Apuntando = False And Me.eX <> Me.TL.X And Me.eX <> Me.BR.X And Me.eY <> Me.TL.Y And Me.eY <> Me.BR.Y Then
                    If Me.Nombre = "ciborg" And My.Forms.m_Form1 IsNot Nothing Then
                        Call Form1.AlienHuye(Me.Id * -1)
                        Exit Sub
                    End If
                    If Me.eX < Me.TL.X And Me.eX < Me.BR.X Then
                        Me.eX += 1
                    ElseIf Me.eX > Me.TL.X And Me.eX > Me.BR.X Then
                        Me.eX -= 1
                    ElseIf System.Math.Abs(Me.eX - Me.TL.X) < System.Math.Abs(Me.eX - Me.BR.X) Then
                        Me.eX -= 1
                    Else
                        Me.eX += 1
                    End If
                    If Me.eY < Me.TL.Y And Me.eY < Me.BR.Y Then
                        Me.eY += 1
                    ElseIf Me.eY > Me.TL.Y And Me.eY > Me.BR.Y Then
                        Me.eY -= 1
                    ElseIf System.Math.Abs(Me.eY - Me.TL.Y) < System.Math.Abs(Me.eY - Me.BR.Y) Then
                        Me.eY += 1
                    Else
                        Me.eY -= 1
                    End If
                End If

                ' This is the form's three-argument Ocupado, not this module's private one. On a
                ' clash the position reverts, but DirMira keeps the value set by the attempted
                ' step. Without the form, moves are not checked.
                If My.Forms.m_Form1 IsNot Nothing Then
                    If Form1.Ocupado(Me.eX, Me.eY, Me.Id) Then
                        Me.eX = X
                        Me.eY = Y
                        'Le cambio el sentido para que cuando choquen se separen
                        Me.SentidoGiro = 1 - Me.SentidoGiro
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Recomputes Apuntando by scanning from the enemy's own cell toward the edge (0,
        ''' Form1.Ancho or Form1.Alto) for the cell (Form1.X, Form1.Y): DirMira 0 scans decreasing
        ''' x, 2 increasing x, 1 increasing y, 3 decreasing y. Only coordinates are compared, so
        ''' walls or anything else in between do not stop a match.
        ''' </summary>
        Public Sub e_mira()
            Dim AP As Boolean

            ' The previous aim is kept so that only a change from not aiming to aiming triggers
            ' the counter jump below.
            AP = Me.Apuntando
            Me.Apuntando = False
            Select Case Me.DirMira
                Case 0
                    'mira h
                    For X As Integer = Me.eX To 0 Step -1
                        If X = Form1.X And Me.eY = Form1.Y Then
                            Me.Apuntando = True
                            Exit For
                        End If
                    Next
                Case 2
                    'mira h
                    For X As Integer = Me.eX To Form1.Ancho
                        If X = Form1.X And Me.eY = Form1.Y Then
                            Me.Apuntando = True
                            Exit For
                        End If
                    Next
                Case 1
                    'mira v
                    For Y As Integer = Me.eY To Form1.Alto
                        If Me.eX = Form1.X And Y = Form1.Y Then
                            Me.Apuntando = True
                            Exit For
                        End If
                    Next
                Case 3
                    'mira v
                    For Y As Integer = Me.eY To 0 Step -1
                        If Me.eX = Form1.X And Y = Form1.Y Then
                            Me.Apuntando = True
                            Exit For
                        End If
                    Next
            End Select
            ' On the tick the target first comes into line, the counter jumps to half of Retardo
            ' (15 \ 2 = 7), so the first shot comes 8 ticks later rather than at once or after a
            ' full period.
            If Me.Apuntando = True And AP = False Then
                Me.ContaRetardo = Me.Retardo \ 2
            End If

        End Sub

        ''' <summary>
        ''' Fires through Form1.AtaqueAlien only when the enemy is aiming and armed. TArma 0 marks
        ''' an unarmed enemy, which spends its action doing nothing while aiming because Acción
        ''' chose this over moving. The counter is reset whether or not a shot was made.
        ''' </summary>
        Public Sub e_Tira()
            If Me.Apuntando = True Then
                If Me.TArma <> 0 Then
                    If My.Forms.m_Form1 IsNot Nothing Then
                        Call Form1.AtaqueAlien(Me.Id)
                    End If
                End If
                Me.ContaRetardo = 0
            End If
        End Sub
    End Structure

    ''' <summary>
    ''' An item held in inventories, in furniture (TMueble.Contenido) and in enemy pockets. ToString
    ''' and FromString store it as eight backslash-separated fields: id, Nombre, Cantidad, Dato1,
    ''' arma, masculino, Bloqueado, Valor.
    ''' </summary>
    Public Structure TObjeto
        Dim id As Integer
        Dim Nombre As String
        Dim Cantidad As Integer
        Dim Dato1 As Integer
        Dim arma As Boolean
        Dim masculino As Boolean
        Dim Bloqueado As Boolean
        Dim Valor As Integer
        ''' <summary>
        ''' Sets only the name, the flags and Cantidad 1; id, Dato1 and Valor stay 0.
        ''' </summary>
        Public Sub New(ByVal NombreObjeto As String, Optional ByVal GenMasculino As Boolean = True, Optional ByVal EsArma As Boolean = False, Optional ByVal BloquearObjeto As Boolean = False)
            Me.Nombre = NombreObjeto
            Me.masculino = GenMasculino
            Me.arma = EsArma
            Me.Bloqueado = BloquearObjeto
            Me.Cantidad = 1
        End Sub

        ''' <summary>
        ''' Example: id 5, "Casco", Cantidad 1, Dato1 0, arma False, masculino True, Bloqueado
        ''' False, Valor 1200 gives 5\Casco\1\0\False\True\False\1200. It is declared Overloads
        ''' rather than Overrides, so it runs only when called on a TObjeto-typed expression;
        ''' through an Object reference the base ToString runs. A backslash inside Nombre shifts
        ''' every later field when read back.
        ''' </summary>
        Public Overloads Function ToString() As String
            Dim str As String
            str = ""
            str = Me.id & "\" & Me.Nombre & "\" & Me.Cantidad & "\" & Me.Dato1 & "\" & Me.arma & "\" & Me.masculino & "\" & Me.Bloqueado & "\" & Me.Valor
            Return str
        End Function

        ''' <summary>
        ''' Reverses ToString; an empty string leaves the item untouched. Numeric fields go through
        ''' Int and Boolean fields convert from their "True"/"False" text. Fewer than eight fields
        ''' raise an index error.
        ''' </summary>
        Public Sub FromString(ByVal DatosObjeto As String)
            If DatosObjeto = "" Then Exit Sub
            Dim A() As String
            A = Split(DatosObjeto, "\")
            Me.id = Int(A(0))
            Me.Nombre = A(1)
            Me.Cantidad = Int(A(2))
            Me.Dato1 = Int(A(3))
            Me.arma = A(4)
            Me.masculino = A(5)
            Me.Bloqueado = A(6)
            Me.Valor = Int(A(7))
        End Sub
    End Structure

    ''' <summary>
    ''' Furniture covering cells X1..X2, Y1..Y2 inclusive; every piece placed in this module is a
    ''' single cell. Contiene says whether Contenido holds an item.
    ''' </summary>
    Public Structure TMueble
        Dim Id As Integer
        Dim Nombre As String
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim Y2 As Integer
        Dim DañoContacto As Integer
        Dim BalasPasan As Boolean
        Dim Estado As Boolean
        Dim Destruído As Boolean
        Dim Contiene As Boolean
        Dim Contenido As TObjeto
        Dim GuardaTrampa As Integer 'id del mueble que la activa,-1= Reloj controlado desde aquí
        Dim DañoTrampa As Integer   'dañoou el t que empotra balas

        ''' <summary>
        ''' Defaults for a new piece: intact, empty, Estado True, shots pass through. Id and bounds
        ''' stay 0 for the caller to set, as CreaMuebles does.
        ''' </summary>
        Public Sub New(ByVal NombreMueble As String)
            Me.Nombre = NombreMueble
            Me.Destruído = False
            Me.Contiene = False
            Me.BalasPasan = True
            Me.Estado = True
            Me.DañoContacto = 0  'se carga al crear los enemigos.(crecen entre creación y creación)
            Me.GuardaTrampa = 0
            Me.DañoTrampa = 0
        End Sub
        ''' <summary>
        ''' Inclusive test, so a single-cell piece at (4,6) answers True only for (4,6), and a piece
        ''' spanning X1 3 to X2 5 covers three columns.
        ''' </summary>
        Public Function Sobre(ByVal PX As Integer, ByVal PY As Integer) As Boolean
            If PX >= Me.X1 And PX <= Me.X2 And PY >= Me.Y1 And PY <= Me.Y2 Then
                Sobre = True
            Else
                Sobre = False
            End If
        End Function

    End Structure

    ''' <summary>
    ''' Weapon statistics, one entry per weapon in MatArmas and ArmasAlien; in both tables the melee
    ''' entries pair Gasta 0 with Munición and MaxMunición -1.
    ''' </summary>
    Public Structure TArma
        Dim nombre As String
        Dim Tipo As Integer '0=pegar,1= bolt, 2=rayo,3=r.sobre.elevado,4=f normal
        Dim Munición As Integer
        Dim MaxMunición As Integer  'mejora con crac
        Dim Gasta As Integer    'unidades de munición que gasta por acierto.
        Dim Daño As Integer     'mejora con criterios
        Dim Mejoras As Integer  'num (0 a n) que añade a los deseos del jugador
        Dim Usable As Boolean   'define si se puede utilizar
        Dim Alcance As Integer  ' rar largo corto
        Dim DirAlcance As Integer    '0= km desde rango, 1= siempre over(2 y 10)
        Dim id As Integer
        Dim Precio As Integer
    End Structure

    ''' <summary>
    ''' Id equals the array index; slot 0 carries Id -1 until NuevoEnemigo fills it.
    ''' </summary>
    Public MatEnemigos() As Enemigo
    ''' <summary>
    ''' Player table filled by CreaArmas (entries 1 to 10); ArmasAlien is filled by CreaArmasAlien
    ''' (entries 0 to 13).
    ''' </summary>
    Public MatArmas() As TArma
    Public ArmasAlien() As TArma

    ''' <summary>
    ''' Slot 0 is the empty entry left by ReDim, and real pieces start at 1. Its bounds are all 0,
    ''' so Ocupado treats cell (0,0) as taken.
    ''' </summary>
    Public MatMuebles() As TMueble

    Public MatObjetos() As TObjeto

    Public Inventario As New List(Of TObjeto)
    Public Almacén As New List(Of TObjeto)

    ''' <summary>
    ''' Descriptions indexed by TSala.Tipo; index 0 is the untyped placeholder and 1 to 15 are the
    ''' types assigned across this module.
    ''' </summary>
    Public TiposSalas() As String = {"", "la plataforma espacial", "un pasillo", "un despacho", "un laboratorio", "una especie de invernadero", "una clínica", "el centro de mando", _
    "la sala de máquinas", "el centro de comunicaciones", "el centro de armamento", "la central informática", "una sala de conferencias", "una zona de recreo", "un taller mecánico", "un almacén"}

    ''' <summary>
    ''' Running record of every Tipo assigned since the last CreaMapa, as text such as " 1, 2, 3, 7,
    ''' "; a repeated type is appended again.
    ''' </summary>
    Public TiposSalasExistentes As String = " "

    ''' <summary>
    ''' Current grid bounds: Mapa runs from 0 to Ancho in x and from 0 to Alto in y. Alto grows with
    ''' each row, and Ancho stays fixed once CreaMapa has laid out the first row.
    ''' </summary>
    Private Alto As Integer
    Private Ancho As Integer
    ''' <summary>
    ''' PosDivis(1..NDivis) are the x positions of the vertical walls of the current bottom row, the
    ''' last always equal to Ancho; PosDivis(0) stays 0. Eleven slots suffice: the first row reaches
    ''' at most 17 + 4 × 16 = 81 columns, and 81 \ 9 allows at most 9 rooms in any later row.
    ''' </summary>
    Private PosDivis(10) As Integer
    Private NDivis As Integer

    Public Sub Swap(ByRef Dato1 As Integer, ByRef Dato2 As Integer)
        Dim Aux As Integer = Dato1
        Dato1 = Dato2
        Dato2 = Aux
    End Sub

    ''' <summary>
    ''' Builds the whole grid and room list from scratch: a first row of 3 to 5 rooms, the remaining
    ''' rows of floor 0, every further floor, an optional mirroring, and a final door check that
    ''' only reports. NavePisos, salasPiso and CoorAscensores must already be dimensioned. Apart
    ''' from the platform and corridors, rooms keep Tipo 0 for CreaEnemigos.
    ''' </summary>
    Public Sub CreaMapa()
        Dim X As Integer, Y As Integer
        Dim AnchoPasillo As Integer


        ' Reseeds Rnd from the system timer so each level differs; every random choice below and
        ' in the called generators depends on it.
        Randomize()

        ' MatSalas(0) stays an unused slot because rooms are numbered from 1, and BuscaSala and
        ' the other room loops start there.
        ReDim MatSalas(0)
        CreadoCentroMando = False
        TiposSalasExistentes = " "

        ' Height of the first row, 10 to 17; the row spans y 0 to this value, and that line
        ' becomes its bottom wall.
        AnchoPasillo = 10 + Int(Rnd() * 8)

        ' 3 to 5 rooms in the first row.
        NDivis = 3 + Int(Rnd() * 3)
        If NDivis > 5 Then NDivis = 5

        ' Right wall of room 1 at x 10 to 17.
        PosDivis(1) = 10 + Int(Rnd() * 8)

        ReDim Preserve MatSalas(UBound(MatSalas) + 1)

        ' Room 1 is the starting platform; it is created as visited and is the only room of the
        ' first row typed here.
        With MatSalas(UBound(MatSalas))
            .x1 = 0
            .y1 = 0
            .x2 = PosDivis(1)
            .y2 = AnchoPasillo
            .Tipo = 1
            TiposSalasExistentes &= .Tipo & ", "
            .Descrip = "la plataforma espacial"
            .Visitada = True
        End With

        For X = 2 To NDivis
            ' Each further wall lies 5 to 16 columns right of the previous one; with PosDivis(1) =
            ' 12 and draws of 3 and 9, the walls land at 12, 20 and 34.
            PosDivis(X) = PosDivis(X - 1) + 5 + Int(Rnd() * 12)

            ReDim Preserve MatSalas(UBound(MatSalas) + 1)
            With MatSalas(UBound(MatSalas))
                .x1 = PosDivis(X - 1)
                .y1 = 0
                .x2 = PosDivis(X)
                .y2 = AnchoPasillo
                .Visitada = False
            End With
        Next

        ' The last wall fixes the map width, and Mapa is then allocated 0..Ancho by 0..Alto with
        ' every cell 0 (floor).
        Ancho = PosDivis(NDivis)
        Alto = AnchoPasillo
        ReDim Mapa(Ancho, Alto)

        'pasillo
        Borra(0, AnchoPasillo)
        ' With the first row cleared, its bottom line y = Alto becomes wall.
        Pared(0, Alto, Ancho, Alto)

        'muros delimitadores
        For X = 1 To NDivis
            ' A vertical wall at every PosDivis; the last one is the right border x = Ancho.
            Pared(PosDivis(X), 0, PosDivis(X), Alto)
        Next

        'puerta
        For X = 1 To NDivis - 1
            ' One door in each inner wall (not the border) at y from 2 to Alto - 1; with Alto 12,
            ' 2 + Int(Rnd() * 10) gives 2..11.
            Mapa(PosDivis(X), 2 + Int(Rnd() * (Alto - 2))) = 2
        Next

        'crea n pisos
        For Y = 1 To NavePisos(0) - 2
            ' Floor 0 gets NavePisos(0) rows in all: the first row, NavePisos(0) - 2 from this
            ' loop, and the final row below. With NavePisos(0) = 1 the loop is empty but the final
            ' row is still added, giving 2 rows.
            AgregaFila(False)
        Next Y
        ' Ultima = True rules out the corridor branch, so floor 0 always ends with a row of rooms.
        AgregaFila(True)
        ' Records where floor 0 ends in MatSalas before other floors append their rooms.
        salasPiso(0) = UBound(MatSalas)
        ' No floor link yet; ConectaPlantas overwrites these when there is more than one floor,
        ' and ColocaObjetivo reads the sign.
        CoorAscensores(0, 0) = -1
        CoorAscensores(1, 0) = -1
        'crea el resto dde pisos
        If UBound(NavePisos) > 0 Then
            ' Each further floor is appended below the previous one in the same grid.
            For i As Integer = 1 To UBound(NavePisos)
                AgregaPlanta(i)
            Next
        End If

        ' Mirrors the finished layout with a random 0..3: 0 leaves it, 1 flips x, 2 flips y, 3
        ' flips both. It runs before any enemy or furniture exists, so only Mapa and MatSalas need
        ' transforming.
        GiraMapa2(Int(Rnd() * 4))

        'comprueba la correcta colocación de las puertas
        Dim CN As Integer
        CN = 0
        ' Door check: a door cut into a straight wall has wall on two sides, so a count above two
        ' means a third side is blocked, and a message box reports the cell. Nothing is changed.
        For A1 As Integer = 0 To UBound(Mapa, 1)
            For A2 As Integer = 0 To UBound(Mapa, 2)
                If Mapa(A1, A2) = 2 Then
                    CN += 1
                    Dim MuyRodeada As Integer
                    MuyRodeada = 0
                    If A1 > 0 Then If Mapa(A1 - 1, A2) = 1 Then MuyRodeada += 1
                    If A1 < UBound(Mapa, 1) Then If Mapa(A1 + 1, A2) = 1 Then MuyRodeada += 1
                    If A2 > 0 Then If Mapa(A1, A2 - 1) = 1 Then MuyRodeada += 1
                    If A2 < UBound(Mapa, 2) Then If Mapa(A1, A2 + 1) = 1 Then MuyRodeada += 1
                    If MuyRodeada > 2 Then
                        MsgBox("Problemas con puerta en " & A1 & ", : tiene " & MuyRodeada & " obstáculos alrededor")
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Sets rows ini through fin to floor over the full width 0..Ancho, bounds inclusive.
    ''' </summary>
    Sub Borra(ByVal ini As Integer, ByVal fin As Integer)
        Dim X As Integer, Y As Integer
        For X = 0 To Ancho
            For Y = ini To fin
                Mapa(X, Y) = 0
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fills the inclusive rectangle X1..X2, y1..Y2 with wall; with X1 = X2 or y1 = Y2 it draws a
    ''' single line, which is how every wall here is drawn.
    ''' </summary>
    Sub Pared(ByVal X1 As Integer, ByVal y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        Dim X As Integer, Y As Integer
        For X = X1 To X2
            For Y = y1 To Y2
                Mapa(X, Y) = 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Appends one row below the current bottom wall (the old Alto) and leaves PosDivis and NDivis
    ''' describing it for the next call. Half the time, unless Ultima is set or the row above is a
    ''' single room, the row is one full-width corridor with a door into each room above. Otherwise
    ''' it is a row of new rooms, each reached by at least one door from above, with side doors
    ''' between them and some rooms split in two.
    ''' </summary>
    Public Sub AgregaFila(ByVal Ultima As Boolean)
        Dim AnchoPasillo As Integer
        Dim DivNuevas As Boolean
        Dim X As Integer
        Dim PuertaX As Integer
        Dim Aux(10) As Integer

        ' AnchoPasillo here is the y of the wall line between the row above and the new one; every
        ' door from above is cut into this line.
        AnchoPasillo = Alto

        ' NDivis > 1 keeps one corridor from following another, because a corridor leaves NDivis
        ' at 1.
        If Not (Ultima) And NDivis > 1 And Rnd() < 0.5 Then
            '= NO MODIFICAR ANCHO ========================
            Alto = Alto + (4 + Int(Rnd() * 3))

            ReDim Preserve Mapa(Ancho, Alto)
            ' Clearing starts one line below the boundary, so the boundary wall survives; the new
            ' bottom and the right border are then closed.
            Borra(AnchoPasillo + 1, Alto)
            Pared(0, Alto, Ancho, Alto)
            Pared(Ancho, AnchoPasillo, Ancho, Alto)

            'coloca puertas
            '1er hueco
            PuertaX = 1 + Int(Rnd() * (PosDivis(1) - 1))
            Mapa(PuertaX, AnchoPasillo) = 2
            For X = 2 To NDivis
                ' For each further room above, x lies strictly between its two walls; with walls
                ' at 12 and 20, 13 + Int(Rnd() * 7) gives 13..19.
                PuertaX = PosDivis(X - 1) + 1 + Int(Rnd() * (PosDivis(X) - PosDivis(X - 1) - 1))
                Mapa(PuertaX, AnchoPasillo) = 2
            Next
            ' The corridor is now the only room of the bottom row, so the next row's door loop
            ' places a single door anywhere in 1..Ancho - 1.
            NDivis = 1
            PosDivis(1) = Ancho

            '=crea ----------------------------------------
            ReDim Preserve MatSalas(UBound(MatSalas) + 1)
            ' The corridor gets Tipo 2 here, so CreaEnemigos keeps it as a corridor.
            With MatSalas(UBound(MatSalas))
                .x1 = 0
                .y1 = AnchoPasillo
                .x2 = PosDivis(1)
                .y2 = Alto
                .Tipo = 2
                TiposSalasExistentes &= .Tipo & ", "
                .Descrip = "un pasillo"
                .Visitada = False
            End With

        Else
            'PARAMETROS NUEVA FILA======
            Dim NuevasX As Integer
            Dim nuAr As Integer
            ' Row of rooms 8 to 17 cells tall.
            Alto = Alto + (8 + Int(Rnd() * 10))

            ReDim Preserve Mapa(Ancho, Alto)

            'pasillo
            Borra(AnchoPasillo + 1, Alto)


            Pared(0, Alto, Ancho, Alto)

            ' Room count for the new row: Ancho \ 9 minus 0 to 2, but at least 2; with Ancho 50
            ' that is 3 to 5.
            NuevasX = Ancho \ 9 - Int(Rnd() * 3)
            If NuevasX <= 1 Then NuevasX = 2

            Dim Gr As Integer
            Dim N1 As Integer, An As Integer
            ' Splits the width into NuevasX rooms: Gr is the width still free, An an even share of
            ' it for the rooms left, and each room takes 5 to An - 1 columns. With Ancho 50 and 4
            ' rooms: An 16, width 12, wall at 12; An 19, width 10, wall at 22; An 28, width 20,
            ' wall at 42; the last room keeps 8.
            Gr = Ancho
            For X = 1 To NuevasX - 1
                An = Gr \ (NuevasX - X)
                N1 = 5 + Int(Rnd() * (An - 5))
                If X = 1 Then Aux(X) = N1 Else Aux(X) = Aux(X - 1) + N1
                Gr -= N1
                ' If fewer than 5 columns are left, this wall moves halfway between the previous
                ' wall and the border. The / result is rounded on assignment to Integer, halves to
                ' even, so 42 + 7 / 2 = 45.5 is stored as 46.
                If Gr < 5 Then
                    Aux(X) = Aux(X - 1) + (Ancho - Aux(X - 1)) / 2
                    Gr = Ancho - Aux(X) - 1
                End If
            Next
            ' The last room always ends at the right border.
            Aux(NuevasX) = Ancho

            For X = 1 To NuevasX
                ' Each wall runs from the boundary line down to the new bottom; the one at
                ' Aux(NuevasX) repeats the border.
                Pared(Aux(X), AnchoPasillo, Aux(X), Alto)
            Next


            '--COLOCA PUERTAS

            'nuevo:
            '1er hueco: busca una puerta en la fila d eabajo
            Do
                ' A door is cut only where the cell just below the boundary is floor, so it never
                ' lands where a new vertical wall meets the boundary.
                PuertaX = 1 + Int(Rnd() * (PosDivis(1) - 1))
            Loop While Mapa(PuertaX, AnchoPasillo + 1) > 0
            Mapa(PuertaX, AnchoPasillo) = 2
            ' Same for the other rooms above, each door kept strictly between that room's walls.
            For X = 2 To NDivis
                PuertaX = PosDivis(X - 1) + 1 + Int(Rnd() * (PosDivis(X) - PosDivis(X - 1) - 1))
                Do While Mapa(PuertaX, AnchoPasillo + 1) > 0
                    PuertaX = PosDivis(X - 1) + 1 + Int(Rnd() * (PosDivis(X) - PosDivis(X - 1) - 1))
                Loop
                Mapa(PuertaX, AnchoPasillo) = 2
            Next

            ' Every new room must open upward. If no boundary door falls in its columns
            ' Aux(i)..Aux(i+1) - 1, one is added where the cell above the boundary is floor, which
            ' keeps it off the walls of the row above.
            For i As Integer = 0 To NuevasX - 1
                DivNuevas = False
                For nuAr = Aux(i) To Aux(i + 1) - 1
                    If Mapa(nuAr, AnchoPasillo) = 2 Then
                        DivNuevas = True
                        Exit For
                    End If
                Next

                If Not (DivNuevas) Then
                    Do
                        PuertaX = Aux(i) + 1 + Int(Rnd() * (Aux(i + 1) - Aux(i) - 1))
                    Loop While Mapa(PuertaX, AnchoPasillo - 1) > 0
                    Mapa(PuertaX, AnchoPasillo) = 2
                End If
            Next

            '=====
            Dim ancho1 As Integer
            Dim Alto1 As Integer
            ' Optionally splits each new room with a horizontal wall. Heights here are at least 8,
            ' so once ancho1 > 7 the height test always holds and the split comes down to width
            ' above 7 and a 40% draw. A room that is not split gets one side door on its right
            ' wall instead.
            For i As Integer = 0 To NuevasX - 1
                ancho1 = Aux(i + 1) - Aux(i)
                Alto1 = Alto - AnchoPasillo

                If (ancho1 > 7) And ((Alto1 > 12) Or (ancho1 + Alto1 >= 13)) And Rnd() < 0.4 Then
                    'ancho
                    Alto1 = AnchoPasillo + (Alto - AnchoPasillo) / 2
                    ' If the side door left by the previous room's iteration sits on this room's
                    ' left wall exactly at the split height, it is recreated one cell higher
                    ' before the split wall covers it.
                    If Mapa(Aux(i), Alto1) = 2 Then
                        Mapa(Aux(i), Alto1 - 1) = 2
                    End If
                    ' Wall across the room, then a door at its middle: left wall 12 and width 9
                    ' give 12 + 4.5, rounded to 16.
                    Pared(Aux(i), Alto1, Aux(i + 1), Alto1)
                    Mapa(Aux(i) + ancho1 / 2, Alto1) = 2

                    'crea1

                    'crea etiquetas
                    ReDim Preserve MatSalas(UBound(MatSalas) + 1)
                    ' Two room records share the split line: the upper half runs from the boundary
                    ' to it, the lower half from it to the bottom.
                    With MatSalas(UBound(MatSalas))
                        .x1 = Aux(i)
                        .y1 = AnchoPasillo
                        .x2 = Aux(i + 1)
                        .y2 = Alto1
                        .Visitada = False
                    End With

                    ReDim Preserve MatSalas(UBound(MatSalas) + 1)
                    With MatSalas(UBound(MatSalas))
                        .x1 = Aux(i)
                        .y1 = Alto1
                        .x2 = Aux(i + 1)
                        .y2 = Alto
                        .Visitada = False
                    End With
                    '------

                    ' pared muy alto
                    If (i + 1) < NuevasX Then
                        ' The right wall gets a door at the middle of each half so both halves
                        ' reach the next room; the last room is skipped because its right wall is
                        ' the border. With height 13, half is 6.5, stored as 6, and the doors go 3
                        ' and 9 cells below the boundary.
                        Alto1 = (Alto - AnchoPasillo) / 2
                        Mapa(Aux(i + 1), AnchoPasillo + Alto1 / 2) = 2
                        Mapa(Aux(i + 1), AnchoPasillo + Alto1 + Alto1 / 2) = 2
                    End If
                Else
                    ' One door on the right wall (except for the last room) at y from one below
                    ' the boundary to two above the bottom; with height 10 that is 1..8 cells
                    ' below the boundary.
                    If (i + 1) < NuevasX Then
                        Alto1 = AnchoPasillo + 1 + Int(Rnd() * (Alto - AnchoPasillo - 2))
                        Mapa(Aux(i + 1), Alto1) = 2
                    End If

                    ReDim Preserve MatSalas(UBound(MatSalas) + 1)
                    With MatSalas(UBound(MatSalas))
                        .x1 = Aux(i)
                        .y1 = AnchoPasillo
                        .x2 = Aux(i + 1)
                        .y2 = Alto
                        .Visitada = False
                    End With
                End If
            Next

            ' Copies all eleven slots, so entries above NuevasX become 0 and PosDivis(0) stays 0.
            NDivis = NuevasX 'ojo
            For i As Integer = 0 To UBound(PosDivis)
                PosDivis(i) = Aux(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Set once a room has been made the command center (Tipo 7) in the current CreaEnemigos pass.
    ''' </summary>
    Private CreadoCentroMando As Boolean
    ''' <summary>
    ''' Target cell chosen by ColocaObjetivo; -1 until then.
    ''' </summary>
    Public XObjetivo As Integer = -1, YObjetivo As Integer = -1
    ''' <summary>
    ''' CreaEnemigos sets this to 7 when it makes a large room the command center.
    ''' </summary>
    Public TipoObjetivo As Integer
    Public DatoObjetivo As Integer = 0
    Public Dato2Objetivo As Integer = 0
    Public Dato3Objetivo As String = ""
    Public OConseguido As Boolean = False
    Public OAbortado As Boolean = False
    Public MisiónAbortada As Boolean = False
    Public DatoDistancia As Integer = 0
    Public TiposODisponibles As New List(Of Integer)
    ''' <summary>
    ''' Types every untyped room by interior area and fills rooms 2 and up with enemies. It walks
    ''' from the last room down to room 2, so room 1, the platform, stays empty. Rooms of up to 50
    ''' interior cells become offices, larger ones get a random type, and a room of more than 50
    ''' cells drawn in advance becomes the command center if still untyped. Room 2 becomes the
    ''' command center if the pass reaches it without one.
    ''' </summary>
    Public Sub CreaEnemigos()
        Dim SalaAl As Integer
        Dim Cuenta As Integer
        Dim AuxTipos As String
        Dim i As Integer, j As Integer, K As Integer

        CreadoCentroMando = False

        'obtiene sala de alta densidad
        Do
            ' Interior cells exclude both bounding walls, so a room spanning x 12..20 and y 0..12
            ' has 7 × 11 = 77. SalaAl is drawn from 3 up to the last room and redrawn until it has
            ' more than 50, so at least one such room must exist or this loop never ends.
            SalaAl = 3 + Int(Rnd() * (UBound(MatSalas) - 2))
            With MatSalas(SalaAl)
                Cuenta = (.x2 - .x1 - 1) * (.y2 - .y1 - 1)
            End With
        Loop While Cuenta <= 50

        'Crear enemigos por sala
        ReDim MatEnemigos(0)
        ' Id -1 marks slot 0 as free, so the first NuevoEnemigo fills it instead of growing the
        ' array.
        MatEnemigos(0).Id = -1
        i = 0
        AuxTipos = ""
        For j = UBound(MatSalas) To 2 Step -1
            With MatSalas(j)
                Cuenta = (.x2 - .x1 - 1) * (.y2 - .y1 - 1)
                ' Rooms are visited downward, so by room 2 SalaAl (3 or more) has already had its
                ' turn.
                If j = 2 And Not CreadoCentroMando Then
                    .Tipo = 7
                    .Descrip = TiposSalas(.Tipo)
                    TiposSalasExistentes &= .Tipo & ", "
                    CreadoCentroMando = True
                End If
                ' Small rooms become offices if untyped and get one static enemy with even odds;
                ' typed rooms such as corridors keep their type but still get the draw.
                If Cuenta <= 50 Then
                    If .Tipo = 0 Then
                        '2x2 = 2-4  3x3=6-9   4x4=12-16
                        .Tipo = 3
                        TiposSalasExistentes &= .Tipo & ", "
                        .Descrip = "un despacho"
                    End If
                    If Rnd() < 0.5 Then NuevoEnemigo(j, True)
                ElseIf Cuenta <= 100 Then
                    ' SalaAl becomes the command center; any other medium room draws from 4, 6, 9,
                    ' 10, 11 and 13, redrawing while the type is already in AuxTipos. Only 7 to 11
                    ' are recorded there, so 9, 10 and 11 appear at most once per pass while 4, 6
                    ' and 13 can repeat, which also guarantees the redraw ends.
                    If .Tipo = 0 Then
                        If j = SalaAl Then
                            .Tipo = 7
                            TiposSalasExistentes &= .Tipo & ", "
                            CreadoCentroMando = True
                        Else
                            'elige tipo sala
                            Do
                                .Tipo = Choose(1 + Int(Rnd() * 6), 4, 6, 9, 10, 11, 13)
                            Loop While InStr(AuxTipos, .Tipo) > 0
                            TiposSalasExistentes &= .Tipo & ", "
                        End If
                        If .Tipo = 7 Or .Tipo = 8 Or .Tipo = 9 Or .Tipo = 10 Or .Tipo = 11 Then
                            AuxTipos &= .Tipo & ", "
                        End If
                        .Descrip = TiposSalas(.Tipo)
                    End If

                    '1 0 2 enemigos +
                    For K = 1 To 2
                        ' Two enemies per medium room, each static with 30% odds and patrolling
                        ' otherwise.
                        If Rnd() < 0.3 Then
                            NuevoEnemigo(j, True)
                        Else
                            NuevoEnemigo(j, False)
                        End If
                    Next
                Else
                    'salas grandes
                    If .Tipo = 0 Then
                        ' Large rooms (over 100 cells): SalaAl becomes the command center and sets
                        ' TipoObjetivo; any other draws one of 5, 8, 12, 13, 14, 15, with repeats
                        ' allowed.
                        If j = SalaAl Then
                            .Tipo = 7
                            TipoObjetivo = 7
                            TiposSalasExistentes &= .Tipo & ", "
                            CreadoCentroMando = True
                        Else
                            .Tipo = Choose(1 + Int(Rnd() * 6), 5, 8, 12, 13, 14, 15)
                            TiposSalasExistentes &= .Tipo & ", "
                        End If
                        .Descrip = TiposSalas(.Tipo)
                    End If
                    'crear n enemigos
                    For K = 1 To 1 + Cuenta \ 50
                        ' 1 + Cuenta \ 50 enemies: 101 interior cells give 3, 150 give 4.
                        If Rnd() < 0.3 Then
                            NuevoEnemigo(j, True)
                        Else
                            NuevoEnemigo(j, False)
                        End If
                    Next
                End If
                'i cuenta res new enemigos
                CheckBloqueos(j, i + 1, UBound(MatEnemigos))
                ' CheckBloqueos was just run only over the enemies added for this room, indices i
                ' + 1 to the end, and i now moves past them. When the room got none, that range
                ' was empty.
                i = UBound(MatEnemigos)
            End With
        Next
    End Sub
    ''' <summary>
    ''' Race index 1 to 3 into NombresRazas and NombreRazas; NuevoEnemigo also uses it to rename
    ''' roles and offset weapons.
    ''' </summary>
    Public Razaenemigos As Integer
    Public NombresRazas() As String = {"", "Droides", "Xiloae", "Zorne"}
    Public NombreRazas() As String = {"", "Droide", "Xiloa", "Zorn"}
    ''' <summary>
    ''' Rank titles; CreaRegalos picks the gift list by Perfil_Rango in bands 0-4, 5-8, 9-12 and 13
    ''' up.
    ''' </summary>
    Public Rangos() As String = {"Aspirante", "Soldado", "Soldado de primera", "cabo", "Sargento segundo", "Sargento primero", "Subteniente", "Teniente", "Capitán segundo ", "Capitán primero", _
    "Mayor", "Teniente coronel", "Coronel", "General brigadier", "General de brigada", "General de división"}

    ''' <summary>
    ''' Player profile; within this module only Perfil_Rango is read, by CreaRegalos.
    ''' </summary>
    Public Perfil_Nombre As String
    Public Perfil_Rango As Integer
    Public Perfil_Créditos As Integer
    Public Perfil_enemigosMat As Integer
    Public perfil_ORecuperados As Integer
    Public Perfil_salud As Integer
    Public Perfil_EscudoMax As Integer
    Public Perfil_escudoActual As Integer
    Public Perfil_NumMisionesRealizadas As Integer
    Public Perfil_NumMisionesNoCompletadas As Integer
    Public Perfil_MisionesPendientes As String
    Public Perfil_RazaEnemActual As Integer
    Public Perfil_Puntos As Integer
    Public Perfil_Armas(2, 10) As Integer
    Public Perfil_Cargadores(10) As Integer
    Public Misión_EnemigosMat As Integer

    ''' <summary>
    ''' Adds one enemy to room EnSala. Its role, weapon and base health come from the room type and
    ''' race, and health is scaled by Dificultad. It is placed either as a static sentry on a random
    ''' cell or as a patroller with a random rectangle inside the room, and its starting cell is
    ''' written into Mapa as 1000 + Id.
    ''' </summary>
    Private Sub NuevoEnemigo(ByVal EnSala As Integer, Optional ByVal estático As Boolean = False)

        Dim ys As Integer, xs As Integer
        Dim Vy As Integer, Vx As Integer
        Dim Altogirox As Single
        Dim X1 As Integer, X2 As Integer, Y1 As Integer, Y2 As Integer
        ' Slot 0 is reused while it still carries Id -1; after that each enemy grows the array by
        ' one, keeping Id equal to the index.
        If MatEnemigos(UBound(MatEnemigos)).Id <> -1 Then
            ReDim Preserve MatEnemigos(UBound(MatEnemigos) + 1)
        End If

        With MatEnemigos(UBound(MatEnemigos))
            .Activo = True
            .DañoContacto = 0
            .Nombre = NombreRazas(Razaenemigos)
            .Id = UBound(MatEnemigos)
            ' Acts every 15 ticks; the counter starts at 0..14 so enemies created together do not
            ' all act on the same tick.
            .Retardo = 15
            .ContaRetardo = Int(Rnd() * .Retardo)
            .NumSalaContiene = EnSala
            .BolsilloVacío = True

            ' Role by room type. Guards carry TArma 4 except in the armament center (type 10).
            ' Scientists and gardeners get TArma 0, which e_Tira treats as unable to fire.
            Select Case MatSalas(EnSala).Tipo
                Case 2
                    'pasillo
                    .Nombre = "Guardia " & .Nombre
                    .TArma = 4
                    .Vida = 10
                Case 3
                    'despacho
                    .Nombre = "teniente " & .Nombre
                    .TArma = 2
                    .Vida = 7
                Case 4
                    'un laboratorio
                    If Rnd() < 0.4 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 4
                        .Vida = 10
                    Else
                        .Nombre = "científico " & .Nombre
                        .TArma = 0
                        .Vida = 5
                    End If
                Case 5
                    '= una especie de invernadero
                    If Rnd() < 0.4 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 4
                        .Vida = 10
                    Else
                        .Nombre = "jardinero " & .Nombre
                        If Razaenemigos = 2 Then .Nombre = "Pastor Xiloae"
                        .TArma = 0
                        .Vida = 5
                    End If
                Case 6
                    'una clinica
                    .Nombre = "Médico " & .Nombre
                    If Razaenemigos = 2 Then .Nombre = "Curandero xiloae"
                    .TArma = 1
                    .Vida = 4
                Case 7
                    'Centro de mando
                    If Rnd() < 0.4 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 4
                        .Vida = 10
                    Else
                        .Nombre = "piloto " & .Nombre
                        .TArma = 3
                        .Vida = 8
                    End If
                Case 8
                    'sala máquinas
                    If Rnd() < 0.4 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 4
                        .Vida = 10
                    Else
                        .Nombre = "mecánico  " & .Nombre
                        .TArma = 1
                        .Vida = 10
                    End If
                Case 9
                    'sala com
                    If Rnd() < 0.3 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 4
                        .Vida = 10
                    Else
                        .Nombre = "técnico " & .Nombre
                        .TArma = 1
                        .Vida = 5
                    End If
                Case 10
                    'Centro armamento
                    If Rnd() < 0.5 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 2
                        .Vida = 10
                    Else
                        .Nombre = "técnico  " & .Nombre
                        .TArma = 1
                        .Vida = 5
                    End If
                Case 11
                    'ordenador central
                    If Rnd() < 0.4 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 4
                        .Vida = 10
                    Else
                        .Nombre = "técnico  " & .Nombre
                        .TArma = 1
                        .Vida = 5
                    End If
                Case 12
                    If Rnd() < 0.3 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 4
                        .Vida = 10
                    Else
                        .Nombre = "científico " & .Nombre
                        .TArma = 0
                        .Vida = 4
                    End If
                Case 13
                    'Zona de recreo 40% guard, 20 tec, 20 cient 20 pil
                    Altogirox = Rnd() * 10
                    If Altogirox < 4 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 4
                        .Vida = 10
                    ElseIf Altogirox < 6 Then
                        .Nombre = "técnico  " & .Nombre
                        .TArma = 1
                        .Vida = 5
                    ElseIf Altogirox < 8 Then
                        .Nombre = "científico " & .Nombre
                        .TArma = 0
                        .Vida = 5
                    Else
                        .Nombre = "piloto " & .Nombre
                        .TArma = 3
                        .Vida = 8
                    End If
                Case 14
                    'taller
                    If Rnd() < 0.4 Then
                        .Nombre = "Guardia " & .Nombre
                        .TArma = 4
                        .Vida = 10
                    Else
                        .Nombre = "mecánico  " & .Nombre
                        .TArma = 1
                        .Vida = 10
                    End If
                Case 15
                    'Guardia
                    .Nombre = "Guardia " & .Nombre
                    .TArma = 4
                    .Vida = 10
            End Select

            ' Exact, case- and space-sensitive matches on the full name. NombreRazas(3) is "Zorn",
            ' so "Guardia Zorn" becomes "Cazarrecompensas zorn", the word CambiaSala later tests
            ' for race 3.
            If Razaenemigos = 3 And .Nombre = "científico Zorn" Then .Nombre = "Sabio zorn"
            If Razaenemigos = 3 And .Nombre = "técnico Zorn" Then .Nombre = "Especialista zorn"
            If Razaenemigos = 3 And .Nombre = "Guardia Zorn" Then .Nombre = "Cazarrecompensas zorn"
            If Razaenemigos = 3 And .Nombre = "teniente Zorn" Then .Nombre = "Lord zorn"

            ' Offsets the weapon number by race: base values 1..4 stay 1..4 for race 1, become
            ' 5..8 for race 2 and 9..12 for race 3, matching the groups of four in CreaArmasAlien.
            ' 0 (unarmed) is never shifted.
            If Razaenemigos = 2 And .TArma > 0 Then .TArma += 4
            If Razaenemigos = 3 And .TArma > 0 Then .TArma += 8
            ' Dificultad is a Single, and the product is rounded on assignment to Integer, halves
            ' to even: Vida 7 at 1.5 gives 10.5, stored as 10.
            .Vida = .Vida * Dificultad

            ' Placement margin two cells inside the bounding walls, cut to one on a side that
            ' starts at the map edge (x1 or y1 of 0): a room at x 0..12 allows 1..10, a room at x
            ' 12..20 allows 14..18.
            With MatSalas(EnSala)
                X1 = .x1 + 2
                X2 = .x2 - 2
                Y1 = .y1 + 2
                Y2 = .y2 - 2
                If X1 = 2 Then X1 = 1
                If Y1 = 2 Then Y1 = 1
            End With

            With MatEnemigos(UBound(MatEnemigos))
                ' Static sentry: random facing, a cell from X1 to X2 - 1 and Y1 to Y2 - 1, and a
                ' patrol rectangle collapsed onto that cell, which is how EnRecorrido sees it.
                If estático Then
                    .Móvil = 0
                    .DirMira = Int(Rnd() * 4)
                    If .DirMira > 3 Then .DirMira = 3
                    .eX = X1 + Int(Rnd() * (X2 - X1))
                    If .eX > X2 Then .eX = X2
                    .eY = Y1 + Int(Rnd() * (Y2 - Y1))
                    If .eY > Y2 Then .eY = Y2
                    .TL.X = .eX
                    .TL.Y = .eY
                    .BR.X = .eX
                    .BR.Y = .eY
                Else
                    .Móvil = 1

                    '= Busca un movimiento de movilidad
                    Do
                        ' Patrol x range: Vx from X1 to X2 - 1 and Vy from X1 + 1 to X2, redrawn
                        ' until they are at least 2 apart unless the span itself is under 2. With
                        ' X1 3 and X2 9 a pair like 5 and 6 is rejected; a span of exactly 2 pins
                        ' Vx to X1.
                        Vx = X1 + Int(Rnd() * (X2 - X1))
                        If X2 - X1 = 2 Then Vx = X1
                        Vy = X1 + 1 + Int(Rnd() * (X2 - X1))
                    Loop While Math.Abs(Vx - Vy) < 2 And Math.Abs(X1 - X2) >= 2

                    ' Same for the y range in ys and xs, here redrawn only while the span exceeds
                    ' 2.
                    Do
                        ys = Y1 + Int(Rnd() * (Y2 - Y1))
                        If Y2 - Y1 = 2 Then ys = Y1
                        xs = Y1 + 1 + Int(Rnd() * (Y2 - Y1))
                    Loop While Math.Abs(xs - ys) < 2 And Math.Abs(Y1 - Y2) > 2

                    ' Orders the ranges so TL.X <= BR.X and TL.Y >= BR.Y (ys is made the larger),
                    ' the orientation e_Mover walks.
                    If Vy < Vx Then Swap(Vx, Vy)
                    If ys < xs Then Swap(ys, xs)

                    .TL.X = Vx : .TL.Y = ys
                    .BR.X = Vy : .BR.Y = xs

                    .Recoloca()
                End If

                ' Only the starting cell is marked, overwriting whatever value it held.
                Mapa(.eX, .eY) = 1000 + .Id
            End With

        End With
    End Sub

    ''' <summary>
    ''' Checks each static enemy among indices Inferior..Superior that stands on the patrol line of
    ''' another enemy in that range. It tries up to 10 random cells of room NSala and moves the
    ''' enemy, with its collapsed rectangle, to the first cell off every such line. After 10
    ''' failures the enemy stays where it was.
    ''' </summary>
    Private Sub CheckBloqueos(ByVal NSala As Integer, ByVal Inferior As Integer, ByVal Superior As Integer)
        Dim X As Integer, Y As Integer
        If Inferior > Superior Then Exit Sub
        For i As Integer = Inferior To Superior
            If MatEnemigos(i).Móvil = 0 Then
                If EnRecorrido(i, Inferior, Superior) Then
                    For k As Integer = 1 To 10
                        With MatSalas(NSala)
                            ' Candidates run from two inside the left and top walls to one inside
                            ' the right and bottom: x1 12 and x2 20 give 14..19.
                            X = .x1 + 2 + Int(Rnd() * (.x2 - .x1 - 2))
                            Y = .y1 + 2 + Int(Rnd() * (.y2 - .y1 - 2))
                        End With
                        If Not (EnRecorrido(i, Inferior, Superior, X, Y)) Then
                            With MatEnemigos(i)
                                .eX = X
                                .eY = Y
                                .TL.X = X : .BR.X = X : .TL.Y = Y : .BR.Y = Y
                            End With
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' True when the point lies on an edge of the patrol rectangle of any other enemy in Inf..Sup,
    ''' using TL.Y &gt;= BR.Y for the y ranges. With TL (3,9) and BR (8,4), the points (3,6) and
    ''' (5,9) are on it and (5,6) is not. A static enemy's collapsed rectangle matches only its own
    ''' cell.
    ''' </summary>
    Private Function EnRecorrido(ByVal IdEstatico As Integer, ByVal Inf As Integer, ByVal Sup As Integer, Optional ByVal XCheck As Integer = -1, Optional ByVal YCheck As Integer = -1) As Boolean
        'controla que las novedades sean diferentes de las coordenadas de los indv móviles.
        Dim E1X As Integer, E1Y As Integer

        ' XCheck -1 means test the enemy's own cell; any other value tests (XCheck, YCheck).
        If XCheck = -1 Then
            E1X = MatEnemigos(IdEstatico).eX
            E1Y = MatEnemigos(IdEstatico).eY
        Else
            E1X = XCheck
            E1Y = YCheck
        End If

        EnRecorrido = False
        For i As Integer = Inf To Sup
            If i <> IdEstatico Then
                With MatEnemigos(i)
                    If E1X = .TL.X And E1Y <= .TL.Y And E1Y >= .BR.Y Then
                        EnRecorrido = True
                    End If
                    If E1X = .BR.X And E1Y <= .TL.Y And E1Y >= .BR.Y Then
                        EnRecorrido = True
                    End If
                    If E1Y = .TL.Y And E1X >= .TL.X And E1X <= .BR.X Then
                        EnRecorrido = True
                    End If
                    If E1Y = .BR.Y And E1X >= .TL.X And E1X <= .BR.X Then
                        EnRecorrido = True
                    End If
                End With
                If EnRecorrido Then Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Fills the player's weapon table at indices 1 to 10 and leaves slot 0 at defaults. Each
    ''' entry's id equals its index, and each starts with Munición equal to MaxMunición. Prices rise
    ''' with the index from 2000 to 140000; entry 1, the melee weapon, has Precio -1.
    ''' </summary>
    Sub CreaArmas()
        ReDim MatArmas(10)
        Dim num As Integer

        'Idea: 3 tipos de guantes,(daño) /varios accessories
        num = 1
        MatArmas(num).nombre = "Machete eléctrico"
        MatArmas(num).Alcance = 2 ' rar largo corto
        MatArmas(num).DirAlcance = 0    '0= km desde rango, constante
        MatArmas(num).Daño = 4
        MatArmas(num).Gasta = 0    '0= constante, sin munic
        MatArmas(num).id = 1
        MatArmas(num).MaxMunición = -1    '0= constante, sin munic
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = -1
        MatArmas(num).Tipo = 0  'pegar
        MatArmas(num).Usable = True
        MatArmas(num).Precio = -1

        num = 2
        MatArmas(num).Alcance = 5
        MatArmas(num).Daño = 7
        MatArmas(num).DirAlcance = 1
        MatArmas(num).Gasta = 1
        MatArmas(num).id = 2
        MatArmas(num).MaxMunición = 10
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = 10    '-1= constante, sin munic
        MatArmas(num).nombre = "Pistola bolter"
        MatArmas(num).Precio = 2000
        MatArmas(num).Tipo = 1
        MatArmas(num).Usable = True

        num = 3
        MatArmas(num).Alcance = 5
        MatArmas(num).Daño = 10
        MatArmas(num).DirAlcance = 1
        MatArmas(num).Gasta = 1
        MatArmas(num).id = 3
        MatArmas(num).MaxMunición = 10
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = 10
        MatArmas(num).nombre = "Bolter"
        MatArmas(num).Precio = 6000
        MatArmas(num).Tipo = 1
        MatArmas(num).Usable = True

        num = 4
        MatArmas(num).Alcance = -1
        MatArmas(num).Daño = 7
        MatArmas(num).DirAlcance = 1
        MatArmas(num).Gasta = 1
        MatArmas(num).id = 4
        MatArmas(num).MaxMunición = 10
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = 10
        MatArmas(num).nombre = "Pistola de energía"
        MatArmas(num).Precio = 15000
        MatArmas(num).Tipo = 2
        MatArmas(num).Usable = True

        num = 5
        MatArmas(num).Alcance = -2
        MatArmas(num).Daño = -1
        MatArmas(num).DirAlcance = 1
        MatArmas(num).Gasta = 1
        MatArmas(num).id = 5
        MatArmas(num).MaxMunición = 3
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = 3
        MatArmas(num).nombre = "Lanzamisiles"
        MatArmas(num).Precio = 40000
        MatArmas(num).Tipo = 3
        MatArmas(num).Usable = True

        num = 6
        MatArmas(num).Alcance = 5
        MatArmas(num).Daño = 15
        MatArmas(num).DirAlcance = 1
        MatArmas(num).Gasta = 1
        MatArmas(num).id = 6
        MatArmas(num).MaxMunición = 7
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = 7
        MatArmas(num).nombre = "Lanzallamas"
        MatArmas(num).Precio = 60000
        MatArmas(num).Tipo = 4
        MatArmas(num).Usable = True

        num = 7
        MatArmas(num).Alcance = -3
        MatArmas(num).Daño = 12
        MatArmas(num).DirAlcance = 1
        MatArmas(num).Gasta = 1
        MatArmas(num).id = 7
        MatArmas(num).MaxMunición = 5
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = 5
        MatArmas(num).nombre = "Cañón de microondas"
        MatArmas(num).Precio = 80000
        MatArmas(num).Tipo = 2
        MatArmas(num).Usable = True

        num = 8
        MatArmas(num).Alcance = 2
        MatArmas(num).Daño = -2
        MatArmas(num).DirAlcance = 0
        MatArmas(num).Gasta = 1
        MatArmas(num).id = 8
        MatArmas(num).MaxMunición = 10
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = 10
        MatArmas(num).nombre = "Cinturón G"
        MatArmas(num).Precio = 100000
        MatArmas(num).Tipo = 2
        MatArmas(num).Usable = True

        num = 9
        MatArmas(num).Alcance = -1
        MatArmas(num).Daño = 15
        MatArmas(num).DirAlcance = 1
        MatArmas(num).Gasta = 1
        MatArmas(num).id = 9
        MatArmas(num).MaxMunición = 15
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = 15
        MatArmas(num).nombre = "Ametralladora de energía"
        MatArmas(num).Precio = 120000
        MatArmas(num).Tipo = 2
        MatArmas(num).Usable = True

        num = 10
        MatArmas(num).Alcance = -1
        MatArmas(num).Daño = 17
        MatArmas(num).DirAlcance = 1
        MatArmas(num).Gasta = 1
        MatArmas(num).id = 10
        MatArmas(num).MaxMunición = 7
        MatArmas(num).Mejoras = 0
        MatArmas(num).Munición = 7
        MatArmas(num).nombre = "Pistola láser"
        MatArmas(num).Precio = 140000
        MatArmas(num).Tipo = 5
        MatArmas(num).Usable = True
    End Sub

    ''' <summary>
    ''' Fills the enemy weapon table 0 to 13: slot 0 is the empty "&lt;vacío&gt;" entry, then three
    ''' groups of four (1-4, 5-8, 9-12) each opening with a melee weapon, then entry 13, which
    ''' matches the TArma value AñadeAraknos sets. Every entry is Usable False. Entries 3 and 4
    ''' carry id 2, so the array position, not id, identifies a weapon.
    ''' </summary>
    Sub CreaArmasAlien()
        ReDim ArmasAlien(14)
        Dim num As Integer

        num = 0
        ArmasAlien(num).nombre = "<vacío>"
        ArmasAlien(num).Munición = 0
        ArmasAlien(num).Usable = False

        'Idea: 3 tipos de guantes,(daño) /varios accessories
        num = 1
        ArmasAlien(num).nombre = "sierra mecánica"
        ArmasAlien(num).Alcance = 2 ' rar largo corto
        ArmasAlien(num).DirAlcance = 0    '0= km desde rango, constante
        ArmasAlien(num).Daño = 5
        ArmasAlien(num).Gasta = 0    '0= constante, sin munic
        ArmasAlien(num).id = 1
        ArmasAlien(num).MaxMunición = -1    '0= constante, sin munic
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = -1
        ArmasAlien(num).Tipo = 0  'pegar
        ArmasAlien(num).Usable = False

        num = 2
        ArmasAlien(num).Alcance = 5
        ArmasAlien(num).Daño = 5
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 1
        ArmasAlien(num).id = 2
        ArmasAlien(num).MaxMunición = 10
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 20    '-1= constante, sin munic
        ArmasAlien(num).nombre = "Pistola bolter"
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False

        num = 3
        ArmasAlien(num).Alcance = 7
        ArmasAlien(num).Daño = 7
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 1
        ArmasAlien(num).id = 2
        ArmasAlien(num).MaxMunición = 15
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 30    '-1= constante, sin munic
        ArmasAlien(num).nombre = "subfusil bolter"
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False

        num = 4
        ArmasAlien(num).Alcance = 9
        ArmasAlien(num).Daño = 10
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 2
        ArmasAlien(num).id = 2
        ArmasAlien(num).MaxMunición = 10
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 40
        ArmasAlien(num).nombre = "Fusil bolter"
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False

        num = 5
        ArmasAlien(num).nombre = "Rama afilada"
        ArmasAlien(num).Alcance = 2 ' rar largo corto
        ArmasAlien(num).DirAlcance = 0    '0= km desde rango, constante
        ArmasAlien(num).Daño = 7
        ArmasAlien(num).Gasta = 0    '0= constante, sin munic
        ArmasAlien(num).id = 5
        ArmasAlien(num).MaxMunición = -1    '0= constante, sin munic
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = -1
        ArmasAlien(num).Tipo = 0  'pegar
        ArmasAlien(num).Usable = False

        num = 6
        ArmasAlien(num).Alcance = 10
        ArmasAlien(num).Daño = 10
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 1
        ArmasAlien(num).id = 6
        ArmasAlien(num).MaxMunición = 10
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 20    '-1= constante, sin munic
        ArmasAlien(num).nombre = "Lanzador biónico"
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False

        num = 7
        ArmasAlien(num).Alcance = 6
        ArmasAlien(num).Daño = 8
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 1
        ArmasAlien(num).id = 7
        ArmasAlien(num).MaxMunición = 10
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 20    '-1= constante, sin munic
        ArmasAlien(num).nombre = "Viento del bosque"
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False

        num = 8
        ArmasAlien(num).Alcance = 10
        ArmasAlien(num).Daño = 12
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 1
        ArmasAlien(num).id = 8
        ArmasAlien(num).MaxMunición = 10
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 20    '-1= constante, sin munic
        ArmasAlien(num).nombre = "Rayo de tormentas"
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False

        num = 9
        ArmasAlien(num).nombre = "Espada de plasma"
        ArmasAlien(num).Alcance = 2 ' rar largo corto
        ArmasAlien(num).DirAlcance = 0    '0= km desde rango, constante
        ArmasAlien(num).Daño = 8
        ArmasAlien(num).Gasta = 0    '0= constante, sin munic
        ArmasAlien(num).id = 9
        ArmasAlien(num).MaxMunición = -1    '0= constante, sin munic
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = -1
        ArmasAlien(num).Tipo = 0  'pegar
        ArmasAlien(num).Usable = False

        num = 10
        ArmasAlien(num).Alcance = 10
        ArmasAlien(num).Daño = 11
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 1
        ArmasAlien(num).id = 10
        ArmasAlien(num).MaxMunición = 10
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 20    '-1= constante, sin munic
        ArmasAlien(num).nombre = "Lanzaagujas"
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False

        num = 11
        ArmasAlien(num).Alcance = 7
        ArmasAlien(num).Daño = 9
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 1
        ArmasAlien(num).id = 11
        ArmasAlien(num).MaxMunición = 10
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 20    '-1= constante, sin munic
        ArmasAlien(num).nombre = "Tubo Zorn"
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False

        num = 12
        ArmasAlien(num).Alcance = 10
        ArmasAlien(num).Daño = 13
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 1
        ArmasAlien(num).id = 12
        ArmasAlien(num).MaxMunición = 10
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 20    '-1= constante, sin munic
        ArmasAlien(num).nombre = "Criopháser "
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False

        num = 13
        ArmasAlien(num).Alcance = 7
        ArmasAlien(num).Daño = 15
        ArmasAlien(num).DirAlcance = 1
        ArmasAlien(num).Gasta = 0
        ArmasAlien(num).id = 13
        ArmasAlien(num).MaxMunición = 10
        ArmasAlien(num).Mejoras = 0
        ArmasAlien(num).Munición = 20    '-1= constante, sin munic
        ArmasAlien(num).nombre = "Lanzamisiles"
        ArmasAlien(num).Tipo = 1
        ArmasAlien(num).Usable = False
    End Sub

    'Pasos: gira mapa, gira salas, cambia rango 0-alto (coordenada a x), alto-0 (coord a y), cambia general "Sala.Y1 >0
    ' y poner mapa.gira.
    Sub GiraMapa()

        'hay que obtener 3 cambios: 1) array mapa . 2- sala( y1=x1 , x2= y1
        'respecto a alto y ancho, he cambiado los vectores... arriba del mapa. return a 0
        Dim AuxMap(,) As Integer
        Dim AuxSa() As TSala

        Dim Xp As Integer
        Dim X As Integer, Y As Integer

        ' Turns the grid a quarter: cell (i, yy) moves to (Alto - 1 - yy, i) in a grid of Alto by
        ' Ancho, so with Alto 30 the cell (5, 0) lands on (29, 5). The old bottom wall row y =
        ' Alto is not copied; the new column x = Alto is walled instead.
        ReDim AuxMap(Alto, Ancho)
        For i As Integer = 0 To Ancho
            'bucle para cambio de mapa-primera vez
            For yy As Integer = 0 To Alto - 1
                AuxMap(Alto - 1 - yy, i) = Mapa(i, yy)
                If Mapa(i, yy) = 2 Then
                    ' Counts door cells for the closing message box.
                    Xp += 1
                End If
            Next
        Next

        For X = 0 To Ancho
            AuxMap(Alto, X) = 1
        Next

        'FIN de pasillo

        ReDim AuxSa(UBound(MatSalas))

        For i As Integer = 1 To UBound(MatSalas)
            '1= traslación- sólo Y1 que es el único que cambia
            'Primero paralelo3 eje del cuadrado
            With MatSalas(i)
                ' Rooms follow the cells: new x1 = Alto - 1 - y2 (at least 0), new x2 = Alto - y1,
                ' and the old x bounds become the y bounds. A room at y 0..12 in a grid with Alto
                ' 30 gets x 17..30.
                AuxSa(i).x1 = Alto - 1 - .y2
                If AuxSa(i).x1 < 0 Then AuxSa(i).x1 = 0
                AuxSa(i).x2 = Alto - .y1
                'ahora cambio de x1 a y1
                AuxSa(i).y1 = .x1
                AuxSa(i).y2 = .x2
            End With
        Next

        '= ESCALADO DE NUEVAS VARIABLES
        ReDim Mapa(Alto, Ancho)

        ' Mapa is reallocated transposed and refilled, then Alto and Ancho swap so later code sees
        ' the new bounds.
        For y = 0 To Alto
            For x = 0 To Ancho
                Mapa(y, x) = AuxMap(y, x)
            Next
        Next

        For i As Integer = 1 To UBound(MatSalas)
            MatSalas(i) = AuxSa(i)
        Next
        Swap(Alto, Ancho)
        MsgBox(Xp & " puertas en total ")
    End Sub

    ''' <summary>
    ''' Mirrors the level in place: dirs 1 flips x, 2 flips y, 3 flips both, values below 1 do
    ''' nothing and values above 3 act as 3. Each flip maps cells over 0..Ancho - 1 or 0..Alto - 1
    ''' through AuxMap, leaving the border column or row out, and maps every room from 1 up the same
    ''' way; the grid size is unchanged. It is private and called only from CreaMapa, so it runs
    ''' before enemies, furniture or links exist.
    ''' </summary>
    Private Sub GiraMapa2(ByVal dirs As Integer)

        If dirs < 1 Then Exit Sub

        Dim girox As Boolean, giroy As Boolean
        If dirs > 3 Then dirs = 3

        If dirs = 1 Or dirs = 3 Then
            girox = True
        End If
        If dirs = 2 Or dirs = 3 Then
            giroy = True
        End If

        'hay que obtener 3 cambios: 1) array mapa . 2- sala( y1=x1 , x2= y1
        'respecto a alto y ancho, he cambiado los vectores... arriba del mapa. return a 0
        Dim AuxMap(,) As Integer
        Dim AuxSa() As TSala
        Dim X As Integer, Y As Integer

        ReDim AuxMap(Ancho, Alto)
        ReDim AuxSa(UBound(MatSalas))
        '1 haz: x2-x, 3x3: 3-2-1-0

        'x
        If girox Then

            ' Column i goes to Ancho - 1 - i, so with Ancho 50 column 0 lands on 49 and the border
            ' at 50 is not read.
            For i As Integer = 0 To Ancho - 1
                'bucle para cambio de mapa-primera vez
                For yy As Integer = 0 To Alto - 1
                    AuxMap(Ancho - 1 - i, yy) = Mapa(i, yy)
                Next
            Next
            For i As Integer = 1 To UBound(MatSalas)
                '1= traslación- sólo Y1 que es el único que cambia
                'Primero paralelo3 eje del cuadrado
                With MatSalas(i)
                    AuxSa(i) = MatSalas(i)
                    ' Room bounds mirror the same way: x 12..20 becomes 29..37, and a room ending
                    ' on the border (x2 = Ancho) gets x1 -1, raised to 0.
                    AuxSa(i).x1 = Ancho - 1 - .x2
                    If AuxSa(i).x1 < 0 Then AuxSa(i).x1 = 0
                    AuxSa(i).x2 = Ancho - 1 - .x1
                    'ahora cambio de x1 a y1
                    AuxSa(i).y1 = .y1
                    AuxSa(i).y2 = .y2
                End With
            Next


            'segunda vez:cambio de los valores del array
            For x = 0 To Ancho
                For y = 0 To Alto
                    Mapa(x, y) = AuxMap(x, y)
                Next
            Next

            ' Copies back from 0, so MatSalas(0) is replaced by the empty record in AuxSa(0).
            For i As Integer = 0 To UBound(MatSalas)
                MatSalas(i) = AuxSa(i)
                If MatSalas(i).x1 < 0 Then MsgBox("Error en " & i)
            Next
        End If
        '] FIN de pasillo

        'giro y
        If giroy Then

            ' Row yy goes to Alto - 1 - yy. When both flips run, AuxMap still holds the x-flipped
            ' cells and only rows 0..Alto - 1 of each column are rewritten.
            For i As Integer = 0 To Ancho - 1
                'bucle para cambio de mapa-primera vez
                For yy As Integer = 0 To Alto - 1
                    AuxMap(i, Alto - 1 - yy) = Mapa(i, yy)
                Next
            Next
            For i As Integer = 1 To UBound(MatSalas)
                '1= traslación- sólo Y1 que es el único que cambia
                'Primero paralelo3 eje del cuadrado
                With MatSalas(i)
                    AuxSa(i) = MatSalas(i)
                    AuxSa(i).x1 = .x1
                    AuxSa(i).x2 = .x2
                    ' A room at y 0..12 with Alto 40 becomes 27..39.
                    AuxSa(i).y1 = Alto - 1 - .y2
                    If AuxSa(i).y1 < 0 Then AuxSa(i).y1 = 0
                    AuxSa(i).y2 = Alto - 1 - .y1
                End With
            Next


            'segunda vez:cambio de los valores del array
            For x = 0 To Ancho
                For y = 0 To Alto
                    Mapa(x, y) = AuxMap(x, y)
                Next
            Next

            For i As Integer = 0 To UBound(MatSalas)
                MatSalas(i) = AuxSa(i)
                If MatSalas(i).x1 < 0 Then MsgBox("Error en " & i)
            Next
        End If
        ' Los giros leen sólo hasta Ancho - 1 y Alto - 1: se cierran de nuevo el muro derecho y el inferior.
        Pared(Ancho, 0, Ancho, Alto)
        Pared(0, Alto, Ancho, Alto)

    End Sub

    ''' <summary>
    ''' Transposes the level: cell (X, Y) moves to (Y, X), rooms swap their x and y bounds, and Alto
    ''' and Ancho swap. AuxMap is allocated square on the larger side so both orientations fit
    ''' before Mapa is reallocated.
    ''' </summary>
    Private Sub DoblaMapa()
        Dim AuxMap(,) As Integer
        Dim AuxSalas() As TSala
        If Ancho >= Alto Then
            ReDim AuxMap(Ancho, Ancho)
        Else
            ReDim AuxMap(Alto, Alto)
        End If

        ReDim AuxSalas(UBound(MatSalas))
        For X As Integer = 0 To Ancho - 1
            For Y As Integer = 0 To Alto - 1
                AuxMap(Y, X) = Mapa(X, Y)
            Next
        Next

        For X As Integer = 0 To UBound(MatSalas) - 1
            AuxSalas(X) = MatSalas(X)
            Swap(AuxSalas(X).x1, AuxSalas(X).y1)
            Swap(AuxSalas(X).x2, AuxSalas(X).y2)
        Next
        Swap(Ancho, Alto)
        ReDim Mapa(Ancho, Alto)
        For X As Integer = 0 To Ancho - 1
            For Y As Integer = 0 To Alto - 1
                Mapa(X, Y) = AuxMap(X, Y)
            Next
        Next

        For X As Integer = 0 To UBound(MatSalas) - 1
            MatSalas(X) = AuxSalas(X)
        Next
    End Sub

    ''' <summary>
    ''' True if a door lies within the PAncho by PAlto rectangle at (Px, PY) grown by one cell on
    ''' every side, or if any furniture overlaps the rectangle itself. For the single cell (5,7),
    ''' doors are sought in x 4..6 and y 6..8, and furniture only at (5,7). Cells outside Mapa are
    ''' skipped, and MatMuebles must exist because every slot is scanned. The Boolean comes back
    ''' boxed in an Object.
    ''' </summary>
    Private Function Ocupado(ByVal Px As Integer, ByVal PY As Integer, ByVal PAncho As Integer, ByVal PAlto As Integer) As Object
        Dim X As Integer, Y As Integer
        For X = Px - 1 To Px + PAncho
            For Y = PY - 1 To PY + PAlto
                If X > -1 And X <= UBound(Mapa, 1) And Y > -1 And Y <= UBound(Mapa, 2) Then
                    If Mapa(X, Y) = 2 Then
                        Return True
                    End If
                End If
            Next
        Next
        For X = Px To Px + PAncho - 1
            For Y = PY To PY + PAlto - 1
                For i As Integer = 0 To UBound(MatMuebles)
                    With MatMuebles(i)
                        If X >= .X1 And X <= .X2 And Y >= .Y1 And Y <= .Y2 Then
                            Return True
                        End If
                    End With
                Next
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' Leaves MatObjetos with its single empty slot 0.
    ''' </summary>
    Sub CreaObjetos()
        ReDim MatObjetos(0)
    End Sub

    ''' <summary>
    ''' Starts floor IdPlanta below the current bottom with a row of rooms built as in AgregaFila's
    ''' room branch, but no doors are cut through the boundary, so only ConectaPlantas' pads join
    ''' the new floor to the one above. It then adds NavePisos(IdPlanta) - 2 rows and a final one
    ''' when the count exceeds 1: a count of 1 gives one row and any larger count exactly that many.
    ''' The floor's last room is recorded in salasPiso.
    ''' </summary>
    Public Sub AgregaPlanta(ByVal IdPlanta As Integer)
        Dim X As Integer
        Dim Aux(10) As Integer

        'PARAMETROS NUEVA FILA======
        Dim NuevasX As Integer

        ' AnchoPasillo is again the y of the boundary wall the new floor hangs from.
        Dim AnchoPasillo As Integer = Alto

        'profu aumento
        Alto = Alto + (8 + Int(Rnd() * 10))
        ReDim Preserve Mapa(Ancho, Alto)

        'pasillo
        Borra(AnchoPasillo + 1, Alto)


        Pared(0, Alto, Ancho, Alto)

        ' Room count and widths follow the same rules as the room row of AgregaFila.
        NuevasX = Ancho \ 9 - Int(Rnd() * 3)
        If NuevasX <= 1 Then NuevasX = 2

        Dim Gr As Integer
        Dim N1 As Integer, An As Integer
        Gr = Ancho
        For X = 1 To NuevasX - 1
            An = Gr \ (NuevasX - X)
            N1 = 5 + Int(Rnd() * (An - 5))
            If X = 1 Then Aux(X) = N1 Else Aux(X) = Aux(X - 1) + N1
            Gr -= N1
            If Gr < 5 Then
                Aux(X) = Aux(X - 1) + (Ancho - Aux(X - 1)) / 2
                Gr = Ancho - Aux(X) - 1
            End If
        Next
        Aux(NuevasX) = Ancho


        For X = 1 To NuevasX
            Pared(Aux(X), AnchoPasillo, Aux(X), Alto)
        Next

        '=====
        Dim ancho1 As Integer
        Dim Alto1 As Integer
        For i As Integer = 0 To NuevasX - 1
            ancho1 = Aux(i + 1) - Aux(i)
            Alto1 = Alto - AnchoPasillo

            ' Heights here are also 8 to 17, so the split reduces to width above 7 and a 40% draw.
            If (ancho1 > 7) And ((Alto1 > 12) Or (ancho1 + Alto1 >= 13)) And Rnd() < 0.4 Then
                'ancho
                Alto1 = AnchoPasillo + (Alto - AnchoPasillo) / 2
                ' With no doors in the boundary, only a side door from the previous room can sit
                ' here at the split height; it is recreated one cell higher.
                If Mapa(Aux(i), Alto1) = 2 Then
                    Mapa(Aux(i), Alto1 - 1) = 2
                End If
                Pared(Aux(i), Alto1, Aux(i + 1), Alto1)
                Mapa(Aux(i) + ancho1 / 2, Alto1) = 2

                'crea1

                'crea etiquetas
                ReDim Preserve MatSalas(UBound(MatSalas) + 1)
                With MatSalas(UBound(MatSalas))
                    .x1 = Aux(i)
                    .y1 = AnchoPasillo
                    .x2 = Aux(i + 1)
                    .y2 = Alto1
                    .Visitada = False
                End With

                ReDim Preserve MatSalas(UBound(MatSalas) + 1)
                With MatSalas(UBound(MatSalas))
                    .x1 = Aux(i)
                    .y1 = Alto1
                    .x2 = Aux(i + 1)
                    .y2 = Alto
                    .Visitada = False
                End With
                '------

                ' pared muy alto
                If (i + 1) < NuevasX Then
                    Alto1 = (Alto - AnchoPasillo) / 2
                    Mapa(Aux(i + 1), AnchoPasillo + Alto1 / 2) = 2
                    Mapa(Aux(i + 1), AnchoPasillo + Alto1 + Alto1 / 2) = 2
                End If
            Else
                If (i + 1) < NuevasX Then
                    Alto1 = AnchoPasillo + 1 + Int(Rnd() * (Alto - AnchoPasillo - 2))
                    Mapa(Aux(i + 1), Alto1) = 2
                End If

                ReDim Preserve MatSalas(UBound(MatSalas) + 1)
                With MatSalas(UBound(MatSalas))
                    .x1 = Aux(i)
                    .y1 = AnchoPasillo
                    .x2 = Aux(i + 1)
                    .y2 = Alto
                    .Visitada = False
                End With
            End If
        Next

        ' The new row becomes the reference for the AgregaFila calls that follow.
        NDivis = NuevasX
        For i As Integer = 0 To UBound(PosDivis)
            PosDivis(i) = Aux(i)
        Next

        ' Remaining rows of this floor; AgregaFila(True) closes it with a row of rooms.
        For Y1 As Integer = 1 To NavePisos(IdPlanta) - 2
            AgregaFila(False)
        Next

        If NavePisos(IdPlanta) > 1 Then AgregaFila(True)

        salasPiso(IdPlanta) = UBound(MatSalas)

    End Sub

    ''' <summary>
    ''' Links floors with pairs of single-cell pads stored as furniture: link 0 joins floors 0 and
    ''' 1, link 1 joins floors 1 and 2, and no other link is built. On each side the pad goes into
    ''' the highest-numbered room whose type ranks first in TiposD, or into a random room of that
    ''' floor if none matches. Room types (CreaEnemigos) and MatMuebles (CreaMuebles) must exist
    ''' first, and the pad cells are written into CoorAscensores.
    ''' </summary>
    Sub ConectaPlantas()
        Dim SaAct As Integer, salaNew As Integer

        SaAct = -1
        salaNew = -1

        ' Preferred pad rooms in priority order; the outer loop stops at the first type found on
        ' the floor.
        Dim TiposD() As Integer = {2, 13, 14, 15, 8, 9, 11}
        Dim X As Integer, Y As Integer
        Dim XAr As Integer, XAb As Integer, YAb As Integer, YAr As Integer

        '---
        If UBound(NavePisos) = 0 Then Exit Sub
        '------------

        For i As Integer = 0 To UBound(TiposD)
            ' Floor 0 is rooms 1..salasPiso(0), searched from the end.
            For j As Integer = salasPiso(0) To 1 Step -1
                If TiposD(i) = MatSalas(j).Tipo Then
                    SaAct = j
                    Exit For
                End If
            Next
            If SaAct >= 0 Then Exit For
        Next

        For i As Integer = 0 To UBound(TiposD)
            ' Floor 1 is rooms salasPiso(0) + 1..salasPiso(1).
            For j As Integer = salasPiso(1) To salasPiso(0) + 1 Step -1
                If TiposD(i) = MatSalas(j).Tipo Then
                    salaNew = j
                    Exit For
                End If
            Next
            If salaNew >= 0 Then Exit For
        Next

        'Elegir la primera sala activa y agregar un miembro, guardar en mat muebles

        If SaAct < 0 Or salaNew < 0 Then
            ' When either side has no preferred room, a room of that floor is drawn at random;
            ' the pads then go into the chosen rooms either way.
            If SaAct < 0 Then
                ' The floor 0 draw covers 1..salasPiso(0) - 1; the draw for floor 1 covers
                ' salasPiso(0) + 1..salasPiso(1) - 1.
                SaAct = 1 + Int(Rnd() * (salasPiso(0) - 1))
            End If
            If salaNew < 0 Then
                salaNew = salasPiso(0) + 1 + Int(Rnd() * (salasPiso(1) - salasPiso(0) - 1))
            End If
        End If
            'sala 1
            XAr = MatSalas(SaAct).x1
            ' Pad range: the left wall is skipped unless the room starts at the map edge x = 0,
            ' the top wall is skipped whenever y1 is 0 or more, and x2 - 1 and y2 - 1 keep the pad
            ' off the right and bottom walls. The draw then takes x in XAr..XAb - 1 and y in
            ' YAr..YAb - 1.
            If XAr > 0 Then XAr += 1
            XAb = MatSalas(SaAct).x2 - 1
            YAr = MatSalas(SaAct).y1
            If YAr >= 0 Then YAr += 1
            YAb = MatSalas(SaAct).y2 - 1
            ' Redrawn while Ocupado reports a door next to the cell or furniture on it.
            Do
                X = XAr + Int(Rnd() * (XAb - XAr))
                Y = YAr + Int(Rnd() * (YAb - YAr))
            Loop While Ocupado(X, Y, 1, 1)
            ' The pad is furniture whose Id equals its index; its cell becomes the upper end of
            ' link 0 in CoorAscensores(0..1, 0).
            ReDim Preserve MatMuebles(UBound(MatMuebles) + 1)
            With MatMuebles(UBound(MatMuebles))
                .Nombre = "Un ancho cilindro de luz"
                .Id = UBound(MatMuebles)
                .X1 = X
                .X2 = .X1
                .Y1 = Y
                .Y2 = .Y1
                CoorAscensores(0, 0) = .X1
                CoorAscensores(1, 0) = .Y1
            End With

            'sala 2
            XAr = MatSalas(salaNew).x1
            If XAr > 0 Then XAr += 1
            XAb = MatSalas(salaNew).x2 - 1
            YAr = MatSalas(salaNew).y1
            If YAr >= 0 Then YAr += 1
            YAb = MatSalas(salaNew).y2 - 1
            Do
                X = XAr + Int(Rnd() * (XAb - XAr))
                Y = YAr + Int(Rnd() * (YAb - YAr))
            Loop While Ocupado(X, Y, 1, 1)
            ReDim Preserve MatMuebles(UBound(MatMuebles) + 1)
            With MatMuebles(UBound(MatMuebles))
                .Nombre = "Un ancho cilindro de luz"
                .Id = UBound(MatMuebles)
                .X1 = X
                .X2 = .X1
                .Y1 = Y
                .Y2 = .Y1
                ' Lower end of link 0 in CoorAscensores(2..3, 0).
                CoorAscensores(2, 0) = .X1
                CoorAscensores(3, 0) = .Y1
            End With


        ' Any negative value counts as not found, so -2 works like -1.
        SaAct = -1
        salaNew = -2

        '---
        If UBound(NavePisos) < 2 Then Exit Sub
        '------------

        For i As Integer = 0 To UBound(TiposD)
            ' For link 1, floor 1 is the upper side and floor 2 (rooms salasPiso(1) +
            ' 1..salasPiso(2)) is the lower side.
            For j As Integer = salasPiso(1) To salasPiso(0) + 1 Step -1
                If TiposD(i) = MatSalas(j).Tipo Then
                    SaAct = j
                    Exit For
                End If
            Next
            If SaAct >= 0 Then Exit For
        Next

        For i As Integer = 0 To UBound(TiposD)
            For j As Integer = salasPiso(2) To salasPiso(1) + 1 Step -1
                If TiposD(i) = MatSalas(j).Tipo Then
                    salaNew = j
                    Exit For
                End If
            Next
            If salaNew >= 0 Then Exit For
        Next

        'Elegir la primera sala activa y agregar un miembro, guardar en mat muebles

        If SaAct < 0 Or salaNew < 0 Then
            If SaAct < 0 Then
                SaAct = salasPiso(0) + 1 + Int(Rnd() * (salasPiso(1) - salasPiso(0) - 1))
            End If
            If salaNew < 0 Then
                salaNew = salasPiso(1) + 1 + Int(Rnd() * (salasPiso(2) - salasPiso(1) - 1))
            End If
        End If
            'sala 1
            XAr = MatSalas(SaAct).x1
            If XAr > 0 Then XAr += 1
            XAb = MatSalas(SaAct).x2 - 1
            YAr = MatSalas(SaAct).y1
            If YAr >= 0 Then YAr += 1
            YAb = MatSalas(SaAct).y2 - 1
            Do
                X = XAr + Int(Rnd() * (XAb - XAr))
                Y = YAr + Int(Rnd() * (YAb - YAr))
            Loop While Ocupado(X, Y, 1, 1)
            ReDim Preserve MatMuebles(UBound(MatMuebles) + 1)
            With MatMuebles(UBound(MatMuebles))
                .Nombre = "Un ancho cilindro de luz"
                .Id = UBound(MatMuebles)
                .X1 = X
                .X2 = .X1
                .Y1 = Y
                .Y2 = .Y1
                CoorAscensores(0, 1) = .X1
                CoorAscensores(1, 1) = .Y1
            End With

            'sala 2
            XAr = MatSalas(salaNew).x1
            If XAr > 0 Then XAr += 1
            XAb = MatSalas(salaNew).x2 - 1
            YAr = MatSalas(salaNew).y1
            If YAr >= 0 Then YAr += 1
            YAb = MatSalas(salaNew).y2 - 1
            Do
                X = XAr + Int(Rnd() * (XAb - XAr))
                Y = YAr + Int(Rnd() * (YAb - YAr))
            Loop While Ocupado(X, Y, 1, 1)
            ReDim Preserve MatMuebles(UBound(MatMuebles) + 1)
            With MatMuebles(UBound(MatMuebles))
                .Nombre = "Un ancho cilindro de luz"
                .Id = UBound(MatMuebles)
                .X1 = X
                .X2 = .X1
                .Y1 = Y
                .Y2 = .Y1
                CoorAscensores(2, 1) = .X1
                CoorAscensores(3, 1) = .Y1
            End With


    End Sub

    ''' <summary>
    ''' Returns the room containing a cell, or -1 when the cell is outside Mapa or in no room.
    ''' Bounds are half-open (x1 &lt;= x &lt; x2, y1 &lt;= y &lt; y2), so a shared wall belongs to
    ''' the room on its right or below: with rooms at x 0..12 and 12..20, x = 12 gives the second.
    ''' Rooms are tried from 1 up and the first match wins; the border x = Ancho and the row y =
    ''' Alto match none.
    ''' </summary>
    Public Function BuscaSala(ByVal XPos As Integer, ByVal YPos As Integer) As Integer
        If XPos < 0 Or XPos > UBound(Mapa, 1) Or YPos < 0 Or YPos > UBound(Mapa, 2) Then
            Return -1
        End If

        For i As Integer = 1 To UBound(MatSalas)
            With MatSalas(i)
                If .x1 <= XPos And .x2 > XPos And .y1 <= YPos And .y2 > YPos Then
                    Return i
                End If
            End With
        Next i

        Return -1
    End Function


    'agregado
    Sub CambiaSala(ByVal TipoNueva As Integer, ByRef NumCambiada As Integer, ByVal ParamArray NoCambiar() As Integer)
        ' Retypes the highest-numbered room whose current type is not among NoCambiar and returns
        ' its index in NumCambiada. If every room's type is listed, the loop runs out at 0 and
        ' room 0 is retyped. In that room, furniture other than Ordenador is renamed for types 4,
        ' 5, 6 and 9, and non-guard enemies get that type's role for their race.
        Dim SalaElegida As Integer
        Dim EsNoCambiar As Boolean
        Dim IEnemigo As Integer, IMueble As Integer
        NumCambiada = -1

        'Busca sala a cambiar
        For SalaElegida = MatSalas.Length - 1 To 1 Step -1
            EsNoCambiar = True
            For Each Tipo As Integer In NoCambiar
                If MatSalas(SalaElegida).Tipo = Tipo Then
                    EsNoCambiar = False
                    Exit For
                End If
            Next
            If EsNoCambiar Then Exit For
        Next

        NumCambiada = SalaElegida

        With MatSalas(SalaElegida)
            .Tipo = TipoNueva
            .Descrip = TiposSalas(TipoNueva)
        End With

        'Cambia los muebles de la sala elegida 7-4-5-6-8-9-10-11-15

        'Cambia enemigos a un tipo que no cause conflicto


        For IMueble = 0 To MatMuebles.Length - 1
            ' A piece counts as in the room when BuscaSala places its X1, Y1 cell there.
            If BuscaSala(MatMuebles(IMueble).X1, MatMuebles(IMueble).Y1) = SalaElegida Then
                If MatMuebles(IMueble).Nombre <> "Ordenador" Then
                    Select Case TipoNueva
                        Case 4, 5, 6, 9
                            MatMuebles(IMueble).Nombre = NombreMueble(TipoNueva)
                    End Select
                End If
            End If

        Next

        'CAMBIOS SENTinelas PODIAN SER LOS MISMOS DE SIEMPRE!!!!
        For IEnemigo = 0 To MatEnemigos.Length - 1
            ' Enemies are matched by the room they were created in, not by their current cell.
            ' Vida gets the base value without NuevoEnemigo's Dificultad factor, and TArma gets no
            ' race offset.
            If MatEnemigos(IEnemigo).NumSalaContiene = SalaElegida Then
                If Razaenemigos = 1 Then
                    If InStr(MatEnemigos(IEnemigo).Nombre, "Guardia") = 0 Then
                        Select Case TipoNueva
                            Case 4 ' "un laboratorio"
                                MatEnemigos(IEnemigo).Nombre = "científico " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 0
                                MatEnemigos(IEnemigo).Vida = 5
                            Case 5 '"una especie de invernadero"
                                MatEnemigos(IEnemigo).Nombre = "Jardinero " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 0
                                MatEnemigos(IEnemigo).Vida = 5
                            Case 6  '"una clínica"
                                MatEnemigos(IEnemigo).Nombre = "Médico " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 1
                                MatEnemigos(IEnemigo).Vida = 4
                            Case 9  '"el centro de comunicaciones"
                                MatEnemigos(IEnemigo).Nombre = "técnico " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 1
                                MatEnemigos(IEnemigo).Vida = 5
                        End Select
                    End If
                ElseIf Razaenemigos = 2 Then
                    If InStr(MatEnemigos(IEnemigo).Nombre, "Guardia") = 0 Then
                        Select Case TipoNueva
                            Case 4 ' "un laboratorio"
                                MatEnemigos(IEnemigo).Nombre = "científico " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 0
                                MatEnemigos(IEnemigo).Vida = 5
                            Case 5 '"una especie de invernadero"
                                MatEnemigos(IEnemigo).Nombre = "Pastor " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 0
                                MatEnemigos(IEnemigo).Vida = 5
                            Case 6  '"una clínica"
                                MatEnemigos(IEnemigo).Nombre = "Curandero " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 1
                                MatEnemigos(IEnemigo).Vida = 4
                            Case 9  '"el centro de comunicaciones"
                                MatEnemigos(IEnemigo).Nombre = "técnico " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 1
                                MatEnemigos(IEnemigo).Vida = 5
                        End Select
                    End If
                ElseIf Razaenemigos = 3 Then
                    ' NuevoEnemigo renamed race 3 guards to Cazarrecompensas, so that word, not
                    ' Guardia, identifies them here.
                    If InStr(MatEnemigos(IEnemigo).Nombre, "Cazarrecompensas") = 0 Then
                        Select Case TipoNueva
                            Case 4 ' "un laboratorio"
                                MatEnemigos(IEnemigo).Nombre = "Sabio " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 0
                                MatEnemigos(IEnemigo).Vida = 5
                            Case 5 '"una especie de invernadero"
                                MatEnemigos(IEnemigo).Nombre = "Jardinero " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 0
                                MatEnemigos(IEnemigo).Vida = 5
                            Case 6  '"una clínica"
                                MatEnemigos(IEnemigo).Nombre = "Médico " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 1
                                MatEnemigos(IEnemigo).Vida = 4
                            Case 9  '"el centro de comunicaciones"
                                MatEnemigos(IEnemigo).Nombre = "especialista " & NombreRazas(Razaenemigos)
                                MatEnemigos(IEnemigo).TArma = 1
                                MatEnemigos(IEnemigo).Vida = 5
                        End Select
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Un nombre de mueble para una sala del tipo dado; "Ordenador" para los tipos sin lista propia.
    ''' </summary>
    Function NombreMueble(ByVal Tipo As Integer) As String
        Select Case Tipo
            Case 4 ' "un laboratorio"
                ' 1 + Int(Rnd() * n) gives 1..n, so each listed name is equally likely.
                Return Choose(1 + Int(Rnd() * 6), "Computadora", "Campana de vacío", "analizador biológico", "Analizador ADN", "Vitrina de cultivos", "Una esfera de aspecto extraño")
            Case 5 '"una especie de invernadero"
                Return Choose(1 + Int(Rnd() * 4), "Depurador biológico", "Vitrina de cultivos", "vitrina atmosférica", "Regulador climático")
            Case 6  '"una clínica"
                Return Choose(1 + Int(Rnd() * 4), "Plataforma acolchada", "Armario de piezas", "Vitrina de instrumental", "Sistema de limpieza")
            Case 9  '"el centro de comunicaciones"
                Return Choose(1 + Int(Rnd() * 4), "Holo-mesa central", "Equipo de holo-vigilancia", "equipo de control de dispositivos", "Sistema anti interferencias")
        End Select
        Return "Ordenador"
    End Function

    ''' <summary>
    ''' Una celda interior libre de la sala: suelo sin enemigo, sin mueble y sin puerta alrededor.
    ''' </summary>
    Sub CeldaLibre(ByVal NumSala As Integer, ByRef X As Integer, ByRef Y As Integer)
        With MatSalas(NumSala)
            Do
                ' Interior cells only, x1 + 1..x2 - 1 and y1 + 1..y2 - 1, so a room at x 12..20
                ' gives 13..19. The loop redraws until a free cell turns up, so the room must have
                ' one.
                X = .x1 + 1 + Int(Rnd() * (.x2 - .x1 - 1))
                Y = .y1 + 1 + Int(Rnd() * (.y2 - .y1 - 1))
            Loop While Mapa(X, Y) <> 0 Or Ocupado(X, Y, 1, 1)
        End With
    End Sub

    ''' <summary>
    ''' Un mueble de una celda en cada sala desde la 2. Va antes de ConectaPlantas y CreaRegalos.
    ''' </summary>
    Sub CreaMuebles()
        Dim X As Integer, Y As Integer
        ReDim MatMuebles(0)
        ' Room 1 gets no furniture, so room k's piece is MatMuebles(k - 1). Names come from the
        ' room's Tipo, so rooms must already be typed for any name other than Ordenador to appear.
        For Sala As Integer = 2 To UBound(MatSalas)
            CeldaLibre(Sala, X, Y)
            ReDim Preserve MatMuebles(UBound(MatMuebles) + 1)
            MatMuebles(UBound(MatMuebles)) = New TMueble(NombreMueble(MatSalas(Sala).Tipo))
            With MatMuebles(UBound(MatMuebles))
                .Id = UBound(MatMuebles)
                .X1 = X
                .X2 = X
                .Y1 = Y
                .Y2 = Y
            End With
        Next
    End Sub

    ''' <summary>
    ''' El objetivo va en la última sala de la planta más honda que los ascensores unen a la planta 0.
    ''' </summary>
    Sub ColocaObjetivo()
        Dim Planta As Integer = 0
        ' Advances while link Planta was built (CoorAscensores(0, Planta) not negative). With
        ' three floors and both links built, Planta ends at 2; with one floor the loop never runs
        ' and the target goes into the last room of floor 0.
        Do While Planta < UBound(NavePisos)
            If CoorAscensores(0, Planta) < 0 Then Exit Do
            Planta += 1
        Loop
        ' The target cell is a free interior cell of that room, written straight into XObjetivo
        ' and YObjetivo.
        CeldaLibre(salasPiso(Planta), XObjetivo, YObjetivo)
    End Sub

    'Crea 3 piezas con placas blindadas, articulaciones, 
    '   gafas, casco t de c, latas, plantas alienas (chraidas), polvo magico, semilla, reloj, laser, atomizador
    '   piezas temporales (id,fecha, param, valor )
    '   piezas transformables, listados matariales, qmisión, 4medallas, 4de metavirus.+ 4troz substa 1 pieza principal
    '   pieza principal
    Sub CreaRegalos()
        ' One four-name list per rank band; the first gift's index picks the name, and the second
        ' gift takes the next index.
        Dim Regalo1() As String = {"Gafas protectoras", "Casco espacial", "Linterna multifrecuencia", "Mapa holográfico"}
        Dim Regalo2() As String = {"paquete de semillas de plantas chraidae", "reloj atómico", "láser de bolsillo", "ordenador de muñeca"}
        Dim Regalo3() As String = {"brazalete de escamas", "símbolo oncario", "Serpiente de esmeraldas", "aerodeslizador"}
        Dim Regalo4() As String = {"atomizador portable", "interferómetro z3", "Prisma de helio", "esfera de plasma"}
        Dim Primer, Otro As Integer
        Dim PrimerRegal As String
        Dim NuevoObjeto As TObjeto


        'CASA
        'Gafas protectoras  gafa
        'Casco espacial casco
        'Linterna multifrecuencia linterna
        'Mapa holográfico mapa

        'Calle
        'paquete de semillas de plantas chraidae semilla
        'reloj atómico reloj
        'láser de bolsillo laser
        'ordenador de muñeca ordenador 70

        'petaNave
        'brazalete de escamas broche 400 serpiente de esmeraldas 3000 símbolo oncario broche 2100

        '> 200 veces
        'atomizador portable antena
        'interferómetro z3 gun
        'Prisma de helio llaveM
        'esfera de plasma poder 1750 1050-1400


        PrimerRegal = Int(Rnd() * Regalo1.Length)
        NuevoObjeto.masculino = True
        ' Picks furniture 2..UBound that is still empty. Three pieces are filled in all, so at
        ' least three from index 2 up must start empty or a draw never ends.
        Do
            Primer = 2 + Int(Rnd() * (UBound(MatMuebles) - 1))
        Loop While MatMuebles(Primer).Contiene

        ' Bands and values: ranks 0-4 use the first list at 1050..2450, 5-8 the second at
        ' 3150..5250, 9-12 the third at 5950..8050, and 13 up the fourth at 8750..10850. masculino
        ' is cleared for the listed indices.
        Select Case Perfil_Rango
            Case Is < 5
                NuevoObjeto.Nombre = Regalo1(PrimerRegal)
                ' The Double sum is rounded on assignment to the Integer Valor.
                NuevoObjeto.Valor = 1050 + Rnd() * 1400
                If PrimerRegal = 0 Or PrimerRegal = 2 Then NuevoObjeto.masculino = False
            Case Is < 9
                NuevoObjeto.Nombre = Regalo2(PrimerRegal)
                NuevoObjeto.Valor = 3150 + Rnd() * 2100
            Case Is < 13
                NuevoObjeto.Nombre = Regalo3(PrimerRegal)
                NuevoObjeto.Valor = 5950 + Rnd() * 2100
                If PrimerRegal = 2 Then NuevoObjeto.masculino = False
            Case Else
                NuevoObjeto.Nombre = Regalo4(PrimerRegal)
                NuevoObjeto.Valor = 8750 + Rnd() * 2100
                If PrimerRegal = 3 Then NuevoObjeto.masculino = False
        End Select

        ' Rounds Valor to the nearest multiple of 50, with a remainder of 25 going up: 1237
        ' (remainder 37) becomes 1250, and 1224 (remainder 24) becomes 1200.
        NuevoObjeto.Valor += IIf(NuevoObjeto.Valor Mod 50 >= 25, 50 - NuevoObjeto.Valor Mod 50, (NuevoObjeto.Valor Mod 50) * -1)

        NuevoObjeto.arma = False
        NuevoObjeto.Bloqueado = False
        NuevoObjeto.Cantidad = 1

        ' Gifts keep id 0; only the special pieces below get negative ids.
        MatMuebles(Primer).Contenido = NuevoObjeto
        MatMuebles(Primer).Contiene = True

        'igual para los 4.
        PrimerRegal += 1
        ' The second gift is the next name in the same list, wrapping from 3 to 0, so the two
        ' gifts differ. It goes into the pocket of any enemy index, replacing whatever that pocket
        ' held.
        If PrimerRegal > UBound(Regalo1) Then PrimerRegal = 0
        Otro = Int(Rnd() * MatEnemigos.Length)

        ' Reset because NuevoObjeto still holds the first gift's flags.
        NuevoObjeto.masculino = True
        Select Case Perfil_Rango
            Case Is < 5
                NuevoObjeto.Nombre = Regalo1(PrimerRegal)
                NuevoObjeto.Valor = 1050 + Rnd() * 1400
                If PrimerRegal = 0 Or PrimerRegal = 2 Then NuevoObjeto.masculino = False
            Case Is < 9
                NuevoObjeto.Nombre = Regalo2(PrimerRegal)
                NuevoObjeto.Valor = 3150 + Rnd() * 2100
            Case Is < 13
                NuevoObjeto.Nombre = Regalo3(PrimerRegal)
                NuevoObjeto.Valor = 5950 + Rnd() * 2100
                If PrimerRegal = 2 Then NuevoObjeto.masculino = False
            Case Else
                NuevoObjeto.Nombre = Regalo4(PrimerRegal)
                NuevoObjeto.Valor = 8750 + Rnd() * 2100
                If PrimerRegal = 3 Then NuevoObjeto.masculino = False
        End Select
        NuevoObjeto.arma = False
        NuevoObjeto.Bloqueado = False
        NuevoObjeto.Cantidad = 1
        MatEnemigos(Otro).Bolsillo = NuevoObjeto
        MatEnemigos(Otro).BolsilloVacío = False

        '=PARA LAS PIEZAS DE TFF= ==========================
        'piezas principales============
        'Primera pieza: Placas blindadas, articulaciones 
        Dim NumPieza As Integer
        Do
            Primer = 2 + Int(Rnd() * (UBound(MatMuebles) - 1))
        Loop While MatMuebles(Primer).Contiene
        MatMuebles(Primer).Contiene = True
        ' Assigning Nothing resets the structure to all defaults, so no field from an earlier item
        ' survives.
        MatMuebles(Primer).Contenido = Nothing
        With MatMuebles(Primer).Contenido
            ' Ids -33 and -34 set these two pieces apart from the gifts, whose id stays 0.
            .id = -33
            .arma = False
            .Bloqueado = False
            .Cantidad = 1
            .masculino = True

            ' Picks one of two names; Dato1 takes 10, 15, ... 35, and Valor is 25 × Dato1, so
            ' Dato1 20 gives 500.
            NumPieza = 1 + Int(Rnd() * 2)
            .Nombre = Choose(NumPieza, "Placas blindadas", "engranaje articulatorio")
            If NumPieza = 1 Then .masculino = False
            .Dato1 = 10 + 5 * Int(Rnd() * 6)
            .Valor = 25 * .Dato1
        End With

        Do
            Primer = 2 + Int(Rnd() * (UBound(MatMuebles) - 1))
        Loop While MatMuebles(Primer).Contiene
        MatMuebles(Primer).Contiene = True
        MatMuebles(Primer).Contenido = Nothing
        With MatMuebles(Primer).Contenido
            .id = -34
            .arma = False
            .Bloqueado = False
            .Cantidad = 1
            .masculino = False

            ' One of four names, each with its own Dato1 and Valor through Choose; for the third,
            ' Dato1 is 60 or, half the time, -60.
            NumPieza = 1 + Int(Rnd() * 4)
            .Nombre = Choose(NumPieza, "hojas verdes", "Píldoras desconocidas", "bolitas blancas", "ampollas de líquido azul")
            .Dato1 = Choose(NumPieza, 15, 100, 60, 40)
            If NumPieza = 3 And Rnd() < 0.5 Then
                .Dato1 = -1 * .Dato1
            End If
            .Valor = Choose(NumPieza, 15, 50, 30, 80)
        End With

    End Sub

    ''' <summary>
    ''' Adds NumArak Araknobots, each with its own room draw. It always grows MatEnemigos, so Id
    ''' stays the index and a still-free slot 0 is left as it is. Each one starts at (x1 + 3, y1 +
    ''' 3), is marked in Mapa, and gets a patrol rectangle with TL.Y &gt;= BR.Y. Its name is exactly
    ''' "Araknobot", the string e_Mover checks to hand movement to Form1.MueveArac.
    ''' </summary>
    Sub AñadeAraknos(ByVal NumArak As Integer)
        Dim Sal As Integer, j As Integer

        While NumArak > 0
            NumArak -= 1
            ' Starts at a random room 1..UBound and walks down to the first non-corridor room
            ' whose bounding area exceeds 55 cells; for example, x 12..20 by y 0..12 gives 8 × 12
            ' = 96.
            Sal = 1 + Int(Rnd() * UBound(MatSalas))
            While Sal >= 1
                If (MatSalas(Sal).x2 - MatSalas(Sal).x1) * (MatSalas(Sal).y2 - MatSalas(Sal).y1) > 55 And MatSalas(Sal).Tipo <> 2 Then Exit While
                Sal -= 1
            End While
            ' Rooms 1 and 2, and a walk that found nothing (Sal 0), fall back to a draw from the
            ' upper half of the list that skips offices (Tipo 3).
            If Sal <= 2 Then
                Do
                    ' With 20 rooms this draws 10..19, and with 23 it draws 11..22. The first half
                    ' is whole (\), so an odd count is not rounded to even rooms only.
                    Sal = UBound(MatSalas) \ 2 + Int(Rnd() * (UBound(MatSalas) / 2))
                Loop While MatSalas(Sal).Tipo = 3
            End If
            With MatSalas(Sal)
                j = Sal
                ReDim Preserve MatEnemigos(UBound(MatEnemigos) + 1)
                With MatEnemigos(UBound(MatEnemigos))
                    .Nombre = "Araknobot"
                    .Activo = True
                    ' Contact damage and health scale with Dificultad and are rounded into
                    ' Integer; Retardo 9 makes these enemies act more often than the 15 of the
                    ' others.
                    .DañoContacto = 3 * Dificultad

                    .Id = UBound(MatEnemigos)
                    .Retardo = 9
                    .ContaRetardo = Int(Rnd() * .Retardo)
                    .NumSalaContiene = Sal
                    .BolsilloVacío = True


                    .TArma = 13

                    .Vida = 100 * Dificultad
                    .Móvil = 1

                    .eX = MatSalas(Sal).x1 + 3
                    .eY = MatSalas(Sal).y1 + 3
                    Mapa(.eX, .eY) = 1000 + .Id
                End With

                With MatEnemigos(UBound(MatEnemigos))
                    .TL.X = MatSalas(Sal).x1 + 1 : .TL.Y = MatSalas(Sal).y2 - 2
                    .BR.X = MatSalas(Sal).x2 - 2 : .BR.Y = MatSalas(Sal).y1 + 1

                    .SentidoGiro = 1
                    .DirMira = Int(Rnd() * 4)
                    .DatoAuxiliar = 0
                End With

            End With

        End While
    End Sub

    ''' <summary>
    ''' Saves entries 0 to 5 of the score tables as name:points lines to Puntuaciones.dat next to
    ''' the executable, passing the text through Encriptar with a fixed key first. StreamWriter
    ''' writes UTF-8, so the shifted characters are kept as text. Any exception is caught and
    ''' ignored, and the scores are then not written.
    ''' </summary>
    Public Sub GuardaPuntuaciones()
        Dim Ruta As String
        Dim Texto As String = ""
        Ruta = ""
        Dim Escritor As StreamWriter

        For i As Integer = 0 To 5
            Texto = Texto & puntNombres(i) & ":" & PuntPuntos(i) & vbCrLf
        Next
        ' Reading the file back needs Encriptar with the same key and Encript False.
        Texto = Encriptar(Texto, "Merlín", True)
        Ruta = Application.StartupPath
        Ruta &= "\Puntuaciones.dat"
        Try
            Escritor = New StreamWriter(Ruta)
            Escritor.Write(Texto)
            Escritor.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public RegresoLegal As Boolean = True
    ''' <summary>
    ''' Multiplier applied to enemy health and Araknobot contact damage; each product is rounded
    ''' into an Integer.
    ''' </summary>
    Public Dificultad As Single = 1
    Public BrújulaRota As Boolean = False
    ''' <summary>
    ''' Seven slots each, of which GuardaPuntuaciones writes 0 to 5.
    ''' </summary>
    Public puntNombres(6) As String
    Public PuntPuntos(6) As Long
    Public Log As String = ""
End Module
