Imports System.Data.SqlServerCe
Imports System.Xml

Public Class Menu

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' cad is the query prefix that every export request starts with.
    ''' </summary>
    Dim cad As String
    Const FSEP As String = "|"
    Const CSEP As String = ","
    ''' <summary>
    ''' conteoLocal is the local id_conteo being sent or deleted. conteoRemoto is the id the server
    ''' returned for the current header.
    ''' </summary>
    Dim conteoLocal As Integer
    Dim conteoRemoto As Integer
    ''' <summary>
    ''' blnCabecera is True while a header reply is awaited, and blnDetalle while detail batches are
    ''' being sent.
    ''' </summary>
    Dim blnCabecera As Boolean
    Dim blnDetalle As Boolean
    ''' <summary>
    ''' indiceDetalle holds how many detail lines of conteoLocal have been sent so far.
    ''' </summary>
    Dim indiceDetalle As Long
    Dim URLAREA As String
    Dim URLARTICULO As String
    Dim URLPROV As String
    ''' <summary>
    ''' progreso counts imported rows for the labels and also serves as the resume offset for
    ''' articles.
    ''' </summary>
    Dim progreso

    ' Constante que determina el numero de registros a traer del
    ' server, disminuyela si llegas a tener problemas de Sockets
    ' inestables
    Const VENTANA As Integer = 2500

    ' form de menu principal
    ' ----------------------
    Shared Sub Main()
        Application.Run(New Menu)
    End Sub

