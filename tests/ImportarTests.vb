Imports System.IO

Public Class ImportarTests

    ''' <summary>Opens the main window, runs accion on it and returns every text its label showed.</summary>
    Private Shared Function Importar(ByVal accion As Action(Of Menu)) As List(Of String)
        Dim etiquetas As New List(Of String)
        EnVentana(Sub()
                      Dim m As Menu = AbrirMenu()
                      AddHandler m.lblProgreso.TextChanged, Sub() etiquetas.Add(m.lblProgreso.Text)
                      accion(m)
                  End Sub)
        Return etiquetas
    End Function

    <Fact>
    Public Sub ImportarAreas_GuardaLasAreasDelServidor()
        NuevaCarpeta()
        IniciarServidor()
        ' MenuItem4 imports areas; the label reports how many were read, 12 for the shipped
        ' areas.txt.
        Dim etiquetas As List(Of String) = Importar(Sub(m) m.MenuItem4.PerformClick())
        Assert.Contains("Areas: 12", etiquetas)
        Assert.Equal({"Importacion de Areas terminada."}, Mensajes)
        Dim areas As List(Of String) = Filas("select id_area, area from areas order by id_area", 2)
        Assert.Equal(12, areas.Count)
        Assert.Equal("1|Depósito Central", areas(0))
    End Sub

    <Fact>
    Public Sub ImportarProveedores_GuardaLosProveedoresYBorraElArchivo()
        NuevaCarpeta()
        IniciarServidor()
        Importar(Sub(m) m.MenuItem14.PerformClick())
        Assert.Equal({"Importacion de Proveedores terminada."}, Mensajes)
        Dim proveedores As List(Of String) = Filas("select id_proveedor, proveedor from proveedores order by id_proveedor", 2)
        Assert.Equal(10, proveedores.Count)
        Assert.Equal("10|Gráfica Rápida", proveedores(9))
        ' The path is relative to Carpeta, which NuevaCarpeta made the current directory; that is
        ' also the folder the test server reads its proveedores.txt from.
        Assert.False(File.Exists("proveedores.txt"))
    End Sub

    <Fact>
    Public Sub ImportarArticulos_DesdeLaImagen_VaciaLaTablaYLaLlena()
        NuevaCarpeta()
        IniciarServidor()
        ' The first call only inserts article 999 while a window is open; its absence among the 13
        ' rows afterwards shows that PictureBox6 empties the table before filling it.
        Importar(Sub(m) Ejecutar("insert into articulos values (999, 'Viejo', '1', '1')"))
        Importar(Sub(m) Pulsar(m.PictureBox6))
        Assert.Equal({"Importacion de Articulos terminada."}, Mensajes)
        Dim articulos As List(Of String) = Filas("select id_articulo, articulo, cod_barras, cant from articulos", 4)
        Assert.Equal(13, articulos.Count)
        ' The rows are read without order by, so these checks rely on them coming back in
        ' insertion order, which is the file's order.
        Assert.Equal("101|Tornillo 3mm|7790001|1", articulos(0))
        Assert.Equal("103|Tuerca 3mm|7790003|12", articulos(2))
        ' Article 109 has no barcode; an empty string and a NULL both read back as empty through
        ' Filas.
        Assert.Equal("109|Cinta embalar||1", articulos(8))
    End Sub

    <Fact>
    Public Sub DesdeUltimoArticulo_AgregaSoloLosNuevos()
        NuevaCarpeta()
        IniciarServidor()
        Importar(Sub(m) m.MenuItem5.PerformClick())
        File.AppendAllText(Path.Combine(Carpeta, "articulos.txt"), "114,Cloro,7790014,4" & vbLf & "115,Escoba,7790015,1" & vbLf)
        ' MenuItem5 stored all 13 articles, so MenuItem6 asks with progreso=13, the number stored
        ' (compare the URLs in the server-down test); the server skips 13 records and returns only
        ' 114 and 115, giving 15 distinct ids.
        Importar(Sub(m) m.MenuItem6.PerformClick())
        Assert.Equal({"Importacion de Articulos terminada."}, Mensajes)
        Dim ids As List(Of String) = Filas("select id_articulo from articulos")
        Assert.Equal(15, ids.Count)
        Assert.Equal(15, ids.Distinct().Count())
        Assert.Equal("114|Cloro|7790014|4", Filas("select * from articulos where id_articulo = 114", 4).Single())
    End Sub

    ''' <summary>700 articles of 30 characters or more for the stand-in: the 16000-character reads
    ''' cut one of them.</summary>
    Private Shared Sub MuchosArticulos()
        ' Record 1 is "1,Articulo numero 1,77900001,2", 30 characters plus the closing pipe, so
        ' 700 records run past 21000 characters and need at least two reads.
        File.WriteAllLines(Path.Combine(Carpeta, "articulos.txt"),
                           Enumerable.Range(1, 700).Select(Function(i) i & ",Articulo numero " & i & ",779" & i.ToString("D5") & ",2"))
    End Sub

    <Fact>
    Public Sub Importar_DatosDeVariasLecturas_SeGuardanEnteros()
        NuevaCarpeta()
        MuchosArticulos()
        ' With their pipes, the 1200 areas come to about 24000 characters (16 each for ids 1 to 9,
        ' up to 22 for ids 1000 and above), which is also more than one read.
        File.WriteAllLines(Path.Combine(Carpeta, "areas.txt"), Enumerable.Range(1, 1200).Select(Function(i) i & ",Area numero " & i))
        IniciarServidor()
        Dim etiquetas As List(Of String) = Importar(Sub(m)
                                                        m.MenuItem5.PerformClick()
                                                        m.MenuItem4.PerformClick()
                                                    End Sub)
        Dim articulos As List(Of String) = Filas("select id_articulo, articulo, cod_barras, cant from articulos", 4)
        ' Exact equality with 1 to 700 in order means no record was lost, split or doubled at a
        ' read boundary.
        Assert.Equal(Enumerable.Range(1, 700).Select(Function(i) i & "|Articulo numero " & i & "|779" & i.ToString("D5") & "|2"), articulos)
        Assert.Equal(Enumerable.Range(1, 1200).Select(Function(i) i & "|Area numero " & i), Filas("select * from areas order by id_area", 2))
        Assert.Contains("Areas: 1200", etiquetas)
    End Sub

    <Fact>
    Public Sub ImportarArticulos_ConexionCortada_RetomaDesdeElUltimoGuardado()
        ' ipServer names a host that never resolves, so every request has to go through the proxy
        ' on 8766, which forwards it to the server on 8765.
        NuevaCarpeta("<general><ipServer>backoffice.invalid</ipServer><proxy>1;127.0.0.1;8766;usuario;clave</proxy></general>")
        MuchosArticulos()
        IniciarServidor()
        ' The cut comes after the first 16000-character read, inside the read loop.
        Dim pedidos As Task(Of String) = Proxy(8766, cortarEn:=20000)
        Importar(Sub(m) m.MenuItem5.PerformClick())
        Dim ids As List(Of String) = Filas("select id_articulo from articulos")
        Assert.Equal(Enumerable.Range(1, 700).Select(Function(i) CStr(i)), ids)
        ' The second request starts from a nonzero progreso, so the import resumed after the
        ' articles it had already stored; the ids check above shows that none was stored twice.
        Assert.Matches("progreso=0&.*" & vbLf & ".*progreso=[1-9]", pedidos.Result)
        ' A cut before the first read is a failed connection, and the stored articles stay.
        pedidos = Proxy(8766, cortarEn:=0)
        Importar(Sub(m) m.MenuItem5.PerformClick())
        ' A full import asks with progreso=0 and ventana=2500, and the message names the
        ' configured host, not the proxy.
        Assert.Equal({"Imposible Conectar con Host (URL:http://backoffice.invalid/regente/_plugins/mobile/aPocketArticulo.php?progreso=0&ventana=2500)"}, Mensajes)
        ' The table is unchanged, so a full import that fails to connect does not empty it first.
        Assert.Equal(ids, Filas("select id_articulo from articulos"))
    End Sub

    <Fact>
    Public Sub ErrorAlInsertarArticulos_LoDiceSinCaerse()
        NuevaCarpeta()
        IniciarServidor()
        Importar(Sub(m)
                     ' The table is dropped while the main window is open, so the failure comes
                     ' from the import's own inserts; the first message is not checked.
                     Ejecutar("drop table articulos")
                     m.MenuItem5.PerformClick()
                 End Sub)
        Assert.Equal(3, Mensajes.Count)
        Assert.StartsWith("Problemas al importar articulos.", Mensajes(1))
        Assert.Equal("Importacion de Articulos terminada.", Mensajes(2))
    End Sub

    <Fact>
    Public Sub ConexionSQL_TrasUnaConsultaFallidaOUnaTransaccion_SigueSirviendo()
        NuevaCarpeta()
        IniciarServidor()
        Dim dr As SqlCeDataReader = Nothing
        Importar(Sub(m)
                     ' A query on a missing table makes EjecutarSQL return False; the imports
                     ' after it, and after an empty transaction on SQL.conn, check that the shared
                     ' connection still works.
                     Assert.False(SQL.EjecutarSQL("select * from tabla_inexistente", dr, "S"c, ""))
                     m.MenuItem6.PerformClick()
                     SQL.BeginTran(SQL.conn)
                     SQL.CommitTran(SQL.conn)
                     m.MenuItem6.PerformClick()
                 End Sub)
        Assert.Equal({"Importacion de Articulos terminada.", "Importacion de Articulos terminada."}, Mensajes)
        ' The first MenuItem6 starts from an empty table and stores all 13; the second asks from
        ' 13 and adds nothing, so the count stays 13.
        Assert.Equal("13", Filas("select count(*) from articulos").Single())
    End Sub

    <Fact>
    Public Sub ConnToHost_DevuelveLaRespuestaParaLeer()
        NuevaCarpeta()
        IniciarServidor()
        Dim lector As StreamReader = Nothing
        funciones.connToHost("http://127.0.0.1:8765/regente/_plugins/mobile/aPocketArea.php", lector)
        ' The reader gives the raw body: records of id and name, each closed by a pipe, as the
        ' server writes them.
        Assert.StartsWith("1,Depósito Central|2,Ventas|", lector.ReadToEnd())
    End Sub

    <Fact>
    Public Sub ServidorCaido_CadaImportacionLoDiceYConservaLoGuardado()
        NuevaCarpeta()
        IniciarServidor()
        Importar(Sub(m)
                     m.MenuItem4.PerformClick()
                     m.MenuItem14.PerformClick()
                     m.MenuItem5.PerformClick()
                 End Sub)
        Detener()
        Importar(Sub(m)
                     m.MenuItem4.PerformClick()
                     m.MenuItem14.PerformClick()
                     m.MenuItem5.PerformClick()
                     m.MenuItem6.PerformClick()
                 End Sub)
        Dim url As String = "Imposible Conectar con Host (URL:http://127.0.0.1:8765/regente/_plugins/mobile/"
        ' With nothing listening on 8765, each import reports its own URL: the full article import
        ' asks from progreso 0, and MenuItem6 asks from 13, the count stored by the first run. All
        ' counts stay as that run left them.
        Assert.Equal({url & "aPocketArea.php)", url & "aProveedores.php)", url & "aPocketArticulo.php?progreso=0&ventana=2500)",
                      url & "aPocketArticulo.php?progreso=13&ventana=2500)"}, Mensajes)
        Assert.Equal("12", Filas("select count(*) from areas").Single())
        Assert.Equal("10", Filas("select count(*) from proveedores").Single())
        Assert.Equal("13", Filas("select count(*) from articulos").Single())
    End Sub

    <Fact>
    Public Sub ConProxy_LaImportacionPasaPorElProxyIndicado()
        ' The server named in ipServer cannot be reached but through the proxy.
        NuevaCarpeta("<general><ipServer>backoffice.invalid</ipServer><proxy>1;127.0.0.1;8766;usuario;clave</proxy></general>")
        IniciarServidor()
        ' With cortarEn left at -1, the proxy takes a single connection and passes it on whole;
        ' its result is that request's first line.
        Dim pedido As Task(Of String) = Proxy(8766)
        Importar(Sub(m) m.MenuItem4.PerformClick())
        ' The request line carries the absolute URL with the configured host, which is the form a
        ' proxy receives.
        Assert.Equal("GET http://backoffice.invalid/regente/_plugins/mobile/aPocketArea.php HTTP/1.1", pedido.Result)
        Assert.Equal({"Importacion de Areas terminada."}, Mensajes)
        Assert.Equal("12", Filas("select count(*) from areas").Single())
    End Sub
End Class
