''' <summary>
''' Shifts each character code by the code of a key character, adding to encrypt and subtracting to
''' reverse with the same key; text position i uses key character (i + 1) Mod key length.
''' </summary>
Module ModuleEncriptar
    Public Function Encriptar(ByVal cadenaEnt As String, ByVal Clave As String, Optional ByVal Encript As Boolean = True) As String
        Dim control As Long
        Dim carac1 As Integer
        Dim carac2 As Integer
        Dim cadena As String

        For control = 0 To cadenaEnt.Length - 1
            carac1 = AscW(Clave.Chars((control + 1) Mod Clave.Length))
            carac2 = AscW(cadenaEnt.Chars(control))

            If Encript Then
                carac2 = carac2 + carac1
            Else
                carac2 = carac2 - carac1
            End If

            cadena = cadena & ChrW(carac2)
        Next
        Encriptar = cadena
    End Function
End Module
