' Sets up the app's global state and gives it helpers for a SQL Server CE database and for HTTP
' requests. InicializarVarConst must run first: it maps a transaction name to TIPOTRANS and fills
' DB, connstring, URLBASE and the table names that verificarExistBD, CrearBD, CrearTablas and
' onTareaListView rely on. The shared connection field is used by table creation, VaciarTabla and
' onTareaListView. Conectar and connToHost both read proxy settings from conteo.xml through
' CargarXML before sending a request.
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml


Module funciones
#Region "variables y constantes"
    Public IMPFLG As Boolean = False
    ''' <summary>
    ''' Written by Conectar after each request, True on a response and False on a WebException, so
    ''' it reflects only the most recent call.
    ''' </summary>
    Public isConnected As Boolean = True 'flg de host
    ''' <summary>
    ''' Its connection string is set only in InicializarVarConst, so it cannot be opened before that
    ''' call.
    ''' </summary>
    Public connection As SqlCeConnection = New SqlCeConnection
    Public connstring As String
    Public DB As String
    Public idArticulo As String = ""
    ''' <summary>
    ''' Holds 1 to 6 from InicializarVarConst, but onTareaListView has a query only for 1 to 4.
    ''' </summary>
    Public TIPOTRANS As Integer
    Public URLBASE As String
    Public HOST As String

    Public TBLAREAS As String
    Public TBLARTICULOS As String
    Public TBLCONTEOSCABECERA As String
    Public TBLCONTEOSDETALLE As String
    Public TBLREMITOSPROV As String

#End Region

#Region "inicializar BD"
    ''' <summary>
    ''' An unrecognized name leaves TIPOTRANS at its previous value, which is 0 before any call.
    ''' HOST must be assigned before this call because URLBASE is built from it here.
    ''' </summary>
    Public Sub InicializarVarConst(ByVal trans As String)
        Select Case trans
            Case "ENTRADA"
                TIPOTRANS = 1
            Case "SALIDA"
                TIPOTRANS = 2
            Case "INTERNO"
                TIPOTRANS = 3
            Case "CONTEO"
                TIPOTRANS = 4
            Case "TODOS"
                TIPOTRANS = 5
            Case "PROV"
                TIPOTRANS = 6
        End Select
        ' SQL.AbrirConn builds its own connection string from this same DB value, so both classes
        ' open the same file.
        DB = "\regente.sdf"
        URLBASE = "http://" + HOST + "/regente/_plugins/"
        TBLAREAS = "areas"
        TBLARTICULOS = "articulos"
        TBLCONTEOSCABECERA = "conteos_cabecera"
        TBLCONTEOSDETALLE = "conteos_detalle"
        TBLREMITOSPROV = "proveedores"

        connstring = "Data Source=" + DB
        connection.ConnectionString = connstring

    End Sub

    ''' <summary>
    ''' Creation happens only when the file is missing; a file that already exists is not checked
    ''' for its tables.
    ''' </summary>
    Public Sub verificarExistBD()
        If Not File.Exists(DB) Then
            CrearBD()
            CrearTablas()
        End If
    End Sub

    Public Sub CrearBD()
        ' CreateDatabase raises an error if the file already exists, which is why it is reached
        ' only through the File.Exists check.
        Dim motor As SqlCeEngine = New SqlCeEngine(connstring)
        motor.CreateDatabase()
        motor.Dispose()
    End Sub

    ''' <summary>
    ''' The statements run one by one without a transaction, so if one fails, the tables and indexes
    ''' already created stay in the file and the rest are skipped.
    ''' </summary>
    Public Sub CrearTablas()
        Try
            connection.Open()
            Dim sql As String = "create table " + TBLARTICULOS + " (id_articulo int, articulo nvarchar(254), cod_barras nvarchar(20),cant nvarchar(10))"
            Dim cmd As SqlCeCommand = New SqlCeCommand(sql, connection)
            cmd.ExecuteNonQuery()
            sql = "create index i1 on " + TBLARTICULOS + " (id_articulo)"
            Dim cmd2 As SqlCeCommand = New SqlCeCommand(sql, connection)
            cmd2.ExecuteNonQuery()
            sql = "create index i2 on " + TBLARTICULOS + " (cod_barras)"
            Dim cmd3 As SqlCeCommand = New SqlCeCommand(sql, connection)
            cmd3.ExecuteNonQuery()

            sql = "create table " + TBLAREAS + " (id_area int, area nvarchar(60))"
            Dim cmd4 As SqlCeCommand = New SqlCeCommand(sql, connection)
            cmd4.ExecuteNonQuery()
            sql = "create index i3 on " + TBLAREAS + " (id_area)"
            Dim cmd5 As SqlCeCommand = New SqlCeCommand(sql, connection)
            cmd5.ExecuteNonQuery()

            ' In the filters of onTareaListView, an id_origen or id_destino of 0 marks a header
            ' with no origin or no destination.
            sql = "create table " + TBLCONTEOSCABECERA + " (id_conteo int,id_area int,id_sector int,fecha datetime,id_usuario1 nvarchar(12),id_origen int, id_destino int,id_proveedor int)"
            Dim cmd6 As SqlCeCommand = New SqlCeCommand(sql, connection)
            cmd6.ExecuteNonQuery()
            sql = "create index i4 on " + TBLCONTEOSCABECERA + " (id_conteo)"
            Dim cmd7 As SqlCeCommand = New SqlCeCommand(sql, connection)
            cmd7.ExecuteNonQuery()

            ' Detail rows point to their header through id_conteo, which is indexed for that
            ' lookup.
            sql = "create table " + TBLCONTEOSDETALLE + " (id_conteo int,id_det int,id_articulo int, cant int,cod_barras nvarchar(20))"
            Dim cmd8 As SqlCeCommand = New SqlCeCommand(sql, connection)
            cmd8.ExecuteNonQuery()
            sql = "create index i5 on " + TBLCONTEOSDETALLE + " (id_conteo)"
            Dim cmd9 As SqlCeCommand = New SqlCeCommand(sql, connection)
            cmd9.ExecuteNonQuery()

            sql = "create table " + TBLREMITOSPROV + " (id_proveedor int,proveedor nvarchar(128))"
            Dim provcmd As SqlCeCommand = New SqlCeCommand(sql, connection)
            provcmd.ExecuteNonQuery()
            sql = "create index index_id_proveedor on " + TBLREMITOSPROV + " (id_proveedor)"
            Dim prov2cmd As SqlCeCommand = New SqlCeCommand(sql, connection)
            prov2cmd.ExecuteNonQuery()

            connection.Close()
        Catch ex As SqlCeException
            MessageBox.Show("Problemas al crear la base de datos." & ex.Message)
            connection.Close()
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' The table name is concatenated into the SQL, so tbl must be one of the TBL table names.
    ''' Errors are passed to Menu.MensajeErrorSql with code 9.
    ''' </summary>
    Public Sub VaciarTabla(ByVal tbl As String)
        Dim sql As String = "delete from " + tbl
        Dim cmd As SqlCeCommand = New SqlCeCommand(sql, funciones.connection)
        Try
            cmd.Connection.Open()
            cmd.ExecuteNonQuery()
        Catch ex As SqlCeException
            Menu.MensajeErrorSql(9, ex)
        Finally
            cmd.Connection.Close()
        End Try
        cmd.Connection.Close()
    End Sub


    ''' <summary>
    ''' Only the first comma is replaced: "1,5" becomes "1.5", while "1,234,5" becomes "1.234,5".
    ''' The Mid statement writes the period into cadena in place.
    ''' </summary>
    Public Function comaApunto(ByVal cadena As String) As String
        If InStr(Trim(cadena), ",") > 0 Then Mid(cadena, InStr(cadena, ","), 1) = "."
        Return cadena
    End Function

#Region "funciones de conexion"
    ''' <summary>
    ''' Fills strData with the whole response body. If the request fails, strData is left untouched
    ''' and isConnected becomes False; a request that gets its response sets it back to True.
    ''' </summary>
    Public Sub Conectar(ByVal url As String, ByRef strData As String)

        ''Tratamiento para el problema de creacion de consultas consecutivas
        ServicePointManager.DefaultConnectionLimit = 24

        Dim responseStream As Stream
        Dim proxy As ArrayList
        Dim response As HttpWebResponse

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        CargarXML(proxy, "proxy") ''cargo si poseo un proxy
        ' The first text under a "proxy" element is split on ';' as flag;host;port;user;password.
        ' For example, "1;h;8080;u;p" sends the request through h on port 8080 with user u, and
        ' any flag other than 1 sends it directly.
        Dim config As String = proxy(0).ToString
        Dim vecConfig() As String = config.Split(";"c)
        If CDbl(vecConfig(0)) = 1 Then ''si posee proxy

            Dim myWebRequest As HttpWebRequest

            Try
                myWebRequest = WebRequest.Create(url)
                ' Both timeouts are in milliseconds, so 800000 allows 800 seconds.
                myWebRequest.Timeout = 800000
                myWebRequest.ReadWriteTimeout = 800000

                Dim myProxy As WebProxy = New WebProxy(vecConfig(1), CInt(vecConfig(2)))
                myProxy.Credentials = New NetworkCredential(vecConfig(3), vecConfig(4))

                myWebRequest.Proxy = myProxy
                response = CType(myWebRequest.GetResponse(), HttpWebResponse)
                isConnected = True

            Catch e As WebException
                MsgBox("Imposible Conectar con Host")
                isConnected = False
            End Try
        Else
            Dim myWebRequest As HttpWebRequest

            Try
                myWebRequest = WebRequest.Create(url)
                myWebRequest.Timeout = 800000
                myWebRequest.ReadWriteTimeout = 800000
                response = CType(myWebRequest.GetResponse(), HttpWebResponse)
                isConnected = True

            Catch e As WebException

                MsgBox("Imposible Conectar con Host")
                isConnected = False
            End Try
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If isConnected Then
            responseStream = response.GetResponseStream()
            Dim encode As Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim RespStream As New StreamReader(responseStream, encode)
            ' A VB array bound of 1024 gives 1025 chars, but each Read asks for at most 1024. The
            ' loop stops when Read returns 0 at the end of the stream.
            Dim read As Char() = New Char(1024) {}
            Dim count As Integer = RespStream.Read(read, 0, 1024)
            ' strData is cleared only once a response exists, so a failed request leaves the
            ' caller's previous value.
            strData = ""
            ''''''' Leo primeros 1024 y continuo
            While count > 0 ' mientras cant_leidos sea positiva

                ' Only the count chars just read are used, so stale chars from an earlier, longer
                ' pass are never appended.
                Dim strResponse As New String(read, 0, count)
                strData += strResponse
                count = RespStream.Read(read, 0, 1024)
            End While
            ' Closing the reader also closes the response stream beneath it.
            RespStream.Close()
        End If
    End Sub

    ''' <summary>
    ''' No exception is caught here, so a failed GetResponse reaches the caller with readStream
    ''' unset. The response stays open for readStream; closing readStream releases it.
    ''' </summary>
    Public Sub connToHost(ByVal url As String, ByRef readStream As StreamReader)
        ' The request is created before the proxy setting is known; the proxy branch discards it
        ' and builds a new one.
        Dim request As WebRequest = WebRequest.Create(url)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim proxy As ArrayList ''si posee proxy
        Dim config As String
        Dim vecConfig() As String
        CargarXML(proxy, "proxy") ''cargo si poseo un proxy
        config = proxy(0)
        vecConfig = config.Split(";"c)
        If CDbl(vecConfig(0)) = 1 Then ''si posee proxy

            ' The first request is aborted and replaced, so only the new one, which gets the proxy
            ' and credentials, is sent.
            request.Abort() ''aborta la peticion sin proxy
            request = WebRequest.Create(url)
            ''agregar credenciales para que la peticion funcione:
            Dim myProxy As WebProxy = New WebProxy(vecConfig(1), CInt(vecConfig(2)))
            myProxy.Credentials = New NetworkCredential(vecConfig(3), vecConfig(4))
            request.Proxy = myProxy

            Dim response As WebResponse = request.GetResponse()

            Dim responseStream As Stream = response.GetResponseStream()

            Dim encode As Encoding = System.Text.Encoding.GetEncoding("utf-8")
            readStream = New StreamReader(responseStream, encode)

        Else

            Dim response As WebResponse = request.GetResponse()
            Dim responseStream As Stream = response.GetResponseStream()

            Dim encode As Encoding = System.Text.Encoding.GetEncoding("utf-8")
            readStream = New StreamReader(responseStream, encode)

        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    End Sub

    ''' <summary>
    ''' Keeps the text after the first blank line. For "ab" &amp; vbCrLf &amp; vbCrLf &amp; "xy",
    ''' InStr returns 3, Mid starts at 7, and "xy" remains.
    ''' </summary>
    Public Sub QuitarHeader(ByRef datos As Object)
        datos = Mid(datos, InStr(1, datos, vbCrLf & vbCrLf) + 4)
    End Sub
#End Region

#Region "tareas"
    ''' <summary>
    ''' The query is chosen by TIPOTRANS. When refresh is False, the third column is replaced with
    ''' Origen, Destino or both, so the columns match the subitems added below. The shared
    ''' connection must already be open, because ExecuteReader needs it; the Finally closes it on
    ''' every path.
    ''' </summary>
    Public Sub onTareaListView(ByVal ObjLista As ListView, ByVal refresh As Boolean)
        Dim sql As String

        Select Case TIPOTRANS
            Case 1

                If Not refresh Then
                    ObjLista.Columns.Remove(ObjLista.Columns(2))
                    ObjLista.Columns.Add("Destino", 60, HorizontalAlignment.Left)
                End If
                ' Type 1 lists headers with a destination and no origin, type 2 the reverse, type
                ' 3 headers with both, and type 4 headers with any area above 0.
                sql = "SELECT * FROM conteos_cabecera WHERE id_destino <> 0 AND id_origen = 0"
            Case 2

                If Not refresh Then
                    ObjLista.Columns.Remove(ObjLista.Columns(2))
                    ObjLista.Columns.Add("Origen", 60, HorizontalAlignment.Left)
                End If
                sql = "SELECT * FROM conteos_cabecera WHERE id_destino = 0 AND id_origen <> 0"
            Case 3

                If Not refresh Then
                    ObjLista.Columns.Remove(ObjLista.Columns(2))
                    ObjLista.Columns.Add("Origen", 60, HorizontalAlignment.Left)
                    ObjLista.Columns.Add("Destino", 60, HorizontalAlignment.Left)
                End If
                sql = "SELECT * FROM conteos_cabecera WHERE id_destino <> 0 AND id_origen <> 0"
            Case 4
                sql = "SELECT * FROM conteos_cabecera where id_area > 0"
        End Select

        Try
            Dim lvitem As ListViewItem
            Dim cmd As SqlCeCommand = New SqlCeCommand(sql, funciones.connection)
            Dim drCabecera As SqlCeDataReader = cmd.ExecuteReader()

            While drCabecera.Read()

                ' Each row starts with an empty first column, and the subitems after it must
                ' follow the column order set above.
                lvitem = New ListViewItem("")
                lvitem.SubItems.Add(CStr(drCabecera.Item("id_conteo")))
                If TIPOTRANS = 4 Then

                    lvitem.SubItems.Add(CStr(drCabecera.Item("id_area")))

                    lvitem.SubItems.Add(CStr(drCabecera.Item("id_sector")))
                    lvitem.SubItems.Add(CStr(drCabecera.Item("id_usuario1")))
                    lvitem.SubItems.Add(CStr(drCabecera.Item("fecha")))

                Else
                    lvitem.SubItems.Add(CStr(drCabecera.Item("id_sector")))
                    lvitem.SubItems.Add(CStr(drCabecera.Item("id_usuario1")))
                    lvitem.SubItems.Add(CStr(drCabecera.Item("fecha")))
                    If TIPOTRANS = 1 Then
                        lvitem.SubItems.Add(CStr(drCabecera.Item("id_destino")))
                    ElseIf TIPOTRANS = 2 Then
                        lvitem.SubItems.Add(CStr(drCabecera.Item("id_origen")))
                    ElseIf TIPOTRANS = 3 Then
                        lvitem.SubItems.Add(CStr(drCabecera.Item("id_origen")))
                        lvitem.SubItems.Add(CStr(drCabecera.Item("id_destino")))
                    End If
                End If
                ' Every added row takes focus, so the last row read ends up focused; the list is
                ' redrawn after each row.
                ObjLista.Items.Add(lvitem).Focused = True
                ObjLista.Refresh()
            End While
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        Finally
            connection.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Only the direct children of Menu are toggled; controls nested inside them follow their
    ''' container's Enabled state.
    ''' </summary>
    Public Sub BloquearControles(ByVal bloquear As Boolean)
        Dim ctrl As Control
        For Each ctrl In Menu.Controls
            If bloquear Then
                ctrl.Enabled = False
            Else
                ctrl.Enabled = True
            End If
        Next
    End Sub

#End Region

#Region "mis varios"
    ''' <summary>
    ''' The last element name seen is tracked, and each text node that follows an element named
    ''' seccion is added to the list. For example, &lt;proxy&gt;0&lt;/proxy&gt; yields a list
    ''' holding "0". The file is opened by the relative name conteo.xml.
    ''' </summary>
    Public Sub CargarXML(ByRef vecConfList As ArrayList, ByVal seccion As String)
        ' Creo un nuevo lector
        Dim lector As New XmlTextReader("conteo.xml")
        Dim name As String
        ' A new list replaces whatever the caller passed in, and a section that is not found
        ' leaves it empty. The 2 is only the starting capacity.
        vecConfList = New ArrayList(2) '' cargo datos de una seccion

        ' Recorro todos los elementos que tenga el XML
        While lector.Read()
            Select Case lector.NodeType
                Case XmlNodeType.Element
                    name = lector.Name
                Case XmlNodeType.Text
                    If name = seccion Then
                        vecConfList.Add(lector.Value)
                    End If
            End Select
        End While
        lector.Close()
    End Sub

#End Region
End Module
