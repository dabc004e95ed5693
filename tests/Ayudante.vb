' Test helpers. Each test runs again in a process of its own (this assembly's Main), started from
' the build folder: there Application.StartupPath is the folder that holds the program and its
' sounds, as when the player starts it, and every test starts from fresh forms and globals.
' There, what the stand-ins print is captured and modal dialogs are answered from a queue.
Imports System.Threading
Imports System.Reflection
Imports System.Diagnostics

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Ayudante
    ''' <summary>What the sound and speech stand-ins printed during the test.</summary>
    Public Salida As New StringWriter

    ''' <summary>All that Salida holds so far.</summary>
    Public Function Dicho() As String
        Return Salida.ToString()
    End Function
    Private Respuestas As New List(Of Tuple(Of Func(Of Form, Boolean), Boolean))
    Private EnCurso As New HashSet(Of Object)
    Private WithEvents Vigía As System.Windows.Forms.Timer
    Private EnElHijo As Boolean = False
    Private Consola As TextWriter

    ''' <summary>The program's default form instances (My.Forms of El proyecto).</summary>
    Friend ReadOnly Property Formas As El_proyecto.My.MyProject.MyForms
        Get
            Return El_proyecto.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>
    ''' In xunit's process, runs the calling test in a process of its own and returns True. In that
    ''' process it returns False, and the test goes on.
    ''' </summary>
    Public Function Aparte() As Boolean
        If EnElHijo Then Return False
        Dim Método = New StackFrame(1).GetMethod()
        Dim Exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElproyectoTests.exe")
        Dim Inicio As New ProcessStartInfo("mono", """" & Exe & """ " & Método.DeclaringType.FullName & " " & Método.Name) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Path.GetDirectoryName(Exe)}
        Using Proceso = Process.Start(Inicio)
            Dim Texto = Proceso.StandardOutput.ReadToEndAsync()
            If Not Proceso.WaitForExit(120000) Then Proceso.Kill()
            Proceso.WaitForExit()
            Assert.True(Proceso.ExitCode = 0, Texto.Result)
        End Using
        Return True
    End Function

    <STAThread>
    Public Function Main(ByVal Args As String()) As Integer
        Consola = Console.Out
        EnElHijo = True
        ' Each test starts from a fresh install: no scores, name or saved games yet.
        File.Delete("Puntuaciones.dat")
        File.Delete("ElProyecto.ini")
        If Directory.Exists("PartidasGuardadas") Then Directory.Delete("PartidasGuardadas", True)
        Console.SetOut(Salida)
        Vigía = New System.Windows.Forms.Timer With {.Interval = 30}
        Vigía.Start()
        Try
            Dim Clase = Type.GetType(Args(0))
            Clase.GetMethod(Args(1)).Invoke(Activator.CreateInstance(Clase), Nothing)
            Return 0
        Catch ex As TargetInvocationException
            Consola.WriteLine(ex.InnerException.ToString())
            Return 1
        Finally
            Consola.WriteLine(Salida.ToString())
        End Try
    End Function

    ''' <summary>
    ''' The topmost modal form (else the last open form) is handed to the answers in turn; the first
    ''' that returns True has dealt with it, and is used up unless it stands for every such form.
    ''' </summary>
    Public Sub Responde(ByVal Respuesta As Func(Of Form, Boolean), Optional ByVal Siempre As Boolean = False)
        Respuestas.Add(Tuple.Create(Respuesta, Siempre))
    End Sub

    ''' <summary>A message box answered with a button (every one from now on, with Siempre).</summary>
    Public Sub Contesta(ByVal Botón As DialogResult, Optional ByVal Siempre As Boolean = False)
        Responde(Function(F)
                     If Not F.GetType().Name.Contains("MessageBox") Then Return False
                     F.DialogResult = Botón
                     Return True
                 End Function, Siempre)
    End Sub

    ''' <summary>An input box answered with a text.</summary>
    Public Sub Escribe(ByVal Texto As String)
        Responde(Function(F)
                     Dim Caja = Controles(F).OfType(Of TextBox).FirstOrDefault()
                     If Caja Is Nothing Or F.GetType().Name.Contains("MessageBox") Then Return False
                     Caja.Text = Texto
                     F.DialogResult = DialogResult.OK
                     Return True
                 End Function)
    End Sub

    ''' <summary>A file dialog answered with a path, or cancelled with Nothing.</summary>
    Public Sub Elige(ByVal Ruta As String)
        Responde(Function(F)
                     Dim Nombre = Controles(F).OfType(Of ComboBox).FirstOrDefault(Function(C) C.GetType() Is GetType(ComboBox) AndAlso C.DropDownStyle = ComboBoxStyle.DropDown)
                     If Nombre Is Nothing Then Return False
                     If Ruta IsNot Nothing Then Nombre.Text = Ruta
                     Controles(F).OfType(Of Button).First(Function(B) B.Text = If(Ruta Is Nothing, "Cancel", "Open") Or (Ruta IsNot Nothing And B.Text = "Save")).PerformClick()
                     Return True
                 End Function)
    End Sub

    ' The answers run outside the timer's tick (Mono fires no tick inside another), so that a
    ' dialog that an answer opens is answered in its turn.
    Private Sub Vigía_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Vigía.Tick
        If Respuestas.Count = 0 Then Exit Sub
        Dim Abiertas = Application.OpenForms.Cast(Of Form).Where(Function(F) F.Visible)
        Dim Modal As Form = If(Abiertas.LastOrDefault(Function(F) F.Modal), Abiertas.LastOrDefault())
        If Modal Is Nothing OrElse EnCurso.Contains(Modal) Then Exit Sub
        EnCurso.Add(Modal)
        Modal.BeginInvoke(New Action(Sub()
                                         For Each Respuesta In Respuestas.ToList()
                                             If EnCurso.Contains(Respuesta) Then Continue For
                                             EnCurso.Add(Respuesta)
                                             Dim Hecho As Boolean
                                             Try
                                                 Hecho = Respuesta.Item1(Modal)
                                             Catch ex As Exception
                                                 ' A failure inside a dialog ends the test at once.
                                                 Consola.WriteLine(ex.ToString() & vbLf & Salida.ToString())
                                                 Environment.Exit(1)
                                             End Try
                                             EnCurso.Remove(Respuesta)
                                             If Hecho And Not Respuesta.Item2 Then Respuestas.Remove(Respuesta)
                                             If Hecho Then Exit For
                                         Next
                                         EnCurso.Remove(Modal)
                                     End Sub))
    End Sub

    Public Function Controles(ByVal C As Control) As IEnumerable(Of Control)
        Return C.Controls.Cast(Of Control).SelectMany(Function(H) {H}.Concat(Controles(H)))
    End Function

    ''' <summary>A new game started from the menu, as the player starts it: the hub, at the rank given.</summary>
    Public Function Complejo(Optional ByVal Rango As Integer = 1) As El_proyecto.FRMComplejo
        Formas.FRMMenuIni.Show()
        Escribe("Pérez")
        Contesta(DialogResult.Yes)
        Formas.FRMMenuIni.Button1.PerformClick()
        Perfil_Rango = Rango
        Return Formas.FRMComplejo
    End Function

    ''' <summary>A door of the hub clicked, then (when given) an item of the menu it opens.</summary>
    Public Sub Puerta(ByVal Número As Integer, Optional ByVal Elemento As Integer = -1)
        CType(Formas.FRMComplejo.Controls("BT" & Número), Button).PerformClick()
        If Elemento < 0 Then Exit Sub
        Dim Menú = Formas.FRMComplejo.CMS
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Menú, {New ToolStripItemClickedEventArgs(Menú.Items(Elemento))})
    End Sub

    ''' <summary>
    ''' The next mission form played by Juego; then, if it is still open, the player goes back to
    ''' the cell where it started, on the landing platform, and presses Escape.
    ''' </summary>
    Public Sub Misión(ByVal Juego As Action(Of El_proyecto.Form1))
        Responde(Function(F)
                     If Not TypeOf F Is El_proyecto.Form1 Then Return False
                     Dim M = CType(F, El_proyecto.Form1)
                     Dim X0 = M.X, Y0 = M.Y
                     Juego(M)
                     If M.Visible Then
                         M.X = X0 : M.Y = Y0
                         Tecla(M, Keys.Escape)
                     End If
                     Return True
                 End Function)
    End Sub

    ''' <summary>A mission played by going straight to the objective and taking it.</summary>
    Public Sub AlObjetivo(ByVal F As El_proyecto.Form1)
        F.X = XObjetivo : F.Y = YObjetivo
        Tecla(F, Keys.Enter)
    End Sub

    ''' <summary>Every message box from now on closed with this answer.</summary>
    Public Sub ContestaSiempre(ByVal Botón As DialogResult)
        Contesta(Botón, True)
    End Sub

    ''' <summary>Pumps messages until the condition holds.</summary>
    Public Sub Espera(ByVal Condición As Func(Of Boolean), Optional ByVal Segundos As Integer = 20)
        Dim Límite = DateTime.Now.AddSeconds(Segundos)
        Do Until Condición()
            If DateTime.Now > Límite Then Throw New TimeoutException("Condición no cumplida.")
            Application.DoEvents()
            Thread.Sleep(5)
        Loop
    End Sub

    ''' <summary>A key pressed on a form, as its KeyDown handlers see it.</summary>
    Public Sub Tecla(ByVal F As Control, ByVal K As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(F, {New KeyEventArgs(K)})
    End Sub
End Module
