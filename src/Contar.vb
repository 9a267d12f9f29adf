' Builds one stock transaction whose kind comes from the global TIPOTRANS (1 entrada, 2 salida, 3
' interno, 4 conteo). It gathers a header (user, area, destination, provider, sector) and a list
' of counted articles, then writes both to the header and detail tables over the shared SQL Server
' Compact connection. Areas, providers and articles are looked up in local tables, or through
' Conectar against pages under URLBASE when optLocal is unchecked. Each article found becomes a
' ListView row, and CalcularAcumulados keeps a running total per article across those rows.
' Helpers that open and close the shared connection themselves must run while it is closed, so
' their callers close it around them. Editing an existing id reloads its header and replays its
' stored lines through the same lookup path used for new entries.
Imports System.Data.SqlServerCe

Public Class Contar
    ''' <summary>
    ''' URLAREA and URLARTICULO keep the last lookup URL built for the remote pages.
    ''' </summary>
    Private URLAREA, URLARTICULO, blnMostrarDetalle
    'constantes de columna para el listview
    Const COLCANT = 1
    Const COLACUMULADO = 2
    Const COLARTICULO = 3
    Const COLIDPRESENT = 4
    Const COLIDART = 5

    ''' <summary>
    ''' Search window for picking an article. Contar_GotFocus also handles its VisibleChanged event,
    ''' so the window hiding again hands the chosen code back to this form.
    ''' </summary>
    Private WithEvents BusqArticulo As New BusqArt
    ''' <summary>
    ''' Set by Button1_Click and cleared once the search result has been used, or on exit. While it
    ''' is False, focus returns and visibility changes do nothing.
    ''' </summary>
    Private blnVieneDeBuscar As Boolean
    ''' <summary>
    ''' True only while Contar_Load replays stored detail lines. It tells idArtKeyPress to leave the
    ''' already open connection alone instead of opening and closing it.
    ''' </summary>
    Private blnModificar As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The type decides which header boxes are visible. The header is reloaded only when
    ''' txtIdConteo holds an id other than "0" and both the area and article tables have rows.
    ''' </summary>
    Private Sub Contar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strOrigen, strSQL, strIdProveedor As String
        'Levantar el titulo del formulario de acuerdo al tipo de transacción que fue elejido.
        Select Case TIPOTRANS
            Case 1 'Entrada
                strOrigen = "ENTRADA"
                lblProv.Visible = False
                Me.Label8.Visible = True
                ' Filling proveedores first gives cmbProv its items, so the SelectedValue
                ' assignment made when an entrada is reloaded can find a matching provider.
                ProveedoresTableAdapter.Fill(Me.RegenteDataSet.proveedores)
                ' Mono shows the first provider without selecting it; select it as .NET does.
                cmbProv.SelectedIndex = ProveedoresBindingSource.Position
            Case 2 'Salida
                strOrigen = "SALIDA"
                cmbProv.Visible = False
            Case 3 'Interno
                strOrigen = "INTERNO"
                txtDestino.Visible = True
                lblDestino.Visible = True
                txtArea.Visible = True
                lblArea.Visible = False
                cmbProv.Visible = False
            Case 4 'Conteo
                strOrigen = "CONTEO"
        End Select

        InicializarVarConst(strOrigen)

        ' A conteo keeps the form's designer title. The other types read, for example, "REMITO
        ' ENTRADA".
        If Not (TIPOTRANS = 4) Then
            Me.Text = "REMITO " & strOrigen
        End If

        Try
            ' The connection stays open for the whole reload. The finally block closes it even
            ' when a query fails.
            connection.Open()
            'se levanta el remito seleccionado si es que se eligió editar.
            If Not Trim(txtIdConteo.Text) = "0" Then
                If verificarExistTablas() Then
                    'obtener los datos de la cabecera. 
                    Select Case TIPOTRANS
                        Case 1
                            ' Each type reads a different column set. Entrada keeps its area in
                            ' id_destino, salida and interno in id_origen, and conteo in id_area.
                            ' The Select Case below reads back exactly these columns.
                            strSQL = "SELECT id_destino, id_sector, id_usuario1,id_proveedor FROM " & TBLCONTEOSCABECERA & " WHERE id_conteo = " & Trim(txtIdConteo.Text)
                        Case 2
                            strSQL = "SELECT id_origen, id_sector, id_usuario1 FROM " & TBLCONTEOSCABECERA & " WHERE id_conteo = " & Trim(txtIdConteo.Text)
                        Case 3
                            strSQL = "SELECT id_origen, id_destino, id_sector, id_usuario1 FROM " & TBLCONTEOSCABECERA & " WHERE id_conteo = " & Trim(txtIdConteo.Text)
                        Case 4
                            strSQL = "SELECT id_area, id_sector, id_usuario1 FROM " & TBLCONTEOSCABECERA & " WHERE id_conteo = " & Trim(txtIdConteo.Text)
                    End Select

                    Dim mySQLCommand As New SqlCeCommand(strSQL, connection)
                    Dim dr As SqlCeDataReader = mySQLCommand.ExecuteReader()

                    If dr.Read() Then
                        txtUsuario.Text = Trim(dr("id_usuario1"))
                        Select Case TIPOTRANS
                            Case 1
                                txtArea.Text = Trim(dr("id_destino"))
                                strIdProveedor = Trim(dr("id_proveedor"))
                                cmbProv.SelectedValue = strIdProveedor
                            Case 2
                                txtArea.Text = Trim(dr("id_origen"))
                                cmbProv.Visible = False
                            Case 3
                                txtArea.Text = Trim(dr("id_origen"))
                                txtDestino.Text = Trim(dr("id_destino"))
                                cmbProv.Visible = False
                            Case 4
                                txtArea.Text = Trim(dr("id_area"))
                        End Select
                        txtSector.Text = Trim(dr("id_sector"))
                    End If
                    ' The header reader is closed before areaKeypress or the detail query reuses
                    ' the connection.
                    dr.Close()
                    'objetos de remitos.
                    If Not (Trim(txtArea.Text) = "") Then
                        ' busquedaLocalArea opens the connection itself and closes it in its
                        ' finally block. The connection is therefore closed before the call and
                        ' reopened after it, so the detail query still finds it open.
                        connection.Close()
                        areaKeypress(txtArea)
                        connection.Open()
                    End If
                    If Not (Trim(txtDestino.Text) = "") Then
                        connection.Close()
                        areaKeypress(txtDestino)
                        connection.Open()
                    End If
                    'cargar los datos del detalle, volcando los datos en el listview.
                    If Trim(lblModificar.Text) = "MOSTRAR" Then
                        ' With blnModificar set, idArtKeyPress neither opens nor closes the
                        ' connection during the replay, so the connection and this outer reader
                        ' stay usable.
                        blnModificar = True
                        strSQL = "SELECT id_articulo, cod_barras, cant FROM " & TBLCONTEOSDETALLE & " WHERE id_conteo = " & Trim(txtIdConteo.Text)
                        Dim SQLCMD As New SqlCeCommand(strSQL, connection)
                        Dim drDetalle As SqlCeDataReader = SQLCMD.ExecuteReader

                        While drDetalle.Read
                            ' Each stored line is fed back through the quantity and code boxes as
                            ' if typed. Passing True makes busquedaLocalArticulo use a pack factor
                            ' of 1, because the stored cant is already the multiplied total.
                            ' Unknown codes become "Nuevo Articulo" lines without asking.
                            txtCant.Text = Trim(drDetalle("cant"))
                            txtIdArt.Text = Trim(drDetalle("cod_barras"))
                            idArtKeyPress(True)
                        End While
                        drDetalle.Close()
                        blnModificar = False

                    End If
                End If
            End If
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        Finally
            connection.Close()
        End Try
        ' The search window is hidden here, at the end of loading.
        txtUsuario.Focus()
        BusqArticulo.Visible = False

    End Sub

    ''' <summary>
    ''' Clears and refills cmbProv from the reader EjecutarSQL returns for strSQL. Each row becomes
    ''' a Test item built from the text column, the value column and the text column again. The
    ''' combo stays hidden while it fills, and the shared connection is closed afterwards.
    ''' </summary>
    Private Sub LlenarComboSQL(ByVal objCombo As ComboBox, ByVal strSQL As String, ByVal txtOnComboCol As String, ByVal valOnComboCol As String)
        Dim strSQLex As String
        Dim myDRex As SqlCeDataReader
        cmbProv.Items.Clear()

        cmbProv.Visible = False

        strSQLex = ""
        EjecutarSQL(strSQL, myDRex, "S"c, strSQLex)

        If myDRex.Read Then
            Do
                cmbProv.Items.Add(New Test(myDRex(txtOnComboCol), myDRex(valOnComboCol), myDRex(txtOnComboCol)))
            Loop While myDRex.Read
        End If
        cmbProv.Visible = True
        connection.Close()
        myDRex = Nothing
    End Sub

    ''' <summary>
    ''' Needs the connection already open. It returns False when either the areas table or the
    ''' articles table has no rows, and a reload then keeps the blank form.
    ''' </summary>
    Private Function verificarExistTablas() As Boolean
        Dim blnExistenTablas As Boolean = True

        Try


            Dim strSql As String = "SELECT * FROM " & TBLAREAS
            Dim MySQLCommand As New SqlCeCommand(strSql, connection)
            Dim drt As SqlCeDataReader = MySQLCommand.ExecuteReader()

            If Not (drt.Read) Then
                blnExistenTablas = False
            End If

            drt.Close()


            strSql = "SELECT * FROM " & TBLARTICULOS
            Dim secondSQLCommand As New SqlCeCommand(strSql, connection)
            Dim drt2 As SqlCeDataReader = secondSQLCommand.ExecuteReader()

            If Not (drt2.Read) Then
                blnExistenTablas = False
            End If

            drt2.Close()
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        End Try

        Return blnExistenTablas
    End Function

    ''' <summary>
    ''' Enter moves on to the provider box for an entrada, otherwise to the area box.
    ''' </summary>
    Private Sub txtUsuario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUsuario.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            If TIPOTRANS = 1 Then
                txtProv.Focus()
            Else
                txtArea.Focus()
            End If
        End If
    End Sub

    Private Sub txtSector_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSector.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            'cambia de pestaña
            TabControl1.SelectedIndex = 1
        End If
    End Sub

    Private Sub txtArea_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtArea.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            areaKeypress(txtArea)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the id typed into txtArea or txtDestino, chosen by the control's Name. Local mode
    ''' first requires a numeric id.
    ''' </summary>
    Private Sub areaKeypress(ByVal txt As TextBox)
        Dim URLAREADATA As String
        If optLocal.Checked = True Then
            If txt.Name = "txtArea" Then
                If IsNumeric(Trim(txtArea.Text)) Then
                    busquedaLocalArea(txt)
                Else
                    MsgBox("Debe ingresar un valor numerico de Id. Area.")
                End If
            Else
                If IsNumeric(Trim(txtDestino.Text)) Then
                    busquedaLocalArea(txt)
                Else
                    MsgBox("Debe ingresar un valor numerico de Id. Area.")
                End If
            End If
        Else
            URLAREA = URLBASE & "busqArea.asp?idArea=" & Trim(txt.Text)
            ' Conectar fills URLAREADATA with the reply, and verificarAreas treats an empty reply
            ' as not found.
            Conectar(URLAREA, URLAREADATA)
            verificarAreas(URLAREADATA, txt)
        End If
        ' This focus step runs whether or not the lookup succeeded, so it overrides the focus set
        ' inside the lookup. For example, an interno area always moves on to txtDestino, and a
        ' salida area always moves on to txtSector.
        If txt.Name = "txtProv" Then
            txtArea.Focus()
        ElseIf txt.Name = "txtArea" And TIPOTRANS = 2 Then
            txtSector.Focus()
        ElseIf txt.Name = "txtArea" And TIPOTRANS = 3 Then
            txtDestino.Focus()
        ElseIf txt.Name = "txtDestino" Then
            txtSector.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Only the local branch resolves a provider. It requires a numeric id before querying.
    ''' </summary>
    Private Sub provKeypress(ByVal txt As TextBox)
        Dim URLAREADATA As String
        If optLocal.Checked = True Then
            If IsNumeric(Trim(txtProv.Text)) Then
                busquedaLocalProv(txt)
            Else
                MsgBox("Debe ingresar un valor numerico de Id. Proveedor.")
                txtProv.Focus()
            End If
        Else
            URLAREA = URLBASE & "busqArea.asp?idArea=" & Trim(txtArea.Text)
            Conectar(URLAREA, URLAREADATA)
            verificarAreas(URLAREADATA)
        End If
        txtArea.Focus()
    End Sub

    ''' <summary>
    ''' Reopens the area box for a new entry. Clearing lblArea also makes validarCabecera reject a
    ''' save until another area is found.
    ''' </summary>
    Private Sub btnArea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArea.Click
        lblArea.Text = ""
        lblArea.Visible = False
        btnArea.Visible = False
        txtArea.Visible = True
    End Sub

    ''' <summary>
    ''' Looks up the area name by id, reading column 0 so the alias does not matter. On success the
    ''' box is hidden and replaced by a label such as "12 - &lt;area name&gt;" with a button to edit
    ''' again. validarCabecera later relies on that label being non-empty. Interno checks whichever
    ''' box objTxt is, and the other types always check txtArea.
    ''' </summary>
    Private Sub busquedaLocalArea(ByVal objTxt As TextBox)
        Dim strSqlEx, strDestino As String

        Dim mySQLCommand, mySQLCommand2 As SqlCeCommand
        Dim myDR As SqlCeDataReader
        'busqueda del area y sector segun el numero de id_area ingresado.
        Try

            Select Case TIPOTRANS
                Case 1
                    strSqlEx = "Select area as id_destino from " & TBLAREAS & " where id_area = " & Trim(txtArea.Text)
                Case 2
                    strSqlEx = "Select area as id_origen from " & TBLAREAS & " where id_area = " & Trim(txtArea.Text)
                Case 3
                    strSqlEx = "Select area from " & TBLAREAS & " where id_area = " & Trim(txtArea.Text)
                    strDestino = "Select area from " & TBLAREAS & " where id_area = " & Trim(txtDestino.Text)
                Case 4
                    strSqlEx = "Select area from " & TBLAREAS & " where id_area = " & Trim(txtArea.Text)
            End Select

            If TIPOTRANS = 3 Then
                If objTxt.Name = "txtArea" Then
                    mySQLCommand2 = New SqlCeCommand(strSqlEx, connection)
                    ' Open is called here directly, so the shared connection must be closed on
                    ' entry. Contar_Load closes it before calling for that reason.
                    mySQLCommand2.Connection.Open()
                    Dim drt As SqlCeDataReader = mySQLCommand2.ExecuteReader()

                    If drt.Read Then
                        lblArea.Text = Trim(txtArea.Text) & " - " & drt(0)
                        lblArea.Visible = True
                        btnArea.Visible = True
                        txtArea.Visible = False
                        txtSector.Focus()
                    Else
                        MsgBox("No se puede encontrar el area ingresada.")
                        txtArea.Focus()
                    End If
                    mySQLCommand2.Connection.Close()
                End If

                If objTxt.Name = "txtDestino" Then
                    Dim secondMySQLCommand As New SqlCeCommand(strDestino, connection)
                    secondMySQLCommand.Connection.Open()
                    Dim secondDR As SqlCeDataReader = secondMySQLCommand.ExecuteReader()

                    If secondDR.Read() Then
                        lblDest.Text = Trim(txtDestino.Text) & " - " & secondDR(0)
                        lblDest.Visible = True
                        Button2.Visible = True
                        txtDestino.Visible = False
                        txtSector.Focus()
                    Else
                        MsgBox("No se puede encontrar el area ingresada.")
                        txtArea.Focus()
                    End If
                    secondMySQLCommand.Connection.Close()
                End If
            End If
            mySQLCommand = New SqlCeCommand(strSqlEx, connection)
            If Not (TIPOTRANS = 3) Then
                mySQLCommand.Connection.Open()
                myDR = mySQLCommand.ExecuteReader()

                If myDR.Read Then
                    lblArea.Text = Trim(txtArea.Text) & " - " & myDR(0)
                    lblArea.Visible = True
                    btnArea.Visible = True
                    txtArea.Visible = False
                    txtSector.Focus()
                Else
                    MsgBox("No se puede encontrar el area ingresada.")
                    txtArea.Focus()
                End If
                mySQLCommand.Connection.Close()
            End If
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)

        Finally
            ' Closing in finally leaves the connection closed for the caller even after an
            ' exception.
            connection.Close()
        End Try
    End Sub

    Private Sub busquedaLocalProv(ByVal objTxt As TextBox)
        Dim strSqlEx, strProveedor As String
        Try

            ' The provider is looked up in TBLREMITOSPROV by the numeric id in txtProv. A hit
            ' replaces the box with lblProv and btnProv, just as an area does.
            strSqlEx = "Select proveedor from " & TBLREMITOSPROV & " where id_proveedor = " & Trim(txtProv.Text)

            If objTxt.Name = "txtProv" Then
                Dim MySQLCommand As New SqlCeCommand(strSqlEx, connection)
                MySQLCommand.Connection.Open()
                Dim dr As SqlCeDataReader = MySQLCommand.ExecuteReader()

                If dr.Read Then
                    strProveedor = Trim(txtProv.Text) & " - " & dr(0)
                    lblProv.Text = Mid(strProveedor, 10, 10)
                    lblProv.Visible = True
                    btnProv.Visible = True
                    txtProv.Visible = False
                    txtSector.Focus()
                Else
                    MsgBox("No se puede encontrar el proveedor ingresado.")
                    txtProv.Focus()
                End If
                MySQLCommand.Connection.Close()
            End If
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The remote reply is split on ';' and needs at least two fields, id and name. The label then
    ''' reads "id-name" without spaces: lblDest for the destination box, lblArea otherwise.
    ''' </summary>
    Private Sub verificarAreas(ByVal strData As String, Optional ByVal txt As TextBox = Nothing)
        Dim strArray() As String
        Dim txtCaja As TextBox = txtArea, lbl As Label = lblArea, btn As Button = btnArea
        If txt Is txtDestino Then
            txtCaja = txtDestino : lbl = lblDest : btn = Button2
        End If
        ' An empty reply means not found. It shows a message and leaves the box in place for
        ' another try.
        If Not (Trim(strData) = "") Then
            strArray = strData.Split(New Char() {";"c})
            txtCaja.Visible = False
            lbl.Visible = True
            btn.Visible = True
            lbl.Text = "" & strArray(0) & "-" & strArray(1)
            txtSector.Focus()
        Else
            MsgBox("No se pudo encontrar el area solicitada", MsgBoxStyle.Information)
            txtCaja.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Switching to the detail tab, by hand or from txtSector, re-enables and resets the quantity
    ''' to 1 and the code to empty.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        If TabControl1.SelectedIndex = 1 Then
            limpiarCampos()
        End If
    End Sub

    ''' <summary>
    ''' Input longer than 7 characters in the quantity box is taken as an article code read straight
    ''' into it. For example, an 8-character entry is moved to txtIdArt, the quantity becomes 1, and
    ''' the code handler runs at once. Shorter input just moves focus to the code box.
    ''' </summary>
    Private Sub txtCant_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCant.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            If Len(Trim(txtCant.Text)) > 7 Then
                txtIdArt.Text = txtCant.Text
                txtCant.Text = 1
                txtIdArt_KeyPress(sender, e)
            Else
                txtIdArt.Focus()
            End If
        End If
    End Sub

    Private Sub txtIdArt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIdArt.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            ' The input boxes stay disabled during the lookup. validar re-enables them on
            ' rejection, and limpiarCampos does so afterwards.
            Deshabilitar()
            idArtKeyPress(False)
        End If
    End Sub

    ''' <summary>
    ''' Validates the boxes, then adds a line either from the local article table or from the remote
    ''' reply. The input is reset afterwards in every branch, including a declined unknown article.
    ''' The cargado value is only passed through to busquedaLocalArticulo.
    ''' </summary>
    Private Sub idArtKeyPress(ByVal cargado As Boolean)
        Dim URLARTICULODATA As String
        If validar() Then
            If optLocal.Checked = True Then
                If Not blnModificar Then
                    connection.Open()
                End If
                busquedaLocalArticulo(cargado)
                If Not blnModificar Then
                    connection.Close()
                End If
            Else
                ' Conectar fills URLARTICULODATA with the remote reply, which verificarArticulos
                ' splits into id, name and barcode.
                URLARTICULO = URLBASE & "busqArticulo.asp?idArticulo=" & Trim(txtIdArt.Text)
                Conectar(URLARTICULO, URLARTICULODATA)
                verificarArticulos(URLARTICULODATA)
            End If
            'eliminar los campos luego de modificados.
            limpiarCampos()
        End If
    End Sub

    ''' <summary>
    ''' Both checks always run, so two messages can appear. A quantity of "", "0" or not a number and
    ''' a code of "" or "0" are rejected.
    ''' </summary>
    Private Function validar() As Boolean
        Dim blnValidado = True
        If Trim(txtCant.Text) = "" Or Trim(txtCant.Text) = "0" Or Not IsNumeric(Trim(txtCant.Text)) Then
            MsgBox("Debe ingresar una cantidad valida.")
            Habilitar()
            txtCant.Focus()
            blnValidado = False
        End If
        If Trim(txtIdArt.Text) = "" Or Trim(txtIdArt.Text) = "0" Then
            MsgBox("Debe ingresar un articulo valido.")
            Habilitar()
            txtIdArt.Focus()
            blnValidado = False
        Else
            ' Codes longer than 7 characters that start with "200" have their last six characters
            ' replaced by zeros. For example, "2001234567890" becomes "2001234" & "000000" =
            ' "2001234000000". Lookup and storage then use that form.
            If ((Len(Trim(txtIdArt.Text)) > 7) And (Mid(Trim(txtIdArt.Text), 1, 3) = "200")) Then
                txtIdArt.Text = Mid(Trim(txtIdArt.Text), 1, Len(Trim(txtIdArt.Text)) - 6) & "000000"
                txtIdArt.Refresh()
            End If

        End If
        Return blnValidado
    End Function

    ''' <summary>
    ''' Needs the connection open, which is supplied by idArtKeyPress or by Contar_Load during a
    ''' replay. Columns are read by position from "Select *": 0 is the id, 1 the name, 2 the barcode
    ''' (a null barcode becomes "") and 3 the pack factor.
    ''' </summary>
    Private Sub busquedaLocalArticulo(ByVal cargado As Boolean)
        Dim strSqlEx As String
        Dim strCod_barras As String
        Dim idArt As String = Trim(txtIdArt.Text)
        Dim resultado As DialogResult


        strSqlEx = "Select * from " & TBLARTICULOS & " where cod_barras = @cod_barras "
        Try

            Dim mySQLCommand As New SqlCeCommand(strSqlEx, connection)
            mySQLCommand.Parameters.AddWithValue("@cod_barras", Trim(txtIdArt.Text))
            Dim dr As SqlCeDataReader = mySQLCommand.ExecuteReader() 'cargar los datos del articulo.

            If dr.Read Then
                If dr.IsDBNull(2) Then
                    strCod_barras = ""
                Else
                    strCod_barras = dr(2)
                End If

                Dim bultosFactor As Double = 1
                ' A typed entry multiplies the quantity by the pack factor, while a replayed
                ' stored line uses 1. For example, quantity 3 with factor 12 gives a line of 36.
                If Not cargado Then
                    bultosFactor = dr(3)
                End If

                agregarLineaConteo(dr(1), strCod_barras, dr(0), bultosFactor)
                dr.Close()

            Else
                dr.Close()
                If Not cargado Then
                    ' For an unknown code, Yes adds a "Nuevo Articulo" line with article id 0 and
                    ' factor 1. No and Cancel add nothing.
                    resultado = MsgBox("No se puede encontrar el articulo ingresado. ¿ Desea agregar este articulo (" + idArt + ") de todos modos ?", MsgBoxStyle.YesNoCancel, "Regente Mobile")

                    If resultado = Windows.Forms.DialogResult.Yes Then
                        agregarLineaConteo("Nuevo Articulo", idArt, 0, 1)
                    ElseIf resultado = Windows.Forms.DialogResult.No Or resultado = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    End If
                Else
                    If cargado Then
                        agregarLineaConteo("Nuevo Articulo", idArt, 0, 1)
                    End If
                End If
            End If
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The remote reply must hold at least three ';' fields: id, name and barcode. Remote articles
    ''' always use a pack factor of 1.
    ''' </summary>
    Private Sub verificarArticulos(ByVal strData As String)
        Dim strArray() As String
        If Not (Trim(strData) = "") Then
            strArray = strData.Split(New Char() {";"c})
            agregarLineaConteo(Trim(strArray(1)), Trim(strArray(2)), Trim(strArray(0)), 1)
        Else
            MsgBox("No se puede encontrar el articulo ingresado. ", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Rewrites COLACUMULADO for every row sharing the article id of row indice as a running sum of
    ''' COLCANT, in list order. For example, quantities 2, 3 and 4 give 2, 5 and 9. With cond False,
    ''' row indice's own quantity is left out of every sum. Removing the 3 first therefore leaves 2
    ''' and 6 on the other rows.
    ''' </summary>
    Private Sub CalcularAcumulados(ByVal cond As Boolean, ByVal indice As Integer)
        Dim intCont, i As Integer
        Dim intMax As Integer
        Dim contAux As Double

        intMax = CInt(Me.ListView1.Items(indice).SubItems.Item(COLIDART).Text)
        For intCont = 0 To Me.ListView1.Items.Count - 1
            contAux = 0
            ' Each matching outer row recomputes all matching rows up to itself. The last matching
            ' pass sets the final running totals.
            If intMax = CInt(Me.ListView1.Items(intCont).SubItems.Item(COLIDART).Text) Then
                For i = 0 To intCont
                    If intMax = CInt(Me.ListView1.Items(i).SubItems.Item(COLIDART).Text) Then
                        contAux = contAux + Me.ListView1.Items(i).SubItems.Item(COLCANT).Text
                        ' The row's quantity is added and then removed again, so that row shows
                        ' the total before it and the later rows skip it.
                        If i = indice And cond = False Then
                            contAux = contAux - ListView1.Items(i).SubItems.Item(COLCANT).Text
                        End If
                        Me.ListView1.Items(i).SubItems.Item(COLACUMULADO).Text = contAux
                    End If
                Next
            End If
        Next intCont
    End Sub

    ''' <summary>
    ''' Saves the header and all ListView lines. A new transaction takes max(id_conteo)+1. An edited
    ''' one keeps its id, and its header row is deleted and inserted again.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Dim intContDetalle As Long
        Dim strSql As String
        Dim intIdEditado, intBultos As Integer
        Dim strIdProv As String = "NULL"
        Dim strFecha, strCamposCabecera As String

        If validarCabecera() Then
            'Validar que haya al menos una fila en el detalle
            If ListView1.Items.Count > 0 Then
                'en funcion de "modifico" o "nuevo" traer el maximo id_conteo o el que voy a modificar.
                If Trim(txtIdConteo.Text) = "0" Then
                    ' The id is taken before the insert, outside any lock, from the current
                    ' maximum.
                    intIdEditado = sacarMaximo()
                Else
                    intIdEditado = Trim(txtIdConteo.Text)
                    'traer el maximo del detalle si estoy modificando
                    If lblModificar.Text = "MOSTRAR" Then
                        ' In MOSTRAR mode the stored lines were all loaded into the list, so the
                        ' old detail is deleted and numbering restarts at 1. Otherwise the old
                        ' lines stay, and new ones are numbered after the highest existing id_det.
                        eliminarDetalle(intIdEditado)
                        intContDetalle = 0
                    Else
                        intContDetalle = sacarMaximoDetalle(intIdEditado)
                    End If
                    ' These helpers open and close the connection themselves, so they run before
                    ' connection.Open below. Opening an already open connection throws.
                    eliminarCabecera(intIdEditado)
                End If

                'Cargar las filas del detalle
                Try

                    connection.Open()

                    If TIPOTRANS = 1 Then
                        ' Only an entrada stores a provider, taken from cmbProv's bound value. The
                        ' other types insert the literal NULL.
                        strIdProv = CLng(cmbProv.SelectedValue.ToString())
                    End If


                    ' "HH" is the 24-hour clock, so an afternoon time is stored as it is.
                    strFecha = Format(Date.Now(), "yyyy-MM-dd HH:mm:ss")
                    'preparar la cabecera del remito
                    strCamposCabecera = "INSERT INTO " & TBLCONTEOSCABECERA & " values (" & intIdEditado
                    'armar el string para insertar la cabecera del remito.
                    Select Case TIPOTRANS
                        Case 1 'entrada
                            strSql = strCamposCabecera & ",0," & CLng(txtSector.Text) & ",'" & strFecha & "',@usuario,0," & CLng(txtArea.Text) & "," & strIdProv & " )"
                        Case 2 'salida
                            strSql = strCamposCabecera & ",0," & CLng(txtSector.Text) & ",'" & strFecha & "',@usuario," & CLng(txtArea.Text) & ",0," & strIdProv & ")"
                        Case 3 'interno
                            strSql = strCamposCabecera & ",0," & CLng(txtSector.Text) & ",'" & strFecha & "',@usuario," & CLng(txtArea.Text) & " ," & CLng(txtDestino.Text) & "," & strIdProv & " )"
                        Case 4 'conteo
                            strSql = strCamposCabecera & "," & CLng(txtArea.Text) & "," & CLng(txtSector.Text) & ",'" & strFecha & "',@usuario,0, 0)"
                    End Select

                    Dim SQLCmdHeader As New SqlCeCommand(strSql, connection)
                    ' The user name is passed as a parameter. The numeric fields are converted
                    ' with CLng, which throws on non-numeric text.
                    SQLCmdHeader.Parameters.AddWithValue("@usuario", Trim(txtUsuario.Text))
                    SQLCmdHeader.ExecuteNonQuery()

                    'cargar las filas del detalle junto con el remito.
                    Dim cod_barras As String
                    For idx As Integer = 0 To Me.ListView1.Items.Count - 1
                        ' An empty barcode column is stored as a database null instead of an empty
                        ' string.
                        If Me.ListView1.Items(idx).SubItems(COLIDPRESENT).Text = "" Then
                            cod_barras = "null"
                        Else
                            cod_barras = ListView1.Items(idx).SubItems(COLIDPRESENT).Text
                        End If
                        intBultos = CInt(ListView1.Items(idx).SubItems(COLCANT).Text)
                        ' id_det is the list position plus the offset. With two lines already
                        ' stored and three in the list, the new lines get 3, 4 and 5.
                        strSql = "INSERT INTO " & TBLCONTEOSDETALLE & " values (" & intIdEditado & "," & idx + 1 + intContDetalle & "," & CInt(ListView1.Items(idx).SubItems(COLIDART).Text) & "," & intBultos & ",@cod_barras )"

                        Dim SQLCmdDetail As New SqlCeCommand(strSql, connection)
                        If cod_barras = "null" Then
                            SQLCmdDetail.Parameters.AddWithValue("@cod_barras", DBNull.Value)
                        Else
                            SQLCmdDetail.Parameters.AddWithValue("@cod_barras", cod_barras)
                        End If
                        SQLCmdDetail.ExecuteNonQuery()
                    Next
                Catch ex As SqlCeException
                    MessageBox.Show("Error al intentar grabar el Remito." & ex.Message)
                    ' Not saved: no success message, and the lines stay for another Grabar.
                    Exit Sub
                Finally
                    connection.Close()
                End Try
                ' The success message and reset are reached only when no SqlCeException occurred.
                MsgBox("Datos Grabados con Exito. Id Conteo: " & intIdEditado, MsgBoxStyle.Information)
                reiniciar()
            Else
                MsgBox("No hay datos para grabar.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' intIdxReal follows the list as it shrinks. After a removal it steps back one, so the next
    ''' item, which has moved into the same slot, is still examined. For example, with rows 0 and 1
    ''' of three checked, index 0 is examined three times. Running totals are recalculated without
    ''' the row just before it is removed.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim intIdx As Integer
        Dim intIdxReal As Integer

        intIdxReal = 0
        For intIdx = 0 To Me.ListView1.Items.Count - 1
            If Me.ListView1.Items(intIdxReal).Checked = True Then
                CalcularAcumulados(False, intIdxReal)
                Me.ListView1.Items.Remove(Me.ListView1.Items(intIdxReal))
                intIdxReal = intIdxReal - 1
            End If
            intIdxReal = intIdxReal + 1
        Next intIdx

        ListView1.Refresh()
    End Sub

    ''' <summary>
    ''' A NULL maximum, meaning an empty table, counts as 0, so the first transaction gets id 1.
    ''' </summary>
    Private Function sacarMaximo() As Integer
        Dim strSql As String
        Dim intMax As Integer = 0

        'Conectar y sacar maximo ID_Conteo
        'Se saca el maximo para editar la fila con ese ID.

        strSql = "select max(id_conteo) from " & TBLCONTEOSCABECERA
        Try
            connection.Open()
            Dim mySQLCommand As New SqlCeCommand(strSql, connection)
            Dim dr As SqlCeDataReader = mySQLCommand.ExecuteReader()

            If dr.Read() Then
                If Not dr.IsDBNull(0) Then
                    intMax = dr(0)
                End If
            End If
            'El maximo del remito se utilizara para setear el nuevo id_conteo
            Return intMax + 1
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        Finally
            connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest id_det already stored for idConteo, or 0 if it has none. btnGrabar uses
    ''' it as the numbering offset for appended lines.
    ''' </summary>
    Private Function sacarMaximoDetalle(ByVal idConteo) As Integer
        Dim strSql As String
        Dim intMax As Integer = 0

        'Conectar y sacar maximo ID del detalle para agregar filas donde se dejaron
        strSql = "select max(id_det) from " & TBLCONTEOSDETALLE & " WHERE id_conteo = " & idConteo
        Try
            connection.Open()
            Dim mySQLCommand As New SqlCeCommand(strSql, connection)
            Dim dr As SqlCeDataReader = mySQLCommand.ExecuteReader()

            If dr.Read() Then
                If Not dr.IsDBNull(0) Then
                    intMax = dr(0)
                End If
            End If

            Return intMax

        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        Finally
            connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' The checks run in order, and once one fails the later ones are skipped because each is
    ''' guarded by blnValidado, so only one message appears. The area and destination count as set
    ''' only when their labels hold text, which only a successful lookup writes. On failure the
    ''' header tab is shown again.
    ''' </summary>
    Private Function validarCabecera() As Boolean
        Dim blnValidado As Boolean = True
        If blnValidado = True And txtUsuario.Text = "" Then
            MsgBox("Debe ingresar un usuario antes de grabar")
            txtUsuario.Focus()
            blnValidado = False
        End If

        If blnValidado = True And lblArea.Text = "" Then
            MsgBox("Debe ingresar un area antes de grabar")
            txtArea.Visible = True
            lblArea.Visible = False
            btnArea.Visible = False
            txtArea.Focus()
            blnValidado = False
        End If

        ' Only interno requires a destination area.
        If blnValidado = True And TIPOTRANS = 3 And lblDest.Text = "" Then
            MsgBox("Debe ingresar un area de destino antes de grabar")
            txtDestino.Visible = True
            lblDest.Visible = False
            Button2.Visible = False
            txtDestino.Focus()
            blnValidado = False
        End If

        If blnValidado = True Then
            If Trim(txtSector.Text) = "" Then
                MsgBox("Debe ingresar un sector antes de grabar")
                txtSector.Focus()
                blnValidado = False
            Else
                If Not IsNumeric(Trim(txtSector.Text)) Then
                    MsgBox("El sector ingresado debe ser un numero.")
                    txtSector.Focus()
                    blnValidado = False
                End If
            End If
        End If
        If blnValidado = False Then
            TabControl1.SelectedIndex = 0
        End If

        Return blnValidado
    End Function

    ''' <summary>
    ''' Opens and closes the shared connection itself, so the caller must have it closed.
    ''' </summary>
    Private Sub eliminarCabecera(ByVal idConteo)
        Dim sqlcmd As SqlCeCommand
        Dim elimina_sql As String

        elimina_sql = "delete from " & TBLCONTEOSCABECERA & " where id_conteo = " & idConteo

        sqlcmd = New SqlCeCommand(elimina_sql, connection)
        sqlcmd.Connection.Open()
        sqlcmd.ExecuteNonQuery()
        sqlcmd.Connection.Close()
    End Sub

    ''' <summary>
    ''' Like eliminarCabecera, it opens and closes the connection itself.
    ''' </summary>
    Private Sub eliminarDetalle(ByVal idConteo)
        Dim sqlcmd As SqlCeCommand
        Dim elimina_sql As String

        elimina_sql = "DELETE FROM " & TBLCONTEOSDETALLE & " WHERE id_conteo = " & idConteo

        sqlcmd = New SqlCeCommand(elimina_sql, connection)
        sqlcmd.Connection.Open()
        sqlcmd.ExecuteNonQuery()
        sqlcmd.Connection.Close()
    End Sub

    ''' <summary>
    ''' Prepares the form for a new transaction. Resetting txtIdConteo to "0" makes the next save
    ''' take a fresh id, while user, area and provider stay as entered.
    ''' </summary>
    Private Sub reiniciar()
        borrarListView()
        TabControl1.SelectedIndex = 0
        txtSector.Text = ""
        txtIdConteo.Text = "0"
        txtSector.Focus()
    End Sub

    Private Sub borrarListView()
        Dim intCont As Long
        ' The count is fixed when the loop starts, and item 0 is removed each time, so every row
        ' goes.
        For intCont = 0 To Me.ListView1.Items.Count - 1
            ListView1.Items.Remove(Me.ListView1.Items(0))
        Next intCont
        ListView1.Refresh()
    End Sub

    ''' <summary>
    ''' Re-enables the boxes disabled by Deshabilitar and primes the next entry with quantity 1.
    ''' </summary>
    Private Sub limpiarCampos()
        Habilitar()
        txtCant.Text = "1"
        txtIdArt.Text = ""
        txtCant.SelectAll()
        txtCant.Focus()
    End Sub

    ''' <summary>
    ''' Applies the typed quantity to every selected row, unchecks it, and recalculates the running
    ''' totals of that row's article. If rows exist but none is selected, nothing changes.
    ''' </summary>
    Private Sub btnModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificar.Click
        Dim intCont As Integer
        If Not (Trim(txtCant.Text) = "") And Not (Trim(txtCant.Text) = "0") And IsNumeric(Trim(txtCant.Text)) Then
            If Me.ListView1.Items.Count > 0 Then
                For intCont = 0 To Me.ListView1.Items.Count - 1
                    If Me.ListView1.Items(intCont).Selected Then
                        Me.ListView1.Items(intCont).SubItems.Item(COLCANT).Text = Trim(txtCant.Text)
                        Me.ListView1.Items(intCont).Checked = False
                        CalcularAcumulados(True, intCont)
                    End If
                Next intCont
            Else
                MsgBox("Debe seleccionar una fila para realizar la modificacion.")
            End If
        Else
            MsgBox("Debe ingresar una cantidad para modificar la fila seleccionada.")
        End If
        limpiarCampos()
    End Sub

    Private Sub agregarLineaConteo(ByVal articulo, ByVal cod_barras, ByVal idArt, ByVal cantporbulto)
        Dim lvi As New System.Windows.Forms.ListViewItem("")
        ' The stored quantity is the typed quantity times the pack factor. For example, 2 × 6
        ' gives 12 in COLCANT. The accumulated column starts at "0" until CalcularAcumulados fills
        ' it.
        Dim dblCant As Double = CDbl(txtCant.Text) * cantporbulto

        lvi.SubItems.Add(dblCant)
        lvi.SubItems.Add("0")
        lvi.SubItems.Add(CStr(articulo))
        lvi.SubItems.Add(CStr(cod_barras))
        lvi.SubItems.Add(CStr(idArt))

        ' The new row is focused, selected and scrolled into view, so btnModificar acts on it by
        ' default.
        ListView1.Items.Add(lvi).Focused = True
        ListView1.Items().Item(Me.ListView1.Items.Count - 1).Selected = True
        ListView1.Refresh()
        CalcularAcumulados(True, ListView1.Items.Count - 1)
        ListView1.EnsureVisible(ListView1.Items.Count - 1)

    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        'Volver al formulario principal. reiniciando las variables.
        If MsgBox("Desea Salir de los conteos?.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' The search flag is cleared so a late search result is not applied after the form
            ' closes.
            blnVieneDeBuscar = False
            Me.Close()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        BusqArticulo.Visible = True
        ' Contar_GotFocus picks up the search result once this flag is set.
        blnVieneDeBuscar = True
    End Sub

    ''' <summary>
    ''' After the BusqArt search window, the chosen code arrives in funciones.idArticulo. It is used
    ''' once and cleared, and nothing happens while the quantity box is empty. The form itself may
    ''' not get the focus back while a child control takes it, so the search window hiding runs it too.
    ''' </summary>
    Private Sub Contar_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus, BusqArticulo.VisibleChanged
        If blnVieneDeBuscar Then
            If Not (Trim(txtCant.Text) = "") And Not (Trim(funciones.idArticulo) = "") Then
                txtIdArt.Text = funciones.idArticulo
                idArtKeyPress(False)
                funciones.idArticulo = ""
                blnVieneDeBuscar = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prevents new input while a code is being resolved.
    ''' </summary>
    Private Sub Deshabilitar()
        Me.txtCant.Enabled = False
        Me.txtIdArt.Enabled = False
    End Sub

    Private Sub Habilitar()
        Me.txtCant.Enabled = True
        Me.txtIdArt.Enabled = True
    End Sub

    Private Sub txtDestino_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDestino.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            areaKeypress(txtDestino)
        End If
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            provKeypress(txtProv)
        End If
    End Sub

    ''' <summary>
    ''' Destination counterpart of btnArea_Click. Clearing lblDest makes validarCabecera ask for a
    ''' destination again on interno.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        lblDest.Text = ""
        lblDest.Visible = False
        Button2.Visible = False
        txtDestino.Visible = True
    End Sub

    ''' <summary>
    ''' Reopens the provider box. lblProv is cleared but is not part of validarCabecera.
    ''' </summary>
    Private Sub btnProv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProv.Click
        lblProv.Text = ""
        lblProv.Visible = False
        btnProv.Visible = False
        txtProv.Visible = True
    End Sub

    ''' <summary>
    ''' Enter resolves the typed provider id through provKeypress and then moves focus to the area
    ''' box.
    ''' </summary>
    Private Sub txtProv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtProv.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            provKeypress(txtProv)
        End If
    End Sub
End Class
