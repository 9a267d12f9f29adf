''' <summary>
''' Lets the user search articles by description and hands the checked article's barcode back
''' through idArticulo. Pressing Enter in txtBuscar adds a trailing wildcard and calls
''' buscarYCargar, which lists up to four matching articles in ListView1. Checking an item looks up
''' its barcode with buscarCodBarras, then clears the list and the text box and hides the form. Both
''' queries open and close the shared connection themselves, so it must be closed whenever they are
''' called.
''' </summary>
Public Class BusqArt

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Hides the form rather than closing it, and leaves idArticulo as it was.
    ''' </summary>
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Call borrarListView()
        txtBuscar.Text = ""
        txtBuscar.Focus()
        Me.Visible = False
    End Sub
    Private Sub ListView1_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListView1.ItemChecked
        ' ItemChecked comes once the check is applied; the items can only be removed after that.
        If ListView1.Items.Count > 0 Then
            ' SubItems(1) is the id column; column 0 is the zero-width check column. Contar looks
            ' articles up by barcode, so the checked article's barcode is what goes back.
            idArticulo = buscarCodBarras(e.Item.SubItems(1).Text)
            e.Item.Checked = False
            Call borrarListView()
            txtBuscar.Text = ""
            txtBuscar.Focus()
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The count is read once when the loop starts, and the first item is removed each pass, so
    ''' shifting indexes never skip an item.
    ''' </summary>
    Private Sub borrarListView()
        Dim i As Long
        For i = 0 To ListView1.Items.Count - 1
            ListView1.Items.Remove(ListView1.Items(0))
        Next
        ListView1.Refresh()
    End Sub
    Private Function buscarCodBarras(ByVal idArt As String) As String
        ' Only the table name is concatenated; the id is passed as a parameter.
        Dim sqlCommand1 As New System.Data.SqlServerCe.SqlCeCommand("SELECT cod_barras FROM " & TBLARTICULOS & " WHERE id_articulo = @id_articulo", connection)
        sqlCommand1.Parameters.AddWithValue("@id_articulo", idArt)
        connection.Open()
        Try
            Dim dataReader As System.Data.SqlServerCe.SqlCeDataReader = sqlCommand1.ExecuteReader()
            ' An article without barcode gives "", which Contar ignores.
            If dataReader.Read() AndAlso Not dataReader.IsDBNull(0) Then
                buscarCodBarras = CStr(dataReader(0))
            End If
            dataReader.Close()
        Finally
            connection.Close()
        End Try
    End Function
    Private Sub BusqArt_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtBuscar.Focus()
    End Sub
    Private Sub buscarYCargar()
        Dim sQry As String = "SELECT id_articulo, articulo FROM " & TBLARTICULOS & " WHERE articulo like @articulo ORDER BY articulo "
        Dim sBuscar As String = Trim(txtBuscar.Text)
        Dim i As Long
        Dim sqlCommand1 As System.Data.SqlServerCe.SqlCeCommand
        Dim dataReader As System.Data.SqlServerCe.SqlCeDataReader
        Dim listViewItem1 As System.Windows.Forms.ListViewItem
        Dim sqlexc As System.Data.SqlServerCe.SqlCeException
        connection.Open()
        Try
            ' i starts at 1 and the loop stops once it reaches 5, so at most four rows are added:
            ' rows one to four take i from 1 up to 5.
            i = 1
            sqlCommand1 = New System.Data.SqlServerCe.SqlCeCommand(sQry, connection)
            sqlCommand1.Parameters.AddWithValue("@articulo", sBuscar)
            dataReader = sqlCommand1.ExecuteReader()
            Do While dataReader.Read And i < 5
                i = i + 1
                listViewItem1 = New System.Windows.Forms.ListViewItem("")
                listViewItem1.SubItems.Add(CStr(dataReader("id_articulo")))
                If dataReader.IsDBNull(1) Then
                    listViewItem1.SubItems.Add("")
                Else
                    listViewItem1.SubItems.Add(CStr(dataReader("articulo")))
                End If
                ListView1.Items.Add(listViewItem1)
                ListView1.Refresh()
            Loop
            dataReader.Close()
            txtBuscar.Text = ""
            txtBuscar.Refresh()
        Catch sqlexc
            MessageBox.Show(sqlexc.Message)
        Finally
            connection.Close()
        End Try
    End Sub
    Private Sub txtBuscar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBuscar.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            If Trim(txtBuscar.Text) = "" Then
                MsgBox("Debe ingresar alguna desc. de articulo para buscar.")
            Else
                Call borrarListView()
                ' The trailing % makes LIKE match descriptions that start with the typed text, so
                ' "tor" becomes "tor%".
                txtBuscar.Text = txtBuscar.Text & "%"
                txtBuscar.Refresh()
                Call buscarYCargar()
            End If
        End If
    End Sub
End Class
