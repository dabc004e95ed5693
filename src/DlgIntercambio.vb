''' <summary>
''' A dialog that moves items between two shared collections, Inventario (shown in ListBox1) and
''' Almacén (shown in ListBox2). Clicking an item, or pressing Enter on it, appends it to the other
''' collection and removes it from its own. Both lists are then rebuilt, and the selection stays at
''' the same position. Inventario is limited to five items.
''' </summary>
Public Class DlgIntercambio
    Private Sub DlgIntercambio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefrescaListas()

        Leer("Haga click en un elemento para cambiarlo de sitio.", True)
    End Sub
    ''' <summary>
    ''' Rebuilds both boxes from the collections, in order, so each box index equals its collection
    ''' index, which the click handlers rely on.
    ''' </summary>
    Private Sub RefrescaListas()
        Dim i As Integer

        ListBox1.Items.Clear()

        If Inventario.Count > 0 Then
            For i = 0 To Inventario.Count - 1
                ListBox1.Items.Add(Inventario(i).Nombre)
            Next
        End If

        ListBox2.Items.Clear()

        If Almacén.Count > 0 Then
            For i = 0 To Almacén.Count - 1
                ListBox2.Items.Add(Almacén(i).Nombre)
            Next
        End If

    End Sub
    Private Sub ListBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        Dim i As Integer = 0

        If ListBox1.SelectedIndex < 0 Then Beep() : Exit Sub

        i = ListBox1.SelectedIndex

        ' The item is copied before RemoveAt, while it is still at index i, and it lands at the
        ' end of Almacén.
        Almacén.Add(Inventario(i))

        Inventario.RemoveAt(i)

        RefrescaListas()

        ' Keeps the selection at the same position or moves it to the new last item. For example,
        ' taking index 2 from three items leaves two, so index 1 is selected. If no items remain,
        ' "Vacío" goes to Leer instead.
        If ListBox1.Items.Count <= i Then
            i = ListBox1.Items.Count - 1
            If i < 0 Then Leer("Vacío", False) : Exit Sub
        End If

        ListBox1.SelectedIndex = i

    End Sub
    Private Sub ListBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter reuses the click handler on the current selection, and Handled stops further
            ' handling of the key.
            ListBox1_Click(Me, EventArgs.Empty)
            e.Handled = True
        End If
    End Sub

    Private Sub ListBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox2.Click
        Dim i As Integer

        If ListBox2.SelectedIndex < 0 Then Beep() : Exit Sub

        ' The box count matches Inventario after every refresh, so five items refuses the move.
        If ListBox1.Items.Count >= 5 Then
            MsgBox("No puede colocar más de cinco cosas en el inventario", , "Error")
            Exit Sub
        End If

        i = 0

        i = ListBox2.SelectedIndex

        Inventario.Add(Almacén(i))

        Almacén.RemoveAt(i)

        RefrescaListas()

        If ListBox2.Items.Count <= i Then
            i = ListBox2.Items.Count - 1
            If i < 0 Then Leer("Vacío", False) : Exit Sub
        End If

        ListBox2.SelectedIndex = i

    End Sub
    Private Sub ListBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox2.KeyDown
        If e.KeyCode = Keys.Enter Then
            ListBox2_Click(Me, EventArgs.Empty)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Closing only dismisses the dialog, because each move was already applied to the collections.
    ''' </summary>
    Private Sub CBOkey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBOkey.Click
        Me.Close()
    End Sub
End Class
