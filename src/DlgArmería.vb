Imports El_proyecto.ModuleLectores

Public Class DlgArmería

    'Formulario que puesto en ejecución desde el menú principal o también tras haber captuado cierto conjunto de monstruos'

    Dim Mostrador As New List(Of Integer) 'Este vector declara lo que habrá en cada posición del List1 o List2'
    Dim Carro As New List(Of Integer)         'Indica lo que hay en el carro de la compra'
    ''' <summary>
    ''' This is indexed by List1 row, and Mostrador gives the item code for the same row.
    ''' </summary>
    Dim Cantidades() As Integer               'Cantidad de cada cosa que hay en el carro de la compra'
    Dim SumaPrecios As Integer                'Suma de los precios de todas las cosas que hay en el carro'
    Dim Repara_nombres() As String            'Nombres de los 9 posibles ítems'
    Dim Repara_precios() As Long              'Precios de los 9 posibles ítems'
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim I, J As Integer
        Dim Objeto As TObjeto
        Dim Texto1, Texto2 As String
        ' The credit check runs before anything is changed, so a refused payment leaves credits
        ' and inventory as they were and keeps the dialog open for the player to remove items.
        If SumaPrecios > Perfil_Créditos Then Leer("No tiene suficientes créditos para comprar todo eso. Haga click en los elementos que quiera quitar del carro de la compra o bien pulse en el botón de dejar todo y salir.", False) : Exit Sub
        Perfil_Créditos = Perfil_Créditos - SumaPrecios

        For I = 0 To UBound(Cantidades)
            If Cantidades(I) > 0 Then
                J = Mostrador(I)
                If J < 11 Then                      'Si es un Arma'
                    ' A negative count marks a weapon the player lacks. On the first purchase it
                    ' is reset to 0 and its ammunition filled to MaxMunición before the count is
                    ' added.
                    If Perfil_Armas(1, J) < 0 Then Perfil_Armas(1, J) = 0 : Perfil_Armas(0, J) = MatArmas(J).MaxMunición
                    Perfil_Armas(1, J) += Cantidades(I)
                ElseIf J < 21 Then                  'Si es un Cargador'
                    If Perfil_Cargadores(J - 10) < 0 Then Perfil_Cargadores(J - 10) = 0
                    Perfil_Cargadores(J - 10) += Cantidades(I)
                ElseIf J < 38 Then                  'Si es aparato médico, botiquién, kit o ampliación de escudo'
                    Objeto = Nothing
                    ' Everything up to and including the last space becomes Nombre, and the rest
                    ' becomes Dato1: "Botiquín 15" gives "Botiquín " and "15". Every name in
                    ' GeneraReparadores must therefore end in a space followed by its capacity.
                    Objeto.Nombre = Mid(Repara_nombres(J - 30), 1, InStrRev(Repara_nombres(J - 30), " "))        'En Nombre, el nombre en sí'
                    Objeto.Dato1 = Mid(Repara_nombres(J - 30), InStrRev(Repara_nombres(J - 30), " ") + 1)        'En Dato 1 su capacidad'
                    Objeto.Valor = Repara_precios(J - 30)
                    ' Codes 30 to 33 are medical items and 34 to 37 are repair kits.
                    If J < 34 Then Objeto.id = -33 Else Objeto.id = -34                                           'Si come-ID es un objetio médico, entonces -33, si no -34'
                    Objeto.arma = False                                                                           'En Arma se indica si es un arma o no --> no'
                    Objeto.Bloqueado = False
                    Objeto.Cantidad = 1                                                                           'En Cantidad se indica el número de ejemplares POR PLANTA indispensable'
                    Objeto.masculino = True                                                                       'En masculino, no sé, posiblemente en algún momento haya objetos a los que esto les afecte, pero ahora no'
                    Almacén.Add(Objeto)                                                                           ' Lo añadimos al almacén y ya está'
                ElseIf J = 38 Then
                    Texto1 = ""
                    ' The last three characters of the upgrade name, such as "110", become the new
                    ' maximum.
                    Texto2 = Strings.Right(Repara_nombres(8), 3)
                    ' This must stay before the maximum is raised below, because it compares the
                    ' current shield with the old maximum.
                    If Perfil_escudoActual < Perfil_EscudoMax Then Texto1 = "reparan los daños de su escudo y "
                    Perfil_EscudoMax = Texto2
                    Perfil_escudoActual = Perfil_EscudoMax
                    MsgBox("Antes de salir de la armería " & Texto1 & " le instalan la ampliación de su escudo, que lo deja con una resistencia máxima de " & Texto2)
                End If
            End If
        Next

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' The profile is changed only in OK_Button_Click, so leaving here keeps it as it was.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DlgArmería_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Esta función carga los List1 y la List2 con los contenidos correspondientes:
        'List1 es el catálogo de cosas disponibles y List2 el carro de la compra
        'Las armas y los cargadores se integran en todos con un bucle
        'Los otros objetos hay que integrarlos a mano (hay 9, así que a mano y ya está)
        Dim I, J As Integer
        Text1.Text = Perfil_Créditos & " créditos disponibles"
        Carro.Clear()
        ReDim Cantidades(0)
        For I = 2 To 10
            ' Weapon 2 is never shelved, but its clip is if it uses ammunition. The codes are
            ' weapon I, clip I + 10 and repair items 30 to 38.
            If I > 2 Then List1.Items.Add(MatArmas(I).nombre & " × " & MatArmas(I).Precio & " créditos") : Mostrador.Add(I)
            ' A clip costs a twentieth of its weapon, so a price of 1000 gives 50.
            If MatArmas(I).MaxMunición > 0 Then List1.Items.Add("Cargador para " & MatArmas(I).nombre & " × " & MatArmas(I).Precio / 20 & " créditos") : Mostrador.Add(I + 10)
        Next I
        Call GeneraReparadores()
        For I = 0 To 8
            If Repara_precios(I) = 0 Then Exit For 'Sin ampliación para este escudo (200 o un máximo no listado)'
            List1.Items.Add(Repara_nombres(I) & " por " & Repara_precios(I) & " créditos")
            Mostrador.Add(I + 30)
        Next I
        ' This makes one slot more than there are shelf rows. The extra slot is never incremented
        ' and stays 0, so loops up to UBound never read Mostrador past its end.
        ReDim Cantidades(List1.Items.Count)
        For J = 0 To UBound(Cantidades)
            Cantidades(J) = 0
        Next
    End Sub

    Private Sub List1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles List1.Click
        Dim Ind1, Ind2 As Integer
        Ind1 = List1.SelectedIndex
        If Ind1 < 0 Then Exit Sub
        Ind2 = Mostrador(Ind1)
        ' The shield upgrade can go into the cart only once.
        If Ind2 = 38 And Cantidades(Ind1) > 0 Then
            MsgBox("No va a necesitar más de un a unidad de ese producto")
            Exit Sub
        End If
        Cantidades(Ind1) += 1
        If Ind2 < 11 Then
            SumaPrecios += MatArmas(Ind2).Precio
        ElseIf Ind2 < 21 Then
            SumaPrecios += MatArmas(Ind2 - 10).Precio / 20
        ElseIf Ind2 < 39 Then
            SumaPrecios += Repara_precios(Ind2 - 30)
        End If
        Text2.Text = "Total: " & SumaPrecios & " créditos"

        Dim I, J As Integer
        ' Carro is rebuilt in List1 order alongside List2, so Carro(k) is always the code shown in
        ' List2 row k, and List2_Click relies on this.
        List2.Items.Clear() : Carro.Clear()
        For I = 0 To UBound(Cantidades)
            If Cantidades(I) > 0 Then
                List2.Items.Add(Cantidades(I) & " " & List1.Items(I))
                Carro.Add(Mostrador(I))
            End If
        Next I
    End Sub
    Private Sub List1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles List1.KeyDown
        If e.KeyCode = Keys.Enter Then                      'Si se pulsa la tecla Enter, hacer lo mismo que con un click'
            List1_Click(Me, EventArgs.Empty)
            e.Handled = True
        End If
    End Sub
    Private Sub List2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles List2.Click
        Dim Ind1, Ind2, Ind3 As Integer
        Ind1 = List2.SelectedIndex
        If Ind1 < 0 Then Exit Sub
        Ind2 = Carro(Ind1)
        ' Each code is added to Mostrador only once, so IndexOf finds the single shelf row that
        ' this cart row came from.
        Ind3 = Mostrador.IndexOf(Ind2)
        Cantidades(Ind3) -= 1
        If Ind2 < 11 Then
            SumaPrecios -= MatArmas(Ind2).Precio
        ElseIf Ind2 < 21 Then
            SumaPrecios -= MatArmas(Ind2 - 10).Precio / 20
        ElseIf Ind2 < 39 Then
            SumaPrecios -= Repara_precios(Ind2 - 30)
        End If
        Text2.Text = "Total: " & SumaPrecios & " créditos"

        Dim I, J As Integer
        List2.Items.Clear() : Carro.Clear()
        For I = 0 To UBound(Cantidades)
            If Cantidades(I) > 0 Then
                List2.Items.Add(Cantidades(I) & " " & List1.Items(I))
                Carro.Add(Mostrador(I))
            End If
        Next I

        If List2.Items.Count > 0 Then
            ' If the removed row was the last one and it disappears, the selection moves up to the
            ' new last row: index 2 of three rows becomes 1.
            Do Until Ind1 <= List2.Items.Count - 1
                Ind1 -= 1
            Loop
            List2.SelectedIndex = Ind1
        End If
    End Sub
    Private Sub List2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles List2.KeyDown
        If e.KeyCode = Keys.Enter Then
            List2_Click(Me, EventArgs.Empty)
            e.Handled = True
        End If
    End Sub

    Private Sub GeneraReparadores()
        Dim P0 As Integer
        ReDim Repara_nombres(8) : ReDim Repara_precios(8)
        'Nombres de los objetos médicos'
        Repara_nombres(0) = "Botiquín 15" : Repara_nombres(1) = "Píldoras vitales 90" : Repara_nombres(2) = "Cubo de reanimación 180" : Repara_nombres(3) = "Unidad de restauración vital 360"
        'Precios de los objentos médicos'
        Repara_precios(0) = 500 : Repara_precios(1) = 10000 : Repara_precios(2) = 30000 : Repara_precios(3) = 80000
        'Nombres de los kits'
        Repara_nombres(4) = "Kit básico de reparaciones 15" : Repara_nombres(5) = "Soporte para escudo 90" : Repara_nombres(6) = "Reconstructor escudo 180" : Repara_nombres(7) = "Resucitador escudo 360"
        'Precios de los kits'
        Repara_precios(4) = 500 : Repara_precios(5) = 7500 : Repara_precios(6) = 20000 : Repara_precios(7) = 50000
        'Nombres de las ampliaciones'
        'Al principio, el escudo root tiene una resistencia máxima de 100'
        Repara_nombres(8) = "Ampliación escudo " : P0 = Perfil_EscudoMax
        ' The added number must stay exactly three digits, because paying reads it back with
        ' Right(..., 3). The offer depends on the maximum at load time: 100 offers 110 for 40000.
        Select Case P0
            Case 100
                Repara_nombres(8) = Repara_nombres(8) & "110" : Repara_precios(8) = 40000
            Case 110
                Repara_nombres(8) = Repara_nombres(8) & "130" : Repara_precios(8) = 45000
            Case 130
                Repara_nombres(8) = Repara_nombres(8) & "160" : Repara_precios(8) = 50000
            Case 160
                Repara_nombres(8) = Repara_nombres(8) & "200" : Repara_precios(8) = 55000
        End Select
    End Sub
End Class
