' Lets the user pick a count either by typing its id and pressing Enter or by checking a row in
' ListView1, then opens the Contar form to continue that count or start a new one. buscarConteo
' looks the id up in the count header table through the shared funciones.connection. On a match it
' swaps the text box for a summary label, shows Panel1 and enables cmdContinuar, and inicializar
' switches the form back to id-entry mode. The window title and the list contents come from
' funciones.TIPOTRANS and funciones.onTareaListView, both on load and on refresh.
Imports System.Data.SqlServerCe

Public Class ContarCriterios
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub cmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSalir.Click
        Me.Close()
    End Sub

    Private Sub txtIdConteo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIdConteo.KeyPress
        ' Blank or whitespace-only ids never trigger a lookup.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) And Trim(Me.txtIdConteo.Text) <> "" Then
            buscarConteo()
        End If
    End Sub

    Private Sub cmdIdConteo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIdConteo.Click
        inicializar()
    End Sub
    ''' <summary>
    ''' Returns the form to id-entry mode by hiding the summary and Panel1 and disabling Continuar,
    ''' so a previously found count can't be continued after the id changes.
    ''' </summary>
    Private Sub inicializar()
        Me.lblIdConteo.Text = ""
        Me.lblIdConteo.Visible = False
        Me.txtIdConteo.Visible = True
        Me.cmdIdConteo.Visible = False
        Me.cmdContinuar.Enabled = False
        Me.Panel1.Visible = False
        Me.txtIdConteo.Focus()
    End Sub
    Public Sub ContarCriterios_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        funciones.connection.Open()
        Dim tipo As String
        ' Maps the transaction type to a title word, so TIPOTRANS 2 gives "REMITO SALIDA", while
        ' type 4 leaves the designer title in place.
        Select Case funciones.TIPOTRANS
            Case 1
                tipo = "ENTRADA"
            Case 2
                tipo = "SALIDA"
            Case 3
                tipo = "INTERNO"
            Case 4
                tipo = "CONTEO"
        End Select
        If funciones.TIPOTRANS <> 4 Then
            Me.Text = "REMITO " + tipo
        End If
        funciones.onTareaListView(Me.ListView1, False)
        Me.txtIdConteo.Focus()
    End Sub
    ''' <summary>
    ''' Opens the shared connection itself and closes it in Finally, whether the lookup matches,
    ''' misses or raises a SqlCeException.
    ''' </summary>
    Private Sub buscarConteo()
        funciones.connection.Open()
        Try
            Dim sqlselect As String
            ' The table name is concatenated from funciones, and only the id value goes through a
            ' parameter.
            sqlselect = "Select * from " + funciones.TBLCONTEOSCABECERA + " where id_conteo = @id_conteo"

            Dim command As New SqlCeCommand(sqlselect, funciones.connection)
            command.Parameters.AddWithValue("@id_conteo", Trim(txtIdConteo.Text))
            'ejecutamos nuestro comando SQL
            Dim dr As SqlCeDataReader = command.ExecuteReader()

            ' Only the first matching header row is used.
            If dr.Read() Then
                Me.lblIdConteo.Visible = True
                Me.txtIdConteo.Visible = False
                ' Joins id, user and date with " - ", so id 15 and user 3 show as "15 - 3 - "
                ' followed by the date.
                Me.lblIdConteo.Text = dr("id_conteo") & " - " & dr("id_usuario1") & " - " & dr("fecha")
                Me.cmdIdConteo.Visible = True
                Me.Panel1.Visible = True
                Me.Panel1.Text = "Forma de continuar el conteo."
                Me.cmdContinuar.Enabled = True
                Me.cmdContinuar.Focus()
            Else
                MsgBox("No se pudo encontrar el conteo ingresado")
            End If
            dr.Close()
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        Finally
            funciones.connection.Close()
        End Try
    End Sub

    Private Sub cmdContinuar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinuar.Click
        Dim frmContar As New Contar
        ' The trimmed id is copied to Contar, and lblModificar is set to "MOSTRAR" only when
        ' rbMostrar is checked; otherwise it keeps its default text.
        frmContar.txtIdConteo.Text = Trim(Me.txtIdConteo.Text)
        If Me.rbMostrar.Checked = True Then
            frmContar.lblModificar.Text = "MOSTRAR"
        End If
        frmContar.Show()
    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Dim frmContar As New Contar
        ' A new count is requested by passing "0" instead of a looked-up id.
        frmContar.txtIdConteo.Text = "0"
        frmContar.Show()
    End Sub

    Private Sub ListView1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView1.ItemCheck
        ' Resets to entry mode first, then takes the id from the item's second column and looks it
        ' up as if it had been typed.
        If (ListView1.Items.Count > 0) Then
            inicializar()
            txtIdConteo.Text = ListView1.Items(e.Index).SubItems(1).Text
            buscarConteo()
        End If
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        funciones.connection.Open()
        Dim tipo As String
        Select Case funciones.TIPOTRANS
            Case 1
                tipo = "ENTRADA"
            Case 2
                tipo = "SALIDA"
            Case 3
                tipo = "INTERNO"
            Case 4
                tipo = "CONTEO"
        End Select
        If funciones.TIPOTRANS <> 4 Then
            Me.Text = "REMITO " + tipo
        End If
        Dim i As Integer
        ' Removes items from the last index down, so each removal doesn't shift the items still to
        ' be removed.
        For i = Me.ListView1.Items.Count - 1 To 0 Step -1
            Me.ListView1.Items.Remove(ListView1.Items.Item(i))
        Next i
        ' The refill passes True, where Load passes False.
        funciones.onTareaListView(Me.ListView1, True)
    End Sub
End Class
