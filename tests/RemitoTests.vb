''' <summary>
''' Drives the slip screens end to end through their controls, as a user would. Preparar gives each
''' test a fresh folder and server, then loads reference data by clicking menu items. The private
''' helpers open a list of one of three kinds, create a Contar form, type its header and lines, and
''' save from the second tab. Form work runs inside EnVentana; afterwards each test compares what it
''' collected, the texts recorded in Mensajes and the database rows. Respuestas supplies dialog
''' answers, which are consumed in queue order.
''' </summary>
Public Class RemitoTests

    ''' <summary>A new folder with the stand-in's areas, providers and articles imported.</summary>
    Private Shared Sub Preparar()
        NuevaCarpeta()
        IniciarServidor()
        EnVentana(Sub()
                      Dim m As Menu = AbrirMenu()
                      m.MenuItem4.PerformClick()
                      m.MenuItem14.PerformClick()
                      m.MenuItem5.PerformClick()
                  End Sub)
    End Sub

    ''' <summary>The slip list of a kind (1 entry, 2 exit, 3 internal), opened from its menu item.</summary>
    Private Shared Function AbrirLista(ByVal tipo As Integer) As ContarCriterios
        Dim m As Menu = AbrirMenu()
        ' A tipo outside 1 to 3 clicks nothing, so the list returned is whatever list is already
        ' open.
        Select Case tipo
            Case 1 : m.MenuItem10.PerformClick()
            Case 2 : m.MenuItem12.PerformClick()
            Case 3 : m.MenuItem13.PerformClick()
        End Select
        Return Abierta(Of ContarCriterios)()
    End Function

    Private Shared Function Nuevo(ByVal tipo As Integer) As Contar
        ' Clicking cmdNuevo on the list is what opens the Contar form that is fetched next.
        AbrirLista(tipo).cmdNuevo.PerformClick()
        Return Abierta(Of Contar)()
    End Function

    Private Shared Sub Cabecera(ByVal c As Contar, ByVal usuario As String, ByVal area As String, ByVal sector As String, Optional ByVal destino As String = Nothing)
        ' The user name is assigned directly, while area, destination and sector are typed. Typing
        ' is what triggers the lookups that fill lblArea and lblDest. The destination applies only
        ' to internal slips, and an internal slip saved without one is rejected.
        c.txtUsuario.Text = usuario
        Teclear(c.txtArea, area)
        If destino IsNot Nothing Then Teclear(c.txtDestino, destino)
        Teclear(c.txtSector, sector)
    End Sub

    Private Shared Sub Linea(ByVal c As Contar, ByVal cantidad As String, ByVal codigo As String)
        ' The quantity must be typed before the code, because entering the code is what adds the
        ' line using the quantity already in txtCant.
        Teclear(c.txtCant, cantidad)
        Teclear(c.txtIdArt, codigo)
    End Sub

    ''' <summary>The detail rows as "C.|Acum|Art.|barcode|Id. Articulo".</summary>
    Private Shared Function LineasDe(ByVal c As Contar) As List(Of String)
        ' SubItems 1 to 5 are read; index 0 is the check column and is skipped.
        Return c.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", Enumerable.Range(1, 5).Select(Function(n) i.SubItems(n).Text))).ToList()
    End Function

    Private Shared Sub Grabar(ByVal c As Contar)
        ' The save button sits on tab 1, so that tab is selected first. A rejected header switches
        ' back to tab 0.
        c.TabControl1.SelectedIndex = 1
        c.btnGrabar.PerformClick()
    End Sub

    ''' <summary>Captures and saves an entry slip from provider 7 with two lines.</summary>
    Private Shared Function GrabarEntrada() As Contar
        Dim c As Contar = Nuevo(1)
        ' The provider is chosen by value. The saved header must then carry id_proveedor 7.
        c.cmbProv.SelectedValue = "7"
        Cabecera(c, "juan", "3", "5")
        Linea(c, "2", "7790003")
        Linea(c, "1", "7790001")
        Grabar(c)
        Return c
    End Function

    <Fact>
    Public Sub GrabarRemitos_DeCadaTipo_GuardaCabeceraYLineas()
        Preparar()
        ' An afternoon hour on this machine's clock, whatever time it is.
        Dim tarde As Integer = (15 - Date.UtcNow.Hour + 24) Mod 24
        If tarde > 14 Then tarde -= 24
        ' Etc/GMT names invert the sign: Etc/GMT-5 is UTC+5, so UTC hour 10 becomes local hour 15.
        ' Clearing the cache makes the new zone take effect.
        Environment.SetEnvironmentVariable("TZ", "Etc/GMT" & If(tarde >= 0, "-" & tarde, "+" & -tarde))
        TimeZoneInfo.ClearCachedData()
        EnVentana(Sub()
                      Dim c As Contar = GrabarEntrada()
                      c = Nuevo(2)
                      Cabecera(c, "ana", "4", "6")
                      Linea(c, "3", "7790005")
                      Grabar(c)
                      c = Nuevo(3)
                      Cabecera(c, "luis", "1", "7", "2")
                      Linea(c, "1", "7790010")
                      Grabar(c)
                  End Sub)
        ' Ids are assigned 1, 2, 3 in save order.
        Assert.Equal({"Datos Grabados con Exito. Id Conteo: 1", "Datos Grabados con Exito. Id Conteo: 2", "Datos Grabados con Exito. Id Conteo: 3"}, Mensajes)
        ' id_area is saved as 0 for every kind. The typed area lands in id_destino for an entry,
        ' in id_origen for an exit, and an internal slip fills both from area and destination.
        ' Only the entry slip has a provider.
        Assert.Equal({"1|0|5|juan|0|3|7", "2|0|6|ana|4|0|", "3|0|7|luis|1|2|"},
                     Filas("select id_conteo, id_area, id_sector, id_usuario1, id_origen, id_destino, id_proveedor from conteos_cabecera order by id_conteo", 7))
        ' id_det numbers lines from 1 within each slip. The saved cant is not the typed quantity:
        ' typing 2 of 7790003 stores 24, and typing 3 of 7790005 stores 150.
        Assert.Equal({"1|1|103|24|7790003", "1|2|101|1|7790001", "2|1|105|150|7790005", "3|1|110|6|7790010"},
                     Filas("select * from conteos_detalle order by id_conteo, id_det", 5))
        Dim fecha As Date = CDate(Filas("select fecha from conteos_cabecera").First())
        Assert.Equal(Today, fecha.Date)
        ' Allowing 15 or 16 tolerates the clock passing the hour between setting the zone and
        ' saving.
        Assert.InRange(fecha.Hour, 15, 16)
        Environment.SetEnvironmentVariable("TZ", Nothing)
        TimeZoneInfo.ClearCachedData()
    End Sub

    <Fact>
    Public Sub ListaDeRemitos_MuestraLosDelTipoYBuscaPorId()
        Preparar()
        ' The values follow the column order id_conteo, id_area, id_sector, fecha, id_usuario1,
        ' id_origen, id_destino, id_proveedor.
        Ejecutar("insert into conteos_cabecera values (1, 0, 5, '2026-03-04 10:00:00', 'juan', 0, 3, 7)")
        Ejecutar("insert into conteos_cabecera values (2, 0, 6, '2026-03-05 11:00:00', 'ana', 4, 0, NULL)")
        Ejecutar("insert into conteos_cabecera values (3, 0, 7, '2026-03-06 12:00:00', 'luis', 1, 2, NULL)")
        Dim vistas As New List(Of String)
        EnVentana(Sub()
                      ' Each kind's list shows only its own slip. Its last columns differ by kind:
                      ' destination for entries, origin for exits, and both for internal slips.
                      For tipo As Integer = 1 To 3
                          Dim l As ContarCriterios = AbrirLista(tipo)
                          l.cmdRefresh.PerformClick()
                          vistas.Add(l.Text & ": " & String.Join(",", l.ListView1.Columns.Cast(Of ColumnHeader).Select(Function(h) h.Text)) & ": " &
                                     String.Join(",", l.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(s) s.Text)))))
                      Next
                      Dim lista As ContarCriterios = AbrirLista(1)
                      ' Typing 9 finds no slip and produces the only message. Typing 1 then fills
                      ' lblIdConteo with id, user and date, and enables Continuar.
                      Teclear(lista.txtIdConteo, "9")
                      Teclear(lista.txtIdConteo, "1")
                      vistas.Add(lista.lblIdConteo.Text & " " & lista.cmdContinuar.Enabled)
                      lista.cmdIdConteo.PerformClick()
                      ' Refrescar leaves the last row focused; the checked row is the first.
                      Ejecutar("insert into conteos_cabecera values (4, 0, 8, '2026-03-07 09:00:00', 'eva', 0, 5, 2)")
                      lista.cmdRefresh.PerformClick()
                      lista.ListView1.Items(0).Checked = True
                      vistas.Add(lista.lblIdConteo.Text & " " & lista.cmdContinuar.Enabled)
                  End Sub)
        ' CStr formats with the current culture, which matches how the list renders fecha.
        Dim fecha1 As String = CStr(New Date(2026, 3, 4, 10, 0, 0))
        Assert.Equal({"REMITO ENTRADA: Check,Id.,Sector,Usuario,Fecha,Destino: 1|5|juan|" & fecha1 & "|3",
                      "REMITO SALIDA: Check,Id.,Sector,Usuario,Fecha,Origen: 2|6|ana|" & CStr(New Date(2026, 3, 5, 11, 0, 0)) & "|4",
                      "REMITO INTERNO: Check,Id.,Sector,Usuario,Fecha,Origen,Destino: 3|7|luis|" & CStr(New Date(2026, 3, 6, 12, 0, 0)) & "|1|2",
                      "1 - juan - " & fecha1 & " True", "1 - juan - " & fecha1 & " True"}, vistas)
        Assert.Equal({"No se pudo encontrar el conteo ingresado"}, Mensajes)
    End Sub

    <Fact>
    Public Sub Continuar_ConMostrar_TraeCabeceraYLineasYGrabarLasReemplaza()
        Preparar()
        Dim vista As String = Nothing
        EnVentana(Sub()
                      Dim c As Contar = GrabarEntrada()
                      Dim lista As ContarCriterios = AbrirLista(1)
                      Teclear(lista.txtIdConteo, "1")
                      lista.cmdContinuar.PerformClick()
                      c = Abierta(Of Contar)()
                      ' After Continuar with the default option, the form shows the saved header,
                      ' with the area as "id - name" and the lines with their article data.
                      vista = String.Join(",", c.txtUsuario.Text, c.lblArea.Text, c.cmbProv.SelectedValue, c.txtSector.Text, String.Join(";", LineasDe(c)))
                      c.TabControl1.SelectedIndex = 1
                      ' Deletes the checked second line (7790001) and adds 4 of 7790007. The save
                      ' must replace the stored detail rather than append to it.
                      c.ListView1.Items(1).Checked = True
                      c.btnBorrar.PerformClick()
                      Linea(c, "4", "7790007")
                      Grabar(c)
                  End Sub)
        Assert.Equal("juan,3 - Administración,7,5,24|24|Tuerca 3mm|7790003|103;1|1|Tornillo 3mm|7790001|101", vista)
        ' The header is updated in place; no second slip is created.
        Assert.Equal("1|0|5|juan|0|3|7", Filas("select id_conteo, id_area, id_sector, id_usuario1, id_origen, id_destino, id_proveedor from conteos_cabecera", 7).Single())
        ' The surviving line keeps id_det 1 and the new line takes 2, so the deleted line's number
        ' is reused.
        Assert.Equal({"1|1|103|24|7790003", "1|2|107|40|7790007"}, Filas("select * from conteos_detalle order by id_det", 5))
    End Sub

    <Fact>
    Public Sub Continuar_SinMostrar_AgregaLasLineasDespuesDeLaUltima()
        Preparar()
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(2)
                      Cabecera(c, "ana", "4", "6")
                      Linea(c, "1", "7790001")
                      Linea(c, "1", "7790002")
                      Grabar(c)
                      Dim lista As ContarCriterios = AbrirLista(2)
                      Teclear(lista.txtIdConteo, "1")
                      lista.rbNoMostrar.Checked = True
                      lista.cmdContinuar.PerformClick()
                      c = Abierta(Of Contar)()
                      c.TabControl1.SelectedIndex = 1
                      Linea(c, "5", "7790006")
                      Grabar(c)
                  End Sub)
        Assert.Equal("1|0|6|ana|4|0", Filas("select id_conteo, id_area, id_sector, id_usuario1, id_origen, id_destino from conteos_cabecera", 6).Single())
        Assert.Equal({"1|101|1", "2|102|1", "3|106|5"}, Filas("select id_det, id_articulo, cant from conteos_detalle order by id_det", 3))
    End Sub

    <Fact>
    Public Sub BuscarArticulo_ElElegidoVuelveAlRemito()
        Preparar()
        Dim filas As New List(Of String)
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(2)
                      c.TabControl1.SelectedIndex = 1
                      c.Button1.PerformClick()
                      Dim b As BusqArt = Abierta(Of BusqArt)()
                      ' A blank search only produces the message. "T" lists the matching articles
                      ' in name order, and "tor" narrows the list to the two screws.
                      Teclear(b.txtBuscar, " ")
                      Teclear(b.txtBuscar, "T")
                      filas.AddRange(b.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text & "|" & i.SubItems(2).Text))
                      Teclear(b.txtBuscar, "tor")
                      ' Checking item 1 adds Tornillo 5mm with the quantity already in txtCant (3)
                      ' and hides BusqArt. The focused item 0 plays no part in the choice.
                      c.txtCant.Text = "3"
                      b.ListView1.Items(0).Focused = True
                      b.ListView1.Items(1).Checked = True
                      filas.Add(b.Visible.ToString())
                      filas.AddRange(LineasDe(c))
                  End Sub)
        Assert.Equal({"Debe ingresar alguna desc. de articulo para buscar."}, Mensajes)
        Assert.Equal({"112|Termómetro", "111|Toalla papel", "101|Tornillo 3mm", "102|Tornillo 5mm", "False", "3|3|Tornillo 5mm|7790002|102"}, filas)
    End Sub

    <Fact>
    Public Sub ValidarCabecera_RechazaLoIncompletoYVuelveALaCabecera()
        Preparar()
        Dim pestanas As New List(Of Integer)
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(2)
                      Linea(c, "1", "7790001")
                      ' Each pass tries to save, records the tab, then supplies the next missing
                      ' piece. Each rejection names the first field still missing and returns to
                      ' tab 0. A non-numeric sector gets its own message before "6" completes the
                      ' header.
                      For Each paso As Action In {Sub() c.txtUsuario.Text = "ana", Sub() Teclear(c.txtArea, "4"),
                                                  Sub() c.txtSector.Text = "x", Sub() c.txtSector.Text = "6"}
                          Grabar(c)
                          pestanas.Add(c.TabControl1.SelectedIndex)
                          paso()
                      Next
                      ' With the header complete, deleting the only line makes the save fail with
                      ' "No hay datos para grabar.". An internal slip without a destination then
                      ' fails too, so no header is ever stored.
                      c.TabControl1.SelectedIndex = 1
                      c.ListView1.Items(0).Checked = True
                      c.btnBorrar.PerformClick()
                      Grabar(c)
                      c = Nuevo(3)
                      Cabecera(c, "luis", "1", "7")
                      Linea(c, "1", "7790010")
                      Grabar(c)
                  End Sub)
        Assert.Equal({"Debe ingresar un usuario antes de grabar", "Debe ingresar un area antes de grabar",
                      "Debe ingresar un sector antes de grabar", "El sector ingresado debe ser un numero.", "No hay datos para grabar.",
                      "Debe ingresar un area de destino antes de grabar"}, Mensajes)
        Assert.Equal({0, 0, 0, 0}, pestanas)
        Assert.Equal("0", Filas("select count(*) from conteos_cabecera").Single())
    End Sub

    <Fact>
    Public Sub Area_NoNumericaODesconocida_LoDiceYElBotonLaVuelveAPedir()
        Preparar()
        Dim estado As New List(Of String)
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(3)
                      ' "abc" is rejected as non-numeric and 99 as unknown. After "2" is found,
                      ' its label is filled and txtArea is hidden. btnArea clears the label and
                      ' shows txtArea again.
                      Teclear(c.txtArea, "abc")
                      Teclear(c.txtArea, "99")
                      Teclear(c.txtArea, "2")
                      Teclear(c.txtDestino, "12")
                      estado.Add(c.lblArea.Text & "|" & c.lblDest.Text & "|" & c.txtArea.Visible)
                      c.btnArea.PerformClick()
                      estado.Add(c.lblArea.Text & "|" & c.txtArea.Visible)
                  End Sub)
        Assert.Equal({"Debe ingresar un valor numerico de Id. Area.", "No se puede encontrar el area ingresada."}, Mensajes)
        Assert.Equal({"2 - Ventas|12 - Sistemas|False", "|True"}, estado)
    End Sub

    <Fact>
    Public Sub Codigos_ReglasDeCantidadYCodigo()
        Preparar()
        Dim detalle As List(Of String) = Nothing
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(2)
                      c.TabControl1.SelectedIndex = 1
                      ' Quantity 0, code 0 and quantity "dos" are each rejected, and none of them
                      ' adds a line.
                      Linea(c, "0", "7790001")
                      Linea(c, "1", "0")
                      Linea(c, "dos", "7790001")
                      ' A 13-digit entry in txtCant adds one line by itself: quantity 50 for
                      ' article 113, shown with a barcode that differs from the digits typed.
                      Teclear(c.txtCant, "2001234567890")
                      detalle = LineasDe(c)
                  End Sub)
        Assert.Equal({"Debe ingresar una cantidad valida.", "Debe ingresar un articulo valido.", "Debe ingresar una cantidad valida."}, Mensajes)
        Assert.Equal({"50|50|Barbijo|2001234000000|113"}, detalle)
    End Sub

    <Fact>
    Public Sub Acumulados_SeRecalculanAlModificarYBorrar()
        Preparar()
        Dim pasos As New List(Of String)
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(2)
                      c.TabControl1.SelectedIndex = 1
                      ' Acum is a running total per article, in line order. Here 7790003 gives 24
                      ' and then 24 + 36 = 60, while the screw line has its own total of 1.
                      Linea(c, "2", "7790003")
                      Linea(c, "1", "7790001")
                      Linea(c, "3", "7790003")
                      pasos.Add(String.Join(";", LineasDe(c)))
                      For Each item As ListViewItem In c.ListView1.Items
                          ' btnModificar acts on the selected item, so only row 0 is selected.
                          ' Changing it to 5 turns the later total into 5 + 36 = 41, and deleting
                          ' it leaves 36.
                          item.Selected = (item.Index = 0)
                      Next
                      c.txtCant.Text = "5"
                      c.btnModificar.PerformClick()
                      pasos.Add(String.Join(";", LineasDe(c)))
                      c.ListView1.Items(0).Checked = True
                      c.btnBorrar.PerformClick()
                      pasos.Add(String.Join(";", LineasDe(c)))
                  End Sub)
        Assert.Equal({"24|24|Tuerca 3mm|7790003|103;1|1|Tornillo 3mm|7790001|101;36|60|Tuerca 3mm|7790003|103",
                      "5|5|Tuerca 3mm|7790003|103;1|1|Tornillo 3mm|7790001|101;36|41|Tuerca 3mm|7790003|103",
                      "1|1|Tornillo 3mm|7790001|101;36|36|Tuerca 3mm|7790003|103"}, pasos)
    End Sub

    <Fact>
    Public Sub CodigoDesconocido_PreguntaSiAgregarloComoNuevoArticulo()
        Preparar()
        Dim detalle As List(Of String) = Nothing
        ' The first unknown code gets No and is dropped. The second gets Yes and is added as
        ' "Nuevo Articulo" with id 0 and the quantity typed, 4.
        Respuestas.Enqueue(DialogResult.No)
        Respuestas.Enqueue(DialogResult.Yes)
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(2)
                      c.TabControl1.SelectedIndex = 1
                      Linea(c, "2", "555")
                      Linea(c, "4", "555")
                      detalle = LineasDe(c)
                  End Sub)
        Assert.Equal(2, Mensajes.Count)
        Assert.StartsWith("No se puede encontrar el articulo ingresado. ¿ Desea agregar este articulo (555)", Mensajes(1))
        Assert.Equal({"4|4|Nuevo Articulo|555|0"}, detalle)
    End Sub

    <Fact>
    Public Sub ModoRemoto_BuscaAreaYArticuloEnElServidor()
        Preparar()
        Dim estado As New List(Of String)
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(3)
                      ' In remote mode, area 77 is not found and 9 is, and names are shown as
                      ' "id-name" without spaces. Unknown code 555 is only reported, with no
                      ' question asked, and 2 of 7790003 stays 2 where local mode gives 24.
                      c.optRemoto.Checked = True
                      Teclear(c.txtArea, "77")
                      Teclear(c.txtArea, "9")
                      Teclear(c.txtDestino, "12")
                      estado.Add(c.lblArea.Text & "|" & c.lblDest.Text)
                      c.TabControl1.SelectedIndex = 1
                      Linea(c, "2", "7790003")
                      Linea(c, "1", "555")
                      estado.AddRange(LineasDe(c))
                  End Sub)
        Assert.Equal({"No se pudo encontrar el area solicitada", "No se puede encontrar el articulo ingresado. "}, Mensajes)
        Assert.Equal({"9-Quirófano|12-Sistemas", "2|2|Tuerca 3mm|7790003|103"}, estado)
    End Sub

    <Fact>
    Public Sub Grabar_ConErrorDeLaBase_NoDiceExitoYConservaLasLineas()
        Preparar()
        Dim lineas As List(Of String) = Nothing
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(2)
                      Cabecera(c, "ana", "4", "6")
                      Linea(c, "3", "7790005")
                      ' Dropping the detail table makes the save fail. The test expects only the
                      ' error message, with no success text, and the typed line still on the form.
                      Ejecutar("drop table conteos_detalle")
                      Grabar(c)
                      lineas = LineasDe(c)
                  End Sub)
        Assert.StartsWith("Error al intentar grabar el Remito.", Mensajes.Single())
        Assert.Equal({"150|150|Guantes latex|7790005|105"}, lineas)
    End Sub

    <Fact>
    Public Sub Salir_PreguntaYCierraConSi()
        Preparar()
        Dim abierta As New List(Of Boolean)
        ' Both clicks ask the same question. The first answer, No, keeps the form visible; the
        ' second, Yes, closes it.
        Respuestas.Enqueue(DialogResult.No)
        Respuestas.Enqueue(DialogResult.Yes)
        EnVentana(Sub()
                      Dim c As Contar = Nuevo(1)
                      c.btnSalir.PerformClick()
                      abierta.Add(c.Visible)
                      c.btnSalir.PerformClick()
                      abierta.Add(c.Visible)
                  End Sub)
        Assert.Equal({"Desea Salir de los conteos?.", "Desea Salir de los conteos?."}, Mensajes)
        Assert.Equal({True, False}, abierta)
    End Sub
End Class
