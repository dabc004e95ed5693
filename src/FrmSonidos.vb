''' <summary>
''' Presents a keyboard-driven menu that reads each entry aloud through Leer and plays the matching
''' sound through an IrrKlang engine. On load, two parallel lists are filled so that the label at
''' index i in Nombres describes the file at index i in Ficheros. Arrow keys move Actual through the
''' list with wraparound. Enter or Space plays the selected file, or closes the form on entry 0, and
''' Escape also closes it. The previous sound is stopped before the next starts, so sounds started
''' here do not overlap.
''' </summary>
Public Class FrmSonidos
    Dim Nombres As New List(Of String)
    Dim Ficheros As New List(Of String)
    ''' <summary>
    ''' Index of the last entry, set at the end of Load, and used as the upper bound for wraparound.
    ''' </summary>
    Dim Ulti As Integer = 0
    Dim Actual As Integer = 0
    Dim Engi As New IrrKlang.ISoundEngine
    ''' <summary>
    ''' Holds the last sound started, so it can be stopped before another is played.
    ''' </summary>
    Dim Soni As IrrKlang.ISound
    Private Sub FrmSonidos_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Leer("Aprender sonidos. Utilice las flechas para recorrer las opciones y pulse enter o espacio para elegir una de ellas", False)
    End Sub

    Private Sub FrmSonidos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Up Then
            Actual -= 1
            ' Wraps from the first entry to the last. With the 13 entries loaded, moving up from 0
            ' lands on 12.
            If Actual < 0 Then
                Actual = Ulti
            End If
            Leer(Nombres(Actual), False)
        End If
        If e.KeyCode = Keys.Right Or e.KeyCode = Keys.Down Then
            Actual += 1
            If Actual > Ulti Then
                Actual = 0
            End If
            Leer(Nombres(Actual), False)
        End If
        If e.KeyCode = Keys.Return Or e.KeyCode = Keys.Space Then
            ' Entry 0 is the exit option, whose file name is empty, so it closes the form instead
            ' of playing.
            If Actual = 0 Then
                e.Handled = True
                Close()
            Else
                If Soni IsNot Nothing Then
                    Soni.Stop()
                End If
                ' Plays the file from the relative Sonidos folder, neither looped nor paused.
                Soni = Engi.Play2D("Sonidos\" + Ficheros(Actual), False, False)
            End If
        End If
        If e.KeyCode = Keys.Escape Then
            e.Handled = True
            Close()
        End If


    End Sub
    Private Sub FrmSonidos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Nombres.Add("Salir")
        Ficheros.Add("")
        Nombres.Add("Alarma que indica que has sido detectado")
        Ficheros.Add("Alarma.wav")
        Nombres.Add("El arma no tiene munición")
        Ficheros.Add("CargadorVacío.wav")
        Nombres.Add("El arma ha sido recargada")
        Ficheros.Add("Recargar.wav")
        Nombres.Add("Un enemigo ha muerto")
        Ficheros.Add("Dies-1.wav")
        Nombres.Add("Un enemigo ha muerto")
        Ficheros.Add("Dies-2.wav")
        Nombres.Add("Un enemigo ha muerto")
        Ficheros.Add("Dies-3.wav")
        Nombres.Add("Tu escudo recibe daño")
        Ficheros.Add("Escudo2.wav")
        Nombres.Add("Tu cuerpo recibe daño")
        Ficheros.Add("Grito1.wav")
        Nombres.Add("Tu cuerpo recibe demasiado daño y mueres")
        Ficheros.Add("Grito5.wav")
        Nombres.Add("Tienes a tiro a un enemigo")
        Ficheros.Add("MiraLocked.wav")
        Nombres.Add("Un enemigo te apunta")
        Ficheros.Add("MiraOn.wav")
        Nombres.Add("Puerta")
        Ficheros.Add("Puerta.wav")

        ' With the 13 entries added above, Ulti becomes 12.
        Ulti = Nombres.Count - 1

    End Sub
End Class
