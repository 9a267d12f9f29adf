Imports System.IO

''' <summary>
''' Export tests: each stores slips in the local database, triggers one export action of the main
''' window, then checks the message boxes, what the test server appended to remitos.txt, and which
''' slips are still stored.
''' </summary>
Public Class ExportarTests

    ''' <summary>Stored slips of each kind, as Grabar stores them: 1 entry (with a "Nuevo Articulo"
    ''' line), 2 exit, 3 internal.</summary>
    Private Shared Sub Preparar()
        NuevaCarpeta()
        IniciarServidor()
        EnVentana(Sub() AbrirMenu())
        ' Header columns, as ENTRADA shows them sent: slip id, 0, sector (sent as obse=Sector:5),
        ' timestamp (sent as the date alone, without leading zeros), user, origin area,
        ' destination area, subject (id_sujeto, NULL when absent). Origin 0 makes an entry,
        ' destination 0 an exit, and both set make an internal move.
        Ejecutar("insert into conteos_cabecera values (1, 0, 5, '2026-03-04 10:00:00', 'juan', 0, 3, 7)")
        Ejecutar("insert into conteos_detalle values (1, 1, 103, 24, '7790003')")
        ' Article 0 with barcode 555 is the new-article line; it goes out as id_articulo=-555, the
        ' barcode negated.
        Ejecutar("insert into conteos_detalle values (1, 2, 0, 2, '555')")
        Ejecutar("insert into conteos_cabecera values (2, 0, 6, '2026-03-05 11:00:00', 'ana', 4, 0, NULL)")
        Ejecutar("insert into conteos_detalle values (2, 1, 105, 150, '7790005')")
        Ejecutar("insert into conteos_cabecera values (3, 0, 7, '2026-03-06 12:00:00', 'luis', 1, 2, NULL)")
        Ejecutar("insert into conteos_detalle values (3, 1, 110, 6, '7790010')")
    End Sub

    ''' <summary>What the stand-in has kept, a slip a line.</summary>
    Private Shared Function Recibidos() As String()
        Dim archivo As String = Path.Combine(Carpeta, Server.REMITOS)
        Return If(File.Exists(archivo), File.ReadAllLines(archivo), New String() {})
    End Function

    Private Shared Function Guardados() As List(Of String)
        ' The left join keeps a header with no lines, counted as 0, as the rejected slip 4 shows
        ' with "4|0".
        Return Filas("select c.id_conteo, count(d.id_det) from conteos_cabecera c left join conteos_detalle d on d.id_conteo = c.id_conteo group by c.id_conteo order by c.id_conteo", 2)
    End Function

    ''' <summary>
    ''' The server's record of slip 1, with fields separated by tabs: its number, which is 1 because
    ''' remitos.txt starts empty, then the header pairs, the reception pairs and the lines joined by
    ''' " / ".
    ''' </summary>
    Private Const ENTRADA As String = "1" & vbTab & "id_remito=0 fecha=2026-3-4 id_usuario=juan id_area_destino_previsto=3 obse=Sector:5 id_sujeto=7" & vbTab &
        "id_remito=0 id_recepcion=1 fecha=2026-3-4 id_usuario_recibio=juan id_area_destino=3" & vbTab &
        "id_remito=0 id_det=1 id_articulo=103 cant=24 / id_remito=0 id_det=2 id_articulo=-555 cant=2"

    <Fact>
    Public Sub ExportarRemitosEntrada_EnviaSoloLosDeEntradaYLosBorra()
        Preparar()
        EnVentana(Sub() AbrirMenu().MenuItem16.PerformClick())
        Assert.Equal({"La exportacion se completo con Exito!"}, Mensajes)
        Assert.Equal({ENTRADA}, Recibidos())
        ' MenuItem16 sends entry slips only: slip 1 is received and deleted with its two lines,
        ' while exit slip 2 and internal slip 3 stay with one line each.
        Assert.Equal({"2|1", "3|1"}, Guardados())
    End Sub

    <Fact>
    Public Sub Imagen5_EnviaLosRemitosDeTodosLosTipos()
        Preparar()
        EnVentana(Sub() Pulsar(AbrirMenu().PictureBox5))
        Assert.Equal({"La exportacion se completo con Exito!"}, Mensajes)
        ' An exit slip carries id_area_origen and its reception id_salida=SALIDA; an internal one
        ' carries both areas and its reception id_area_destino. The numbers 1 to 3 follow the
        ' order in which the slips reached the server.
        Assert.Equal({ENTRADA,
                      "2" & vbTab & "id_remito=0 fecha=2026-3-5 id_usuario=ana id_area_origen=4 obse=Sector:6" & vbTab &
                      "id_remito=0 id_recepcion=1 fecha=2026-3-5 id_usuario_recibio=ana id_salida=SALIDA" & vbTab & "id_remito=0 id_det=1 id_articulo=105 cant=150",
                      "3" & vbTab & "id_remito=0 fecha=2026-3-6 id_usuario=luis id_area_origen=1 id_area_destino_previsto=2 obse=Sector:7" & vbTab &
                      "id_remito=0 id_recepcion=1 fecha=2026-3-6 id_usuario_recibio=luis id_area_destino=2" & vbTab & "id_remito=0 id_det=1 id_articulo=110 cant=6"},
                     Recibidos())
        ' Every header and every line is gone once all three slips are accepted.
        Assert.Empty(Guardados())
        Assert.Equal("0", Filas("select count(*) from conteos_detalle").Single())
    End Sub

    <Fact>
    Public Sub RemitoRechazado_QuedaEnElEquipoYSeCuentaComoFallido()
        Preparar()
        ' Slip 4 has a header but no lines, so the server's Recibir answers "Remito sin lineas
        ' validas" instead of "1;number"; the slip stays, and that answer appears in the error
        ' list.
        Ejecutar("insert into conteos_cabecera values (4, 0, 8, '2026-03-07 09:00:00', 'eva', 0, 5, 2)")
        EnVentana(Sub() AbrirMenu().MenuItem16.PerformClick())
        Assert.Equal({"Ha ocurrido un error con la exportacion. El remito (id_conteo = 4) ha fallado",
                      "1 Remitos han fallado", "Listado Errores: " & vbCrLf & "Remito sin lineas validas" & vbCrLf}, Mensajes)
        Assert.Equal({ENTRADA}, Recibidos())
        Assert.Equal({"2|1", "3|1", "4|0"}, Guardados())
    End Sub

    <Fact>
    Public Sub LineaConCodigoNoNumerico_ElRemitoFallaYQuedaEnElEquipo()
        Preparar()
        Ejecutar("insert into conteos_cabecera values (4, 0, 8, '2026-03-07 09:00:00', 'eva', 0, 5, 2)")
        ' A line with article 0 and a barcode that is not a number: slip 4 never reaches the
        ' server, and both it and its line stay stored.
        Ejecutar("insert into conteos_detalle values (4, 1, 0, 1, 'A12')")
        EnVentana(Sub() AbrirMenu().MenuItem16.PerformClick())
        Assert.Equal(3, Mensajes.Count)
        Assert.StartsWith("3. ", Mensajes(0))
        Assert.Equal("1 Remitos han fallado", Mensajes(1))
        Assert.Equal({ENTRADA}, Recibidos())
        Assert.Equal({"2|1", "3|1", "4|1"}, Guardados())
    End Sub

    <Fact>
    Public Sub ServidorCaido_NoBorraNadaYAlVolverLaExportacionPasa()
        Preparar()
        ' With the listener closed, MenuItem17 deletes nothing; once it is back, the same action
        ' sends only exit slip 2, numbered 1 because the failed attempt appended nothing to
        ' remitos.txt.
        Detener()
        EnVentana(Sub() AbrirMenu().MenuItem17.PerformClick())
        Assert.Equal({"Imposible Conectar con Host"}, Mensajes)
        Assert.Equal({"1|2", "2|1", "3|1"}, Guardados())
        IniciarServidor()
        EnVentana(Sub() AbrirMenu().MenuItem17.PerformClick())
        Assert.Equal({"La exportacion se completo con Exito!"}, Mensajes)
        Assert.Equal({"1|2", "3|1"}, Guardados())
        Assert.StartsWith("1" & vbTab & "id_remito=0 fecha=2026-3-5 id_usuario=ana", Recibidos().Single())
    End Sub
End Class