#Region "Procesos"


    ''' <summary>
    ''' Handles MenuItem1, the "Tarea" parent menu, so it runs when that menu itself is clicked.
    ''' </summary>
    Private Sub mnContar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click

        ' levanta el archivo de configuracion y setea la variable de HOST
        ' Bloque carga desde archivo la ruta del servidor al cual apuntar
        Dim cargadorXML As New Xml.XmlDocument
        Dim nodos As XmlNodeList
        Dim nodo As XmlNode
        Dim strServerIP As String


        cargadorXML.Load("conteo.xml")

        nodos = cargadorXML.SelectNodes("/general/ipServer")

        ' This keeps the text of the last ipServer node. If there is none, strServerIP stays
        ' Nothing.
        For Each nodo In nodos
            strServerIP = nodo.ChildNodes.Item(0).InnerText
        Next

        funciones.HOST = strServerIP

        funciones.InicializarVarConst("CONTEO")

        Dim frmCrit As New ContarCriterios()

        frmCrit.Show()
    End Sub

    ''' <summary>
    ''' mnExportar is disabled in the designer, so this runs only if the item is enabled somewhere
    ''' else.
    ''' </summary>
    Private Sub mnExportar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnExportar.Click
        conteoRemoto = 0

        ' levanta el archivo de configuracion y setea la variable de HOST
        ' Bloque carga desde archivo la ruta del servidor al cual apuntar
        Dim cargadorXML As New Xml.XmlDocument
        Dim nodos As XmlNodeList
        Dim nodo As XmlNode
        Dim strServerIP As String


        cargadorXML.Load("conteo.xml")

        nodos = cargadorXML.SelectNodes("/general/ipServer")

        For Each nodo In nodos
            strServerIP = nodo.ChildNodes.Item(0).InnerText
        Next

        funciones.HOST = strServerIP

        funciones.InicializarVarConst("CONTEO")

        ' The page is appended to URLBASE as InicializarVarConst leaves it, so that call must come
        ' first.
        funciones.URLBASE = funciones.URLBASE + "mobile/dePocket.php"

        ' FSEP and CSEP are sent as fsep and csep along with every export request.
        cad = "?" + "idUsu=" + "usuariomovil" + "&password=" + "PASSWORD_PLACEHOLDER" + _
            "&fsep=" + FSEP + "&csep=" + CSEP

        connection.Open()
        lblProgreso.Text = "Espere mientras se exportan los Remitos."
        lblProgreso.Refresh()

        mandarCabecera()

        connection.Close()

    End Sub

    Private Sub mnArea_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem4.Click

        ' cargar variable de host
        inicializar()
        ' progreso restarts at 0 so the "Areas:" label counts only this run.
        progreso = 0
        pb.Visible = True


        lblProgreso.Text = "Espere mientras se buscan los datos..."
        lblProgreso.Refresh()

        ImportarDatos(URLAREA, "AREAS")

        If isConnected Then
            MsgBox("Importacion de Areas terminada.")
            lblProgreso.Text = "La fecha del sistema es: " + _
                                System.DateTime.Today.Day.ToString + "/" + _
                                System.DateTime.Today.Month.ToString + "/" + _
                                System.DateTime.Today.Year.ToString
            BloquearControles(False)
        Else
            lblProgreso.Text = "La fecha del sistema es: " + _
                    System.DateTime.Today.Day.ToString + "/" + _
                    System.DateTime.Today.Month.ToString + "/" + _
                    System.DateTime.Today.Year.ToString
            BloquearControles(False)
        End If
        pb.Visible = False
        pb.Value = 0
    End Sub


    ' Hace la peticion al servidor web del contenido del stream que nos envia
    ' en la variable data
    ' Gestiona el tema de timouts en caso de tener un proxy con autenticacion
    ' baja los datos y los pasa a llenartablaXXXX que lo parsea y
    ' procesa de a um byte a la vez.
    Sub ImportarDatos(ByVal url As String, ByVal strImportar As String)

        ' Cantidad maxima de conecciones web
        System.Net.ServicePointManager.DefaultConnectionLimit = 24

        Dim t As Integer

        Dim resp As Net.HttpWebResponse
        Dim F As IO.StreamWriter
        Dim DataStream As IO.StreamReader
        Dim proxy As String

        Const strEncode = "utf-8"
        ' utf-8 soporta tildes y letras especiales (ergo apuntar al uri con codigo php con utf-8)
        Dim arrTemp As Char() = {";"c}
        Dim arrProxy As String()
        Dim arrProxyData As ArrayList
        ' formato de proxy = activo:bool;host;port;user;pass
        ' si el proxy externo es inactivo
        ' va a quedar seteado con que el primer elemento es 0

        CargarXML(arrProxyData, "proxy")
        proxy = arrProxyData(0).ToString

        ' Layout is "activo;host;port;user;pass". Elements 1 to 4 are used only when element 0
        ' equals 1.
        arrProxy = proxy.Split(arrTemp)


        ' Si el proxy esta activado
        If arrProxy(0) = 1 Then

            Try
                Dim objWebReq As Net.HttpWebRequest = Net.WebRequest.Create(url)
                ' 800000 ms is 800 s, a little over 13 minutes. It applies to getting the response
                ' and to each read.
                objWebReq.Timeout = 800000
                objWebReq.ReadWriteTimeout = 800000
                Dim configProxy As Net.WebProxy

                ' determina si hay que usar el proxy
                configProxy = New Net.WebProxy(arrProxy(1), CInt(arrProxy(2)))
                ' define si requiero user y pass
                configProxy.Credentials = New Net.NetworkCredential(arrProxy(3), arrProxy(4))
                objWebReq.Proxy = configProxy


                resp = objWebReq.GetResponse()
                ' Callers see the outcome of the request only through isConnected. When it is
                ' False, resp stays unset and the whole read block is skipped.
                isConnected = True

            Catch webex As System.Net.WebException
                MsgBox("Imposible Conectar con Host (URL:" & url & ")")
                isConnected = False

            End Try

        Else
            Try
                Dim objWebReq As Net.HttpWebRequest = Net.WebRequest.Create(url)
                objWebReq.Timeout = 800000
                objWebReq.ReadWriteTimeout = 800000
                resp = objWebReq.GetResponse()
                isConnected = True

            Catch webex As System.Net.WebException
                MsgBox("Imposible Conectar con Host (URL:" & url & ")")
                isConnected = False

            End Try
        End If

        If isConnected Then

            ' SPLITEAR PROVEEDORES DESDE STRING DE LECTURA DEL ARCHIVO

            Dim DatosWebStream As IO.Stream = resp.GetResponseStream()
            ' specify encoding (try to be specific)
            Dim DatosWebReader As IO.StreamReader
            Dim bufferSalida() As Char
            Dim bufferTransiente As String

            ' apuntar a la cadena de datos web que recibimos
            ' Detectar EOF y terminar de procesar  
            Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(strEncode)

            DatosWebReader = New IO.StreamReader(DatosWebStream, encoding)
            Dim datosLeidos As Integer
            Dim nuevoTamanoBuffer As Integer

            ' Provider imports (TIPOTRANS 6) are read in chunks of 4096 chars. All other imports
            ' use 16000.
            If TIPOTRANS = 6 Then
                nuevoTamanoBuffer = 4096
            Else
                nuevoTamanoBuffer = 16000
            End If

            ' ReDim makes nuevoTamanoBuffer the upper bound, which is one element more than Read
            ' is asked to fill. Every read requests exactly nuevoTamanoBuffer chars.
            ReDim bufferSalida(nuevoTamanoBuffer)


            ' Provider data is first saved whole to proveedores.txt and then read back from the
            ' file in chunks. The web response is therefore fully consumed before any insert runs.
            Try
                If TIPOTRANS = 6 Then
                    ' 6 es 6 proveedores TIPTRANS agrergar constantes en el futuro
                    F = New IO.StreamWriter("proveedores.txt")
                    F.WriteLine(DatosWebReader.ReadToEnd)
                    F.Flush()
                    F.Close()

                    DataStream = New IO.StreamReader("proveedores.txt")
                    datosLeidos = DataStream.Read(bufferSalida, 0, nuevoTamanoBuffer)
                Else
                    datosLeidos = DatosWebReader.Read(bufferSalida, 0, nuevoTamanoBuffer)
                End If
                ' A connection dropped before the first chunk is read fails like one that cannot
                ' be made: no table has been emptied yet, so the stored rows are kept.
            Catch exSock As Exception When TypeOf exSock Is IO.IOException OrElse TypeOf exSock Is Net.WebException
                If F IsNot Nothing Then F.Close()
                MsgBox("Imposible Conectar con Host (URL:" & url & ")")
                isConnected = False
                resp.Close()
                Exit Sub
            End Try

            Dim lineaContado As String = ""
            Dim linPartes As String = ""

            If strImportar = "PROV" Then
                ' The providers table is emptied once, before the read loop.
                ' LlenarTablaProveedores runs once per chunk and only inserts.
                VaciarTabla(TBLREMITOSPROV)
            End If
            If strImportar = "AREAS" Then
                VaciarTabla(TBLAREAS)
            End If
            ' A full article import (offset 0) empties TBLARTICULOS only once the server has
            ' answered, so the stored articles are kept when it cannot be reached.
            If strImportar = "ARTICULOS" And progreso = 0 Then
                VaciarTabla(TBLARTICULOS)
            End If

            ' mientras tenga datos para procesar 
            While datosLeidos > 0

                ' Convertir al coso a string y agregarle  lo ultimo que yo le rompi-
                ' ca y lo que le quedo que no completaba linea 
                bufferTransiente = New String(bufferSalida, 0, datosLeidos)
                ' The text after the last '|' of the previous read is put in front of this one, so
                ' a record cut by the buffer boundary is completed. Example: reads "1,Depo|2,Ve"
                ' then "nta|" pass "1,Depo|" first and "2,Venta|" second.
                bufferTransiente = linPartes + bufferTransiente


                ' Se dejan las partes de linea rotas para juntarlas al
                ' encontrar un salto de linea no precedido de pipe 
                linPartes = ""


                ' bloque que itera el character array del buffer, las
                ' partes de linea (si las hay) y las junta al terminar
                ' la iteracion
                For t = 0 To bufferTransiente.Length - 1
                    ' Ir agregando cada caracter a la cola de lo que venga
                    linPartes = linPartes & bufferTransiente(t)
                    ' '|' ends a record, so lineaContado only ever holds whole records, each
                    ' ending in '|'. The LlenarTabla methods rely on that and skip the last, empty
                    ' element after Split.
                    If bufferTransiente(t) = "|" Then
                        lineaContado = lineaContado & linPartes
                        ' reseteo linea
                        linPartes = ""
                    End If
                Next t


                If strImportar = "ARTICULOS" Then
                    LlenarTablaArticulos(lineaContado)
                ElseIf strImportar = "AREAS" Then
                    LlenarTablaAreas(lineaContado)
                End If

                ' Me aseguro de llamar a proveedores
                If strImportar = "PROV" Then
                    LlenarTablaProveedores(lineaContado)
                End If

                ' reseteo liena
                lineaContado = ""

                ' Los proveedores se leen del archivo de texto en el dispositivo
                If TIPOTRANS = 6 Then
                    datosLeidos = DataStream.Read(bufferSalida, 0, nuevoTamanoBuffer)
                Else
                    Try
                        datosLeidos = DatosWebReader.Read(bufferSalida, 0, nuevoTamanoBuffer)
                        ' Si hay un error por socket inestable limpiamos todo e iniciamos
                        ' de nuevo el cilo recursivamente. A dropped connection shows up in the
                        ' read as an IOException, or as a WebException under Mono.
                    Catch exSock As Exception When TypeOf exSock Is IO.IOException OrElse TypeOf exSock Is Net.WebException
                        resp.Close()
                        ' Recargamos la pagina nuevamente con los datos que todavia no 
                        ' han sido procesados
                        If strImportar = "ARTICULOS" Then
                            ' For articles, the import restarts through mnDesdeUltArt_Click, which
                            ' resumes from the number of rows already stored. That nested call
                            ' runs the rest of the import before this one returns.
                            connection.Close()
                            ' IMPFLG stays True while the restart runs. A run that reaches the end
                            ' of this method sets it back to False.
                            IMPFLG = True
                            mnDesdeUltArt_Click(Nothing, Nothing)
                        End If
                        ' Areas and providers stop here, keeping the rows already inserted.
                        Exit Sub
                    End Try
                End If


            End While

            ' INICIO BLOQUE PARA LIMPIAR TXT DE PROVEEDORES

            If System.IO.File.Exists("proveedores.txt") = True And TIPOTRANS = 6 Then
                ' The reader must be closed before File.Delete, which cannot remove a file that is
                ' still open.
                DataStream.DiscardBufferedData()
                DataStream.BaseStream.Close()
                DataStream.Close()
                System.IO.File.Delete("proveedores.txt")
            End If
            ' FIN BLOQUE PARA LIMPIAR TXT DE PROVEEDORES


            resp.Close()
            DatosWebReader.Close()
            ' This is reached only when the whole stream was read. buscaArticulos shows its
            ' messages only while IMPFLG is False.
            IMPFLG = False
        End If


    End Sub


    Private Sub mnArticulo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        inicializar()

        lblProgreso.Text = "Espere mientras se buscan los datos..."
        lblProgreso.Refresh()

        buscaArticulos(0)

    End Sub

    Private Sub mnDesdeUltArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem6.Click

        Dim strSQL As String
        ' The number of articles already stored is used as the server offset to resume. Resuming
        ' this way is right only if the server sends articles in the same order every time.
        strSQL = "select count(*) as cant from " & TBLARTICULOS
        Dim ultimo As Long = 0

        inicializar()

        Try
            Dim dr As SqlCeDataReader
            Dim strError As String
            strError = ""
            EjecutarSQL(strSQL, dr, "S"c, strError)

            If dr.Read Then
                If Not dr.IsDBNull(0) Then
                    ultimo = CLng(dr("cant"))
                End If

            End If
            dr.Close()

            buscaArticulos(ultimo)



        Catch exSQL As SqlCeException
            MensajeErrorSql(1, exSQL)
            connection.Close()
        End Try

    End Sub

#End Region

    Public Sub MensajeErrorSql(ByVal contexto As Byte, ByVal ex As Exception)

        Dim cadMsg As String
        cadMsg = ex.Message


        If cadMsg = "" Then
            cadMsg = "Ha ocurrido un error y no se dispone de mas detalles. "
        End If

        ' contexto marks where the error came from: 1 is the article count, 2 the header read, 3
        ' the detail read. Example text: "2. " followed by the message.
        cadMsg = contexto.ToString() + ". " + cadMsg
        System.Windows.Forms.MessageBox.Show(cadMsg)
    End Sub

    Private Sub mnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem9.Click

        ' cierra el formulario de captura.
        Me.Close()
    End Sub

    ' Carga de formulario que levantan los datos desde archivos
    ' de configuracion.
    Private Sub Menu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim arrVar As ArrayList
        CargarXML(arrVar, "ipServer")
        HOST = CStr(arrVar(0))

        ' Setea el logo de la empresa en el menu principal
        CargarXML(arrVar, "logo")

        If arrVar.Count > 0 Then

            Dim url As String = CStr(arrVar(0))
            ' The logo path comes from the config and is used only if the file exists. It is then
            ' stretched to 240x64 instead of the designer's centered image.
            If System.IO.File.Exists(url) Then

                Dim imagen As New Bitmap(url)
                PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage

                PictureBox1.ClientSize = New Size(240, 64)

                PictureBox1.Image = imagen

            End If
        End If

        lblProgreso.Text = "La fecha del sistema es: " + _
            System.DateTime.Today.Day.ToString + "/" + _
            System.DateTime.Today.Month.ToString + "/" + _
            System.DateTime.Today.Year.ToString


        ' Loads CONTEO settings before verificarExistBD runs.
        InicializarVarConst("CONTEO")
        verificarExistBD()

    End Sub

    ' Arma la cabecera de los conteos serializada
    Private Sub mandarCabecera()
        Dim strSQL As String
        Select Case funciones.TIPOTRANS
            Case 1
                ' TIPOTRANS 1 selects headers with a destination and no origin, 2 with an origin
                ' and no destination, 3 with both, and 4 with an area.
                strSQL = "SELECT * FROM " + TBLCONTEOSCABECERA + " WHERE id_destino <> 0 AND id_origen = 0"
            Case 2
                strSQL = "SELECT * FROM " + TBLCONTEOSCABECERA + " WHERE id_origen <> 0 AND id_destino = 0"
            Case 3
                strSQL = "SELECT * FROM " + TBLCONTEOSCABECERA + " WHERE id_destino <> 0 AND id_origen <> 0"
            Case 4
                strSQL = "SELECT * FROM " + TBLCONTEOSCABECERA + " WHERE id_area <> 0"
        End Select

        indiceDetalle = 0

        Try
            Dim comando1 As New SqlCeCommand(strSQL, connection)
            Dim dr As SqlCeDataReader
            dr = comando1.ExecuteReader()

            ' Only the first matching header is read per call. nuevoConteo deletes it and calls
            ' back here, and the chain ends with the success message once no row is left.
            If dr.Read Then
                If Not dr.IsDBNull(0) Then
                    blnDetalle = False
                    blnCabecera = True
                    indiceDetalle = 0


                    conteoLocal = CInt(dr("id_conteo"))

                    ' Se genera el proceso normal del protocolo
                    ' Arma una cadena para poder serializar
                    Dim cadCab As String

                    Select Case funciones.TIPOTRANS
                        Case 1
                            ' Month and day are not zero-padded: month 3, day 5 are sent as
                            ' "-3-5".
                            cadCab = "I,,id_remito,,0,,fecha,," + CStr(DateTime.Parse(CStr(dr("fecha"))).Year) & _
                                    "-" + CStr(DateTime.Parse(CStr(dr("fecha"))).Month) + "-" + _
                                    CStr(DateTime.Parse(CStr(dr("fecha"))).Day) + ",,id_usuario,," & _
                                    dr("id_usuario1") & ",,id_area_destino_previsto,,"
                            cadCab = cadCab & dr("id_destino") & _
                                        ",,obse,,Sector:" & dr("id_sector") & ",,id_sujeto,," & _
                                        dr("id_proveedor")

                            Dim cadCabRec As String
                            cadCabRec = "I,,id_remito,,IDREMITO,,id_recepcion,,1,,fecha,," _
                                            + CStr(DateTime.Parse(CStr(dr("fecha"))).Year) & _
                                    "-" + CStr(DateTime.Parse(CStr(dr("fecha"))).Month) + "-" + _
                                    CStr(DateTime.Parse(CStr(dr("fecha"))).Day) + ",,id_usuario_recibio,," & _
                                    dr("id_usuario1") & ",,id_area_destino,," & dr("id_destino")

                        Case 2

                            cadCab = "I,,id_remito,,0,,fecha,,"
                            cadCab += CStr(DateTime.Parse(CStr(dr("fecha"))).Year) & _
                            "-" + CStr(DateTime.Parse(CStr(dr("fecha"))).Month) + "-" + _
                            CStr(DateTime.Parse(CStr(dr("fecha"))).Day) + ",,id_usuario,," & _
                            dr("id_usuario1") & ",,id_area_origen,," & dr("id_origen") & _
                            ",,obse,,Sector:" & dr("id_sector")

                            Dim cadCabRec As String
                            cadCabRec = "I,,id_remito,,IDREMITO,,id_recepcion,,1,,fecha,," _
                                        + CStr(DateTime.Parse(CStr(dr("fecha"))).Year) & _
                                     "-" + CStr(DateTime.Parse(CStr(dr("fecha"))).Month) + "-" + _
                                     CStr(DateTime.Parse(CStr(dr("fecha"))).Day) + ",,id_usuario_recibio,," & dr("id_usuario1") & _
                             ",,id_salida,,SALIDA"

                        Case 3

                            cadCab = "I,,id_remito,,0,,fecha,," + CStr(DateTime.Parse(CStr(dr("fecha"))).Year) & _
                                    "-" + CStr(DateTime.Parse(CStr(dr("fecha"))).Month) + "-" + _
                                    CStr(DateTime.Parse(CStr(dr("fecha"))).Day) + ",,id_usuario,," & _
                                    dr("id_usuario1") & ",,id_area_origen,," & dr("id_origen") & _
                                    ",,id_area_destino_previsto,," & dr("id_destino") & _
                                    ",,obse,,Sector:" & dr("id_sector")

                            Dim cadCabRec As String
                            cadCabRec = "I,,id_remito,,IDREMITO,,id_recepcion,,1,,fecha,," _
                                            + CStr(DateTime.Parse(CStr(dr("fecha"))).Year) & _
                                    "-" + CStr(DateTime.Parse(CStr(dr("fecha"))).Month) + "-" + _
                                    CStr(DateTime.Parse(CStr(dr("fecha"))).Day) + ",,id_usuario_recibio,,"
                            cadCabRec = cadCabRec & dr("id_usuario1") & ",,id_area_destino,," _
                                                  & dr("id_destino")

                        Case 4

                            ' Case 4 uses a different layout: numbered "n,value" fields separated
                            ' by '|' instead of ",,"-paired names.
                            cadCab = "1," & dr("id_area") & "|2," & dr("id_sector") & "|3,"
                            cadCab += CStr(DateTime.Parse(CStr(dr("fecha"))).Year) & _
                                        "-"
                            cadCab += CStr(DateTime.Parse(CStr(dr("fecha"))).Month) + "-" + _
                                    CStr(DateTime.Parse(CStr(dr("fecha"))).Day)

                            ' cadena de conteo
                            cadCab += "|4,P|5,"
                            cadCab &= dr("id_usuario1")

                            Dim cadCabRec As String
                            cadCabRec = "I,,id_remito,,IDREMITO,,id_recepcion,,1,,fecha,," + _
                                         FormatDateTime(Now, DateFormat.ShortDate) + _
                                         ",,id_usuario_recibio,," & dr("id_usuario1") & _
                                         ",,id_salida,,.$idsalvta.,,id_sujeto,,"

                    End Select

                    dr.Close()

                End If
            Else
                MsgBox("Proceso Finalizado con Exito", MsgBoxStyle.Exclamation)
                pb.Visible = False
                pb.Value = 0
                lblProgreso.Text = ""
                lblProgreso.Refresh()
            End If


        Catch exSQL As SqlCeException
            MensajeErrorSql(2, exSQL)
            connection.Close()
        End Try


    End Sub

    ' Manda los detalles de la cabecera de los conteos
    Private Sub mandarDetalle(ByVal idRem As String)

        Dim strSQL As String

        strSQL = "select * from " + TBLCONTEOSDETALLE + " where id_conteo = "
        ' Batches are chosen by id_det above indiceDetalle, and indiceDetalle grows by the number
        ' of lines sent. This paging holds only while id_det runs 1, 2, 3... without gaps.
        ' Example: 23 lines go as 1-10, 11-20 and 21-23, with indiceDetalle at 10, 20 and 23.
        strSQL += CStr(conteoLocal) + " and id_det > " + CStr(indiceDetalle)
        strSQL += " order by id_det "


        Try
            Dim comando As New SqlCeCommand(strSQL, connection)
            Dim dr As SqlCeDataReader
            Dim cadDet As String
            Dim cadDetCrit As String
            dr = comando.ExecuteReader()

            cadDet = ""
            Dim contador As Long
            contador = 0

            ' The count is tested before dr.Read, so an 11th row is never consumed and lost. Each
            ' request carries at most 10 lines.
            While contador < 10 And dr.Read
                ' Captura del dr
                contador = contador + 1

                If contador <> 1 Then
                    cadDet = cadDet + ";;"
                    cadDetCrit = cadDetCrit + ";;"
                End If

                cadDet = cadDet + "I,,id_remito,,"
                cadDet = cadDet + idRem + ",,id_det,,"
                cadDet = cadDet & dr("id_det") & ",,id_articulo,,"
                cadDet = cadDet & dr("id_articulo") & ",,cant,,"
                cadDet = cadDet & dr("cant")

                cadDetCrit = cadDetCrit + "id_remito,," + idRem + ",,id_det,,"
                cadDetCrit = cadDetCrit & dr("id_det")


            End While

            dr.Close()

            If contador = 0 Then
                nuevoConteo()
            Else
                indiceDetalle += contador
                ' Manda los enunciados de los detalles
                enviarDatos("D", cadDet, cadDetCrit, "")
            End If


        Catch exSQL As SqlCeException
            System.Windows.Forms.MessageBox.Show(exSQL.Message)
            connection.Close()


        End Try
        ' fin bloque que se ejecuta solamente cuando el proceso no falla


    End Sub

    ' Envia al servidor los datos, 
    ' le pasa el control al server para que los procese
    ' de a 10 registros cada vez.
    Private Sub enviarDatos(ByVal cabOdet As String, ByVal cadConteo As String, _
                    ByVal cadDet As String, ByVal cadRecepcion As String)
        Dim Salida As String
        funciones.Conectar(URLBASE + cad + _
                    "&cabOdet=" & cabOdet + _
                    "&idConteo=" + CStr(conteoRemoto) + _
                    "&cadConteo=" + cadConteo + _
                    "&cadDet=" + cadDet + _
                    "&cadRecepcion=" + cadRecepcion, Salida)


        ' si la operacion es normal 
        ' Bloque que manda cabecera y retorna al remito
        If blnCabecera = True Then
            ' After a header, a numeric reply is taken as the remote id. It is kept in
            ' conteoRemoto, sent as idConteo, and put in id_remito of each detail line. After a
            ' detail batch, a numeric reply is treated as an error instead.
            If IsNumeric(Trim(Salida)) Then
                conteoRemoto = Trim(Salida)
                blnCabecera = False
                blnDetalle = True
                mandarDetalle(conteoRemoto)

                ' Bloque que Manda detalle y retorna un mensaje de confirmacion
                ' Solo en caso de no tener mas detalles a enviar...
            Else
                MsgBox("Ocurrieron Errores en el Servidor. - Proceso Terminados. " + Trim(Salida))

                ' Closing this form ends Application.Run in Main, so a server error exits the
                ' application.
                Me.Close()

            End If

        Else
            If Not IsNumeric(Trim(Salida)) Then
                ' A full batch (indiceDetalle a multiple of 10) may have more lines after it, so
                ' another batch is asked for. A short batch means the lines are done. With exactly
                ' 20 lines, the third call finds no rows and reaches nuevoConteo through contador
                ' = 0.
                If indiceDetalle Mod 10 = 0 Then
                    mandarDetalle(conteoRemoto)
                Else


                    ' limpia los detalles del conteo actual
                    ' como para que no se mande nuevamente.
                    ' en muchos casos no hay ni que limpiar los
                    ' detalles del conteo innecesario porque 
                    ' el listado de hacer los detalles siempre
                    ' filtra por conteos cuya cabecera tenga
                    ' un valor de identificador de entrada o salida 
                    ' seteado (primer campo del insert del registro)

                    ' limpia los conteos del dispositivo
                    nuevoConteo()

                End If
            Else
                MsgBox("Ocurrieron Errores en el Servidor. - Proceso Terminado. " + Trim(Salida))
                Me.Close()

            End If

        End If


    End Sub
    ' retorna una sola cabecera serializada (por conteo o remito)
    Private Sub PrepararCabecera(ByRef cadCabRec As String, ByVal datos As String)
        Dim cadCab As String
        Dim cadRec As String
        Dim arrCad() As String
        ' datos joins its fields with ";;" but is split on the single char ';', so the empty slot
        ' between the two semicolons becomes its own element and the real fields sit at even
        ' indexes. Example: "fecha;;usu;;dest;;orig;;sect;;prov;;area" gives arrCad(0)=fecha,
        ' (2)=id_usuario1, (4)=id_destino, (6)=id_origen, (8)=id_sector, (10)=id_proveedor,
        ' (12)=id_area, with every odd index empty.
        arrCad = datos.Split(";")
        Select Case funciones.TIPOTRANS

            Case 1
                cadCab = "I,,id_remito,,0,,fecha,," & _
                    CStr(DateTime.Parse(arrCad(0)).Year) & _
                                    "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                                    CStr(DateTime.Parse(arrCad(0)).Day) + ",,id_usuario,," + _
                                    arrCad(2) + ",,id_area_destino_previsto,," + _
                                    arrCad(4) + ",,obse,,Sector:" + _
                                    arrCad(8) + ",,id_sujeto,," + _
                                    arrCad(10)

                ' ahora monto lo de cabRec
                cadRec = "I,,id_remito,,0,,id_recepcion,,1,,fecha,," _
                                               + CStr(DateTime.Parse(arrCad(0)).Year) & _
                                       "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                                       CStr(DateTime.Parse(arrCad(0)).Day) + ",,id_usuario_recibio,," _
                                               + arrCad(2) + ",,id_area_destino,," + _
                                               arrCad(4)

            Case 2

                cadCab = "I,,id_remito,,0,,fecha,," & _
                    CStr(DateTime.Parse(arrCad(0)).Year) & _
                                    "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                                    CStr(DateTime.Parse(arrCad(0)).Day) + _
                                    ",,id_usuario,," + _
                                    arrCad(2) + ",,id_area_origen,," + _
                                    arrCad(6) + _
                                    ",,obse,,Sector:" + _
                                    arrCad(8) + ",,id_sujeto,," + _
                                    arrCad(10)


                ' ahora monto lo de cabRec
                cadRec = "I,,id_remito,,0,,id_recepcion,,1,,fecha,," _
                                               + CStr(DateTime.Parse(arrCad(0)).Year) & _
                                       "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                                       CStr(DateTime.Parse(arrCad(0)).Day) + _
                                       ",,id_usuario_recibio,," + arrCad(2) + _
                                       ",,id_salida,,SALIDA"

            Case 3

                cadCab = "I,,id_remito,,0,,fecha,," & _
                    CStr(DateTime.Parse(arrCad(0)).Year) & _
                    "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                    CStr(DateTime.Parse(arrCad(0)).Day) + _
                    ",,id_usuario,," + _
                    arrCad(2) + _
                    ",,id_area_origen,," + _
                    arrCad(6) + _
                    ",,id_area_destino_previsto,," + _
                    arrCad(4) + _
                    ",,obse,,Sector:" + _
                    arrCad(8) + ",,id_sujeto,," + _
                    arrCad(10)

                ' ahora monto lo de cabRec
                cadRec = "I,,id_remito,,0,,id_recepcion,,1,,fecha,," _
                                               + CStr(DateTime.Parse(arrCad(0)).Year) & _
                                       "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                                       CStr(DateTime.Parse(arrCad(0)).Day) + _
                                       ",,id_usuario_recibio,," + arrCad(2) + _
                                        ",,id_area_destino,," + arrCad(4)
            Case 4

                cadCab = "1," + arrCad(12) + "|2,"

                cadCab += arrCad(8) + "|3,"
                cadCab += CStr(DateTime.Parse(arrCad(0)).Year) & "-"

                cadCab += CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                                CStr(DateTime.Parse(arrCad(0)).Day)

                cadCab += "|4,P|5," + arrCad(2)

                cadRec = "I,,id_remito,,0,,id_recepcion,,1,,fecha,,"
                cadRec += FormatDateTime(Now, DateFormat.ShortDate) + _
                             ",,id_usuario_recibio,," + arrCad(2) + _
                             ",,id_salida,,.$idsalvta.,,id_sujeto,,"

            Case 5
                ' si es entrada 
                If arrCad(4) <> 0 And arrCad(6) = 0 Then
                    cadCab = "I,,id_remito,,0,,fecha,," & _
                        CStr(DateTime.Parse(arrCad(0)).Year) & _
                        "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                        CStr(DateTime.Parse(arrCad(0)).Day) + ",,id_usuario,," + _
                        arrCad(2) + ",,id_area_destino_previsto,," + _
                        arrCad(4) + ",,obse,,Sector:" + _
                        arrCad(8) + ",,id_sujeto,," + _
                        arrCad(10)

                    ' ahora monto lo de cabRec
                    cadRec = "I,,id_remito,,0,,id_recepcion,,1,,fecha,," _
                                                   + CStr(DateTime.Parse(arrCad(0)).Year) & _
                                           "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                                           CStr(DateTime.Parse(arrCad(0)).Day) + ",,id_usuario_recibio,," _
                                                   + arrCad(2) + ",,id_area_destino,," + _
                                                   arrCad(4)

                End If

                ' si es salida 
                If arrCad(4) = 0 And arrCad(6) <> 0 Then
                    cadCab = "I,,id_remito,,0,,fecha,,"
                    cadCab += CStr(DateTime.Parse(arrCad(0)).Year) & _
                    "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                    CStr(DateTime.Parse(arrCad(0)).Day) + ",,id_usuario,," + _
                    arrCad(2) + ",,id_area_origen,," + arrCad(6) + _
                    ",,obse,,Sector:" + arrCad(8)


                    ' ahora monto lo de cabRec
                    cadRec = "I,,id_remito,,0,,id_recepcion,,1,,fecha,," _
                                                   + CStr(DateTime.Parse(arrCad(0)).Year) & _
                                           "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                                           CStr(DateTime.Parse(arrCad(0)).Day) + ",,id_usuario_recibio,," + arrCad(2) + _
                                    ",,id_salida,,SALIDA"

                End If

                ' si es interno
                If arrCad(4) <> 0 And arrCad(6) <> 0 Then
                    cadCab = "I,,id_remito,,0,,fecha,," & _
                        CStr(DateTime.Parse(arrCad(0)).Year) & _
                        "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                        CStr(DateTime.Parse(arrCad(0)).Day) + ",,id_usuario,," + _
                        arrCad(2) + ",,id_area_origen,," + arrCad(6) + _
                        ",,id_area_destino_previsto,," + arrCad(4) + _
                        ",,obse,,Sector:" + arrCad(8)

                    ' ahora monto lo de cabRec
                    cadRec = "I,,id_remito,,0,,id_recepcion,,1,,fecha,," _
                                                   + CStr(DateTime.Parse(arrCad(0)).Year) & _
                                           "-" + CStr(DateTime.Parse(arrCad(0)).Month) + "-" + _
                                           CStr(DateTime.Parse(arrCad(0)).Day) + ",,id_usuario_recibio,," _
                                                   + arrCad(2) + ",,id_area_destino,," + _
                                                   arrCad(4)

                End If

        End Select

        ' cadCabRec is ByRef and appended to, not replaced, so the caller must clear it between
        ' headers, as ExportarRemito does after each send. The result is the header, then ";;",
        ' then the reception record.
        cadCabRec = cadCabRec + cadCab + ";;" + cadRec
    End Sub

    Private Sub PrepararDetalle(ByVal id_conteo As Integer, ByRef cadDet As String)

        Dim cadCrit As String
        Dim cadDetCrit As String
        Dim cadLinea As String
        Dim art

        Try
            Dim strSQL As String
            strSQL = "select * from " + TBLCONTEOSDETALLE + " where id_conteo = " + CStr(id_conteo) + " order by id_det "
            Dim comando1 As New SqlCeCommand(strSQL, connection)
            Dim dr As SqlCeDataReader
            dr = comando1.ExecuteReader()


            While dr.Read
                If Not dr.IsDBNull(0) Then
                    art = dr("id_articulo")
                    If art = 0 Then
                        ' Lines with no article id are sent with the barcode negated in
                        ' id_articulo. For example, cod_barras 7790 is sent as -7790.
                        art = dr("cod_barras") * -1
                    End If
                    cadLinea = "I,,id_remito,,0,,id_det,," & _
                    dr("id_det") & _
                                        ",,id_articulo,," & _
                                        art & ",,cant,," & _
                                        dr("cant")
                    cadCrit = "id_remito,,0,,id_det,," & _
                    dr("id_det")

                    ' cadDet also accumulates into the caller's string. ExportarRemito resets it
                    ' after each header, so one header's lines never join the next one's.
                    If cadDet <> "" Then
                        cadDet = cadDet + ";;" + cadLinea
                    Else
                        cadDet = cadLinea
                    End If

                    If cadDetCrit <> "" Then
                        cadDetCrit = cadDetCrit + ";;" + cadCrit
                    Else
                        cadDetCrit = cadCrit
                    End If
                End If


            End While
            cadDet = cadDet & "::" & cadDetCrit
            dr.Close()


        Catch ex As Exception
            MensajeErrorSql(3, ex)
            connection.Close()
        End Try


    End Sub
    ' Manda de la base de datos de tablets al pc los registros
    ' retorna el exito del proceso.
    Private Sub ExportarRemito()
        ' OBTENGO LOS CONTEOS CON ESTADOS FINALIZADOS Y LOS EXPORTO DE EL DETALLE AFECTAN ARTICULOS O NO SEGUN SE HAYA SELECCIONADO OP
        Dim cadDatos As String
        Dim cadCabRec As String
        Dim cadDet As String
        Dim resultado As String
        Dim detalles() As String
        Dim strSql As String
        Dim fallidos As Integer = 0
        Dim comando As SqlCeCommand
        Dim detalleError As String
        Select Case funciones.TIPOTRANS
            Case 1
                strSql = "SELECT * FROM " + TBLCONTEOSCABECERA + " WHERE id_destino <> 0 AND id_origen = 0"
            Case 2
                strSql = "SELECT * FROM " + TBLCONTEOSCABECERA + " WHERE id_origen <> 0 AND id_destino = 0"
            Case 3
                strSql = "SELECT * FROM " + TBLCONTEOSCABECERA + " WHERE id_destino <> 0 AND id_origen <> 0"
            Case 4
                strSql = "SELECT * FROM " + TBLCONTEOSCABECERA + " WHERE id_area <> 0"
            Case 5
                strSql = "SELECT * FROM " + TBLCONTEOSCABECERA
        End Select
        comando = New SqlCeCommand(strSql, connection)
        Dim dr As SqlCeDataReader
        dr = comando.ExecuteReader()
        While dr.Read
            If Not dr.IsDBNull(0) Then
                ' Levantar cabecera del conteo y su detalle
                cadDatos = Format(dr("fecha"), "yyyy-MM-dd HH:mm:ss") + ";;" & dr("id_usuario1") & ";;" _
                            & dr("id_destino") & ";;" & dr("id_origen") & ";;" & dr("id_sector") _
                            & ";;" & dr("id_proveedor") & ";;" & dr("id_area")

                ' levantar cabecera del conteo
                PrepararCabecera(cadCabRec, cadDatos)
                ' levantar el detalle del conteo
                PrepararDetalle(CInt(dr("id_conteo")), cadDet)

                ' "::" between the detail lines and the criteria splits on ':' into three parts,
                ' the middle one empty: index 0 holds the lines and index 2 the criteria. A ':'
                ' inside any value would shift these indexes.
                Dim detalleCabDetCrit() As String = cadDet.Split(":")
                ' Without "::" PrepararDetalle failed and closed the connection, so this slip
                ' counts as failed and the export stops here.
                If UBound(detalleCabDetCrit) < 2 Then
                    fallidos = fallidos + 1
                    Exit While
                End If
                Conectar(URLBASE + cad + _
                                    "&cadCabRec=" + _
                                    cadCabRec + "&cadDet=" & detalleCabDetCrit(0) & "&cadDetCrit=" & detalleCabDetCrit(2), _
                                    resultado)


                ' Si la conexion con el servidor ha sido exitosa leo el stream con las respuesta de la misma.
                If isConnected Then
                    detalles = resultado.Split(";")
                    ' A first ';' field of "1" means success, and only then is the note deleted
                    ' locally. Failed notes stay on the device and are sent again on the next
                    ' export. If isConnected is False, the note is neither counted as failed nor
                    ' deleted.
                    If detalles(0) <> "1" Then
                        MsgBox("Ha ocurrido un error con la exportacion. El remito (id_conteo = " & dr("id_conteo") & ") ha fallado")
                        fallidos = fallidos + 1
                        detalleError = detalleError + detalles(0) + vbCrLf

                    Else
                        ' el remito fue exportado, se borra el conteo del dispositivo
                        conteoLocal = CInt(dr("id_conteo"))
                        eliminarConteo()
                    End If

                End If

                cadCabRec = ""
                cadDet = ""

            End If

        End While
        dr.Close()

        ' Proceso que procesa el exito o no de exportar todos los remitos del dispositivo
        If fallidos < 1 Then
            If isConnected Then
                MsgBox("La exportacion se completo con Exito!")

                lblProgreso.Text = "La fecha del sistema es: " + System.DateTime.Today.Day.ToString + "/" + _
                    System.DateTime.Today.Month.ToString + "/" + _
                    System.DateTime.Today.Year.ToString
            Else
                lblProgreso.Text = "La fecha del sistema es: " + System.DateTime.Today.Day.ToString + "/" + _
                    System.DateTime.Today.Month.ToString + "/" + _
                    System.DateTime.Today.Year.ToString
            End If
        Else

            MsgBox(CStr(fallidos) + " Remitos han fallado")
            MsgBox("Listado Errores: " + vbCrLf + detalleError)
        End If

    End Sub


    ' Borrar cabecera y detalle de los conteos una vez exportados
    Private Sub eliminarConteo()

        Try
            ' The header goes first, then its lines. Both are matched by conteoLocal, which the
            ' caller sets.
            Dim strSQL As String = "delete from " + TBLCONTEOSCABECERA + " where id_conteo = " + CStr(conteoLocal)
            Dim comandoCab As New SqlCeCommand(strSQL, connection)
            comandoCab.ExecuteNonQuery()
            strSQL = "delete from " + TBLCONTEOSDETALLE + " where id_conteo = " + CStr(conteoLocal)
            Dim comandoDet As New SqlCeCommand(strSQL, connection)
            comandoDet.ExecuteNonQuery()
        Catch ex As SqlCeException
            System.Windows.Forms.MessageBox.Show("Se produjo un error al eliminar los conteos del dispositivo." + ex.Message)
            connection.Close()
        End Try

    End Sub

#Region "Procesos"



    ' PARA TRAER LAS AREAS
    Private Sub LlenarTablaAreas(ByRef strData As String)
        ' Llamada en cada proceso del dataset, deben ser menos
        ' de 10 y completar una tabla de cada vez ya que los datos
        ' Vienen formateados ordenadamente

        Dim arr() As String
        Dim i As Integer
        Dim strSQL As String
        Dim campos() As String

        Dim blnOK As Boolean

        arr = strData.Split("|")

        blnOK = True

        ' The connection must be closed on entry, because it is opened here for each chunk and
        ' closed at the end. Open on a connection that is already open throws.
        connection.Open()

        pb.Maximum = UBound(arr) + 1

        ' The final '|' leaves an empty last element. "1,A|2,B|" splits into 3 elements with
        ' UBound 2, and i runs from 0 to 1.
        For i = LBound(arr) To (UBound(arr) - 1)
            Dim cadena As String
            cadena = arr.GetValue(i)

            ' OjO, no contempla tilde de descripcion
            campos = cadena.Split(",")

            If IsNumeric(campos(0)) Then

                strSQL = "INSERT INTO " + TBLAREAS + " VALUES (@id, @nombre)"
                Try
                    Dim command As New SqlCeCommand(strSQL, connection)
                    command.Parameters.AddWithValue("@id", CLng(campos(0)))
                    command.Parameters.AddWithValue("@nombre", campos(1))
                    command.ExecuteNonQuery()
                Catch ex As SqlCeException
                    blnOK = False
                    MsgBox("Ocurrio un error al insertar registro. Detalle: " + ex.Message)
                    BloquearControles(False)
                End Try
                progreso += 1
                lblProgreso.Text = "Areas: " & progreso
                lblProgreso.Refresh()
                BloquearControles(True)
            End If
        Next i

        connection.Close()

        BloquearControles(False)
    End Sub

    ' FIN PARA TRAER LAS AREAS

    Function LlenarTablaArticulos(ByRef strData As String) As Integer
        Dim arr() As String
        Dim i As Integer
        Dim strSQL As String
        Dim campos() As String
        Dim nombre As Object
        Dim codbarra As Object
        Dim clave As Object
        Dim comando As SqlCeCommand

        arr = strData.Split("|")


        ' Same rule as the areas: the connection is opened and closed once per chunk.
        connection.Open()
        pb.Value = 0
        pb.Maximum = UBound(arr) + 1
        i = LBound(arr)

        ' This stops before the empty element after the final '|'. The returned i is the number of
        ' records handled in this chunk.
        While i <= UBound(arr) - 1
            Dim cadena As String
            cadena = arr.GetValue(i)
            ' OjO, no contempla tilde de descripcion
            campos = cadena.Split(",")

            ' An empty name, barcode or key is stored as NULL. Every record needs at least four
            ' comma fields (id, name, barcode, key), and a comma inside the name shifts the rest.
            If Trim(campos(1)) = "" Or campos(1).Length < 1 Then
                nombre = DBNull.Value
            Else
                nombre = campos(1)
            End If
            If Trim(campos(2)) = "" Then
                codbarra = DBNull.Value
            Else
                codbarra = campos(2)
            End If
            If Trim(campos(3)) = "" Then
                clave = DBNull.Value
            Else
                clave = campos(3)
            End If
            Try

                strSQL = "INSERT INTO " + TBLARTICULOS + " VALUES (@id, @nombre, @codbarra, @clave)"
                comando = New SqlCeCommand(strSQL, connection)
                comando.Parameters.AddWithValue("@id", CLng(campos(0)))
                comando.Parameters.AddWithValue("@nombre", nombre)
                comando.Parameters.AddWithValue("@codbarra", codbarra)
                comando.Parameters.AddWithValue("@clave", clave)
                comando.ExecuteNonQuery()
                progreso += 1
                pb.Value += 1
                lblProgreso.Text = "Arts: " & progreso
                lblProgreso.Refresh()
                comando.Dispose()
                funciones.BloquearControles(True)
            Catch ex As SqlCeException
                System.Windows.Forms.MessageBox.Show("Problemas al importar articulos." + ex.Message)
                connection.Close()
                funciones.BloquearControles(False)
                ' The connection is closed, so the rest of this chunk is not inserted.
                Exit While


            End Try
            i += 1
        End While
        connection.Close()
        Return i
    End Function

    ' FIN PARTE PARA TRAER ARTICULOS

    ' PARA TRAER LOS PROVEEDORES
    Private Sub LlenarTablaProveedores(ByRef strData As String)
        ' Llamada en cada proceso del dataset, deben ser menos
        ' de 10 y completar una tabla de cada vez ya que los datos
        ' Vienen formateados ordenadamente

        Dim arr() As String
        Dim i As Integer
        Dim strSQL As String
        Dim campos() As String

        arr = strData.Split("|")

        strData = ""
        ' Same rule: the connection is opened and closed once per chunk.
        connection.Open()

        pb.Maximum = UBound(arr) + 1

        For i = LBound(arr) To (UBound(arr) - 1)
            Dim cadena As String
            cadena = arr.GetValue(i)
            ' OjO, no contempla tilde de descripcion
            campos = cadena.Split(",")
            If IsNumeric(campos(0)) Then
                Try
                    strSQL = "INSERT INTO " + TBLREMITOSPROV + " VALUES (@id, @nombre)"
                    Dim comando As New SqlCeCommand(strSQL, connection)
                    comando.Parameters.AddWithValue("@id", CLng(campos(0)))
                    comando.Parameters.AddWithValue("@nombre", campos(1))

                    comando.ExecuteNonQuery()
                    progreso += 1
                    lblProgreso.Text = "Proveedores: " & progreso
                    funciones.BloquearControles(True)

                    lblProgreso.Refresh()
                Catch ex As SqlCeException
                    System.Windows.Forms.MessageBox.Show("Problemas al importar proveedores." + ex.Message)
                    connection.Close()
                    funciones.BloquearControles(False)
                    Exit For
                End Try

            End If
        Next i

        connection.Close()
        GC.Collect()


    End Sub

    ' FIN PARA TRAER LOS PROVEEDORES





    ' Divide las tareas a realizar de cargar articulos por N y verifica con que base
    ' de datos se trabaja para cargar el XML desde la URL adecuada
    Private Sub buscaArticulos(ByVal ultimo As Long)

        Dim uri As String

        pb.Visible = True

        ' A nonzero offset keeps the existing rows, so a resume appends. Only a start from 0
        ' empties TBLARTICULOS, in ImportarDatos once the server answers.

        ' progreso starts at the offset, so the "Arts:" label counts all stored rows, not just
        ' this run's.
        progreso = ultimo

        ' One request per call. For example, ultimo 5000 gives "?progreso=5000&ventana=2500".
        uri = URLARTICULO + "?progreso=" & progreso & "&ventana=" & VENTANA

        lblProgreso.Text = "Espere mientras se buscan los datos..."
        lblProgreso.Refresh()

        ImportarDatos(uri, "ARTICULOS")


        If isConnected And Not IMPFLG Then

            MsgBox("Importacion de Articulos terminada.")
            lblProgreso.Text = "La fecha del sistema es: " + _
                System.DateTime.Today.Day.ToString + "/" + _
                System.DateTime.Today.Month.ToString + "/" + _
                System.DateTime.Today.Year.ToString
            BloquearControles(False)
        ElseIf Not IMPFLG Then
            lblProgreso.Text = "La fecha del sistema es: " + _
                    System.DateTime.Today.Day.ToString + "/" + _
                    System.DateTime.Today.Month.ToString + "/" + _
                    System.DateTime.Today.Year.ToString
            BloquearControles(False)
        End If
        pb.Visible = False
        pb.Value = 0
        lblProgreso.Text = ""
        lblProgreso.Refresh()
    End Sub

    ' inicializador de variables constantes
    Private Sub inicializar()
        ' cargar el archivo con la url de la base de datos en el servidor y ponerlo en la variables
        ' global HOST.
        Dim arrVar As ArrayList
        Dim strIpServer As String
        CargarXML(arrVar, "ipServer")
        strIpServer = CStr(arrVar(0))

        HOST = strIpServer
        InicializarVarConst("CONTEO")
        ' Every import page sits under "mobile/" of URLBASE.
        URLBASE = URLBASE & "mobile/"
        URLAREA = URLBASE + "aPocketArea.php"
        URLARTICULO = URLBASE + "aPocketArticulo.php"
        URLPROV = URLBASE + "aProveedores.php"
    End Sub
    ' quita todos los conteos
    ' tanto con identificador de conteo pc seteado como
    ' sin el mismo, indicando en cada registro no exportado del
    ' conteo, que no pertenece a ningun 'listado de conteos mobile exportado
    ' previamente'
    Private Sub nuevoConteo()
        ' limpia los conteos del dispositivo
        eliminarConteo()
        ' conteoRemoto is reset so the next header does not reuse the previous server id.
        conteoRemoto = 0
        mandarCabecera()
    End Sub

    Private Sub txtServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

#End Region

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click

    End Sub

    Private Sub MenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        ' levanta el archivo de configuracion y setea la variable de HOST
        ' Bloque carga desde archivo la ruta del servidor al cual apuntar
        Dim cargadorXML As New Xml.XmlDocument
        Dim nodos As XmlNodeList
        Dim nodo As XmlNode
        Dim strServerIP As String


        cargadorXML.Load("conteo.xml")

        nodos = cargadorXML.SelectNodes("/general/ipServer")

        For Each nodo In nodos
            strServerIP = nodo.ChildNodes.Item(0).InnerText
        Next

        funciones.HOST = strServerIP

        ' Opens the same entry capture as PictureBox2.
        funciones.InicializarVarConst("ENTRADA")

        Dim frmCrit As New ContarCriterios()

        frmCrit.Show()
    End Sub

    Private Sub MenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        ' levanta el archivo de configuracion y setea la variable de HOST
        ' Bloque carga desde archivo la ruta del servidor al cual apuntar
        Dim cargadorXML As New Xml.XmlDocument
        Dim nodos As XmlNodeList
        Dim nodo As XmlNode
        Dim strServerIP As String


        cargadorXML.Load("conteo.xml")

        nodos = cargadorXML.SelectNodes("/general/ipServer")

        For Each nodo In nodos
            strServerIP = nodo.ChildNodes.Item(0).InnerText
        Next

        funciones.HOST = strServerIP
        funciones.InicializarVarConst("CONTEO")
        Dim frmCrit As New ContarCriterios()

        frmCrit.Show()
    End Sub

    Private Sub MenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem13.Click
        ' levanta el archivo de configuracion y setea la variable de HOST
        ' Bloque carga desde archivo la ruta del servidor al cual apuntar
        Dim cargadorXML As New Xml.XmlDocument
        Dim nodos As XmlNodeList
        Dim nodo As XmlNode
        Dim strServerIP As String


        cargadorXML.Load("conteo.xml")

        nodos = cargadorXML.SelectNodes("/general/ipServer")

        For Each nodo In nodos
            strServerIP = nodo.ChildNodes.Item(0).InnerText
        Next

        funciones.HOST = strServerIP
        ' Opens the same internal capture as PictureBox4.
        funciones.InicializarVarConst("INTERNO")
        Dim frmCrit As New ContarCriterios()

        frmCrit.Show()
    End Sub

    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        ' levanta el archivo de configuracion y setea la variable de HOST
        ' Bloque carga desde archivo la ruta del servidor al cual apuntar
        Dim cargadorXML As New Xml.XmlDocument
        Dim nodos As XmlNodeList
        Dim nodo As XmlNode
        Dim strServerIP As String


        cargadorXML.Load("conteo.xml")

        nodos = cargadorXML.SelectNodes("/general/ipServer")

        For Each nodo In nodos
            strServerIP = nodo.ChildNodes.Item(0).InnerText
        Next

        funciones.HOST = strServerIP
        ' Opens the same exit capture as PictureBox3.
        funciones.InicializarVarConst("SALIDA")
        Dim frmCrit As New ContarCriterios()

        frmCrit.Show()
    End Sub

    Private Sub MenuItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem16.Click
        conteoRemoto = 0

        Dim arrServer As ArrayList
        CargarXML(arrServer, "ipServer")
        HOST = CStr(arrServer(0))



        funciones.InicializarVarConst("ENTRADA")

        funciones.URLBASE = funciones.URLBASE + "mobile/dePocket.php"

        cad = "?" + "idUsu=" + "usuariomovil" + "&password=" + "PASSWORD_PLACEHOLDER" + _
            "&fsep=" + FSEP + "&csep=" + CSEP

        connection.Open()
        lblProgreso.Text = "Espere mientras se exportan los Remitos."
        lblProgreso.Refresh()

        ExportarRemito()

        connection.Close()
    End Sub

    Private Sub MenuItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem17.Click
        conteoRemoto = 0

        Dim arrServer As ArrayList
        CargarXML(arrServer, "ipServer")
        HOST = CStr(arrServer(0))


        funciones.InicializarVarConst("SALIDA")

        funciones.URLBASE = funciones.URLBASE + "mobile/dePocket.php"

        cad = "?" + "idUsu=" + "usuariomovil" + "&password=" + "PASSWORD_PLACEHOLDER" + _
            "&fsep=" + FSEP + "&csep=" + CSEP

        connection.Open()
        lblProgreso.Text = "Espere mientras se exportan los Remitos."
        lblProgreso.Refresh()

        ExportarRemito()

        connection.Close()
    End Sub

    Private Sub MenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem18.Click
        conteoRemoto = 0

        Dim arrServer As ArrayList
        CargarXML(arrServer, "ipServer")
        HOST = CStr(arrServer(0))


        funciones.InicializarVarConst("INTERNO")

        funciones.URLBASE = funciones.URLBASE + "mobile/dePocket.php"

        cad = "?" + "idUsu=" + "usuariomovil" + "&password=" + "PASSWORD_PLACEHOLDER" + _
            "&fsep=" + FSEP + "&csep=" + CSEP

        connection.Open()
        lblProgreso.Text = "Espere mientras se exportan los Remitos."
        lblProgreso.Refresh()

        ExportarRemito()

        connection.Close()
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        ' levanta el archivo de configuracion y setea la variable de HOST
        ' Bloque carga desde archivo la ruta del servidor al cual apuntar
        Dim cargadorXML As New Xml.XmlDocument
        Dim nodos As XmlNodeList
        Dim nodo As XmlNode
        Dim strServerIP As String


        cargadorXML.Load("conteo.xml")

        nodos = cargadorXML.SelectNodes("/general/ipServer")

        For Each nodo In nodos
            strServerIP = nodo.ChildNodes.Item(0).InnerText
        Next

        funciones.HOST = strServerIP
        funciones.InicializarVarConst("ENTRADA")

        Dim frmCrit As New ContarCriterios()

        frmCrit.Show()
    End Sub

    Private Sub PictureBox3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox3.Click
        ' levanta el archivo de configuracion y setea la variable de HOST
        ' Bloque carga desde archivo la ruta del servidor al cual apuntar
        Dim cargadorXML As New Xml.XmlDocument
        Dim nodos As XmlNodeList
        Dim nodo As XmlNode
        Dim strServerIP As String


        cargadorXML.Load("conteo.xml")

        nodos = cargadorXML.SelectNodes("/general/ipServer")

        For Each nodo In nodos
            strServerIP = nodo.ChildNodes.Item(0).InnerText
        Next

        funciones.HOST = strServerIP
        funciones.InicializarVarConst("SALIDA")
        Dim frmCrit As New ContarCriterios()

        frmCrit.Show()
    End Sub

    Private Sub PictureBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox4.Click
        ' levanta el archivo de configuracion y setea la variable de HOST
        ' Bloque carga desde archivo la ruta del servidor al cual apuntar
        Dim cargadorXML As New Xml.XmlDocument
        Dim nodos As XmlNodeList
        Dim nodo As XmlNode
        Dim strServerIP As String


        cargadorXML.Load("conteo.xml")

        nodos = cargadorXML.SelectNodes("/general/ipServer")

        For Each nodo In nodos
            strServerIP = nodo.ChildNodes.Item(0).InnerText
        Next

        funciones.HOST = strServerIP
        funciones.InicializarVarConst("INTERNO")
        Dim frmCrit As New ContarCriterios()

        frmCrit.Show()
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub PictureBox5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox5.Click

        conteoRemoto = 0

        Dim arrServer As ArrayList
        CargarXML(arrServer, "ipServer")
        HOST = CStr(arrServer(0))


        ' Exports every kind of note in one pass.
        funciones.InicializarVarConst("TODOS")

        funciones.URLBASE = funciones.URLBASE + "mobile/dePocket.php"

        cad = "?" + "idUsu=" + "usuariomovil" + "&password=" + "PASSWORD_PLACEHOLDER" + _
            "&fsep=" + FSEP + "&csep=" + CSEP

        connection.Open()
        lblProgreso.Text = "Espere mientras se exportan los Remitos."
        lblProgreso.Refresh()

        ExportarRemito()

        connection.Close()
    End Sub


    Private Sub PictureBox6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox6.Click

        ' Runs the full article import, emptying the table first.
        mnArticulo_Click(sender, e)

    End Sub

    Private Sub Menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Up Then


        End If
        If e.KeyCode = Keys.Down Then

        End If
        If e.KeyCode = Keys.Left Then

        End If
        If e.KeyCode = Keys.Right Then

        End If
        If e.KeyCode = Keys.Enter Then

        End If

    End Sub

    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        ' cargar variable de host
        inicializar()
        ' progreso restarts at 0 so the "Proveedores:" label counts only this run.
        progreso = 0
        pb.Visible = True


        lblProgreso.Text = "Espere mientras se buscan los datos..."
        lblProgreso.Refresh()
        ' ImportarDatos picks the file path and the small buffer by TIPOTRANS = 6, not by the
        ' "PROV" argument. This must therefore be set before the call.
        TIPOTRANS = 6
        ImportarDatos(URLPROV, "PROV")

        If isConnected Then
            MsgBox("Importacion de Proveedores terminada.")
            lblProgreso.Text = "La fecha del sistema es: " + _
                                System.DateTime.Today.Day.ToString + "/" + _
                                System.DateTime.Today.Month.ToString + "/" + _
                                System.DateTime.Today.Year.ToString
            BloquearControles(False)
        Else
            lblProgreso.Text = "La fecha del sistema es: " + _
                    System.DateTime.Today.Day.ToString + "/" + _
                    System.DateTime.Today.Month.ToString + "/" + _
                    System.DateTime.Today.Year.ToString
            BloquearControles(False)
        End If
        pb.Visible = False
        pb.Value = 0

    End Sub
End Class
