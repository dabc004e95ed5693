' Stand-in for the irrKlang sound library (a Windows library no registry serves). It plays
' nothing: each play prints one line naming the file, and a sound lasts as long as its file says.
Namespace IrrKlang

    Public Enum StreamMode
        AutoDetect
        NoStreaming
        Streaming
    End Enum

    Public Structure Vector3D
        Public X As Single
        Public Y As Single
        Public Z As Single
    End Structure

    Public Class ISoundEngine
        Private ReadOnly Sonidos As New List(Of ISound)

        Public Function Play2D(ByVal SoundFileName As String, ByVal PlayLooped As Boolean, ByVal StartPaused As Boolean) As ISound
            Return Play2D(SoundFileName, PlayLooped, StartPaused, StreamMode.AutoDetect, False)
        End Function

        ''' <summary>
        ''' Nothing when the file cannot be found, as the real engine does.
        ''' </summary>
        Public Function Play2D(ByVal SoundFileName As String, ByVal PlayLooped As Boolean, ByVal StartPaused As Boolean, ByVal Mode As StreamMode, ByVal EnableSoundEffects As Boolean) As ISound
            ' Mode and EnableSoundEffects are ignored in this stub, unlike irrKlang, which uses
            ' Mode to choose between streaming the file and loading it whole, and
            ' EnableSoundEffects to allow effects on the returned sound.
            Dim Ruta As String = BuscaFichero(SoundFileName)
            If Ruta Is Nothing Then
                Console.WriteLine("[sonido no encontrado] " & SoundFileName)
                Return Nothing
            End If
            Console.WriteLine("[sonido] " & SoundFileName & IIf(PlayLooped, " (en bucle)", ""))
            Dim Sonido As New ISound(SoundFileName, Duración(Ruta), PlayLooped, StartPaused)
            Sonidos.RemoveAll(Function(S) S.Finished)
            Sonidos.Add(Sonido)
            Return Sonido
        End Function

        Public Sub RemoveSoundSource(ByVal Name As String)
            For Each Sonido As ISound In Sonidos.FindAll(Function(S) String.Equals(S.Fuente, Name, StringComparison.OrdinalIgnoreCase))
                Sonido.Stop()
                Sonidos.Remove(Sonido)
            Next
        End Sub

        Public Function IsCurrentlyPlaying(ByVal Name As String) As Boolean
            Return Sonidos.Exists(Function(S) String.Equals(S.Fuente, Name, StringComparison.OrdinalIgnoreCase) And Not S.Finished)
        End Function

        ''' <summary>
        ''' Resolves a name as Windows would: from the current folder, "\" as separator, letter
        ''' case ignored.
        ''' </summary>
        Private Shared Function BuscaFichero(ByVal Nombre As String) As String
            Dim Ruta As String = IIf(Path.IsPathRooted(Nombre.Replace("\", "/")), "/", Directory.GetCurrentDirectory())
            For Each Parte As String In Nombre.Split("\"c, "/"c)
                If Parte = "" Then Continue For
                Dim Encontrada As String = Nothing
                If Directory.Exists(Ruta) Then
                    For Each Entrada As String In Directory.GetFileSystemEntries(Ruta)
                        If String.Equals(Path.GetFileName(Entrada), Parte, StringComparison.OrdinalIgnoreCase) Then Encontrada = Entrada : Exit For
                    Next
                End If
                If Encontrada Is Nothing Then Return Nothing
                Ruta = Encontrada
            Next
            If File.Exists(Ruta) Then Return Ruta
            Return Nothing
        End Function

        ''' <summary>
        ''' Seconds the file lasts. WAV: data bytes / byte rate. MP3: bytes x 8 / the first frame's
        ''' bit rate.
        ''' </summary>
        Private Shared Function Duración(ByVal Ruta As String) As Double
            Dim Datos As Byte() = File.ReadAllBytes(Ruta)
            If Datos.Length >= 12 AndAlso Text.Encoding.ASCII.GetString(Datos, 0, 4) = "RIFF" Then
                Dim BytesPorSegundo As Integer = 0
                Dim Pos As Integer = 12
                While Pos + 8 <= Datos.Length
                    Dim Trozo As String = Text.Encoding.ASCII.GetString(Datos, Pos, 4)
                    Dim Largo As Integer = BitConverter.ToInt32(Datos, Pos + 4)
                    If Trozo = "fmt " Then BytesPorSegundo = BitConverter.ToInt32(Datos, Pos + 16)
                    If Trozo = "data" And BytesPorSegundo > 0 Then Return Math.Min(Largo, Datos.Length - Pos - 8) / BytesPorSegundo
                    Pos += 8 + Largo + (Largo And 1)
                End While
                Return 0
            End If
            Dim Inicio As Integer = 0
            If Datos.Length >= 10 AndAlso Text.Encoding.ASCII.GetString(Datos, 0, 3) = "ID3" Then
                Inicio = 10 + (Datos(6) << 21 Or Datos(7) << 14 Or Datos(8) << 7 Or Datos(9))
            End If
            For I As Integer = Inicio To Datos.Length - 3
                If Datos(I) = &HFF And (Datos(I + 1) And &HE0) = &HE0 Then
                    Dim Mpeg1 As Boolean = (Datos(I + 1) And &H18) = &H18
                    Dim Índice As Integer = Datos(I + 2) >> 4
                    Dim Kbps As Integer() = IIf(Mpeg1, New Integer() {0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 0},
                                                New Integer() {0, 8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160, 0})
                    If Kbps(Índice) > 0 Then Return (Datos.Length - Inicio) * 8 / (Kbps(Índice) * 1000.0)
                End If
            Next
            Return 0
        End Function
    End Class

    Public Class ISound
        Friend ReadOnly Fuente As String
        Private ReadOnly Dura As Double
        Private ReadOnly EnBucle As Boolean
        Private ReadOnly Reloj As New Stopwatch
        Private Parado As Boolean
        ''' <summary>
        ''' Volume and Pan are only stored here and change nothing that is heard or printed, unlike
        ''' irrKlang, which applies them to the sound while it plays.
        ''' </summary>
        Public Property Volume As Single = 1
        Public Property Pan As Single

        Friend Sub New(ByVal Fuente As String, ByVal Dura As Double, ByVal EnBucle As Boolean, ByVal EnPausa As Boolean)
            Me.Fuente = Fuente
            Me.Dura = Dura
            Me.EnBucle = EnBucle
            If Not EnPausa Then Reloj.Start()
        End Sub

        Public Property Paused As Boolean
            Get
                Return Not Reloj.IsRunning
            End Get
            Set(ByVal Valor As Boolean)
                If Valor Then Reloj.Stop() Else Reloj.Start()
            End Set
        End Property

        Public Sub [Stop]()
            Parado = True
            Reloj.Stop()
        End Sub

        Public ReadOnly Property Finished As Boolean
            Get
                Return Parado Or (Not EnBucle And Reloj.Elapsed.TotalSeconds >= Dura)
            End Get
        End Property
    End Class
End Namespace
