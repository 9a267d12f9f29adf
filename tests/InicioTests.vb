Imports System.IO

Public Class InicioTests

    Private Shared Function FechaDelSistema() As String
        Return "La fecha del sistema es: " & Today.Day & "/" & Today.Month & "/" & Today.Year
    End Function

    ''' <summary>Runs Menu.Main as the program starts; revisar looks at the window, then Salir.</summary>
    Private Shared Sub Arrancar(ByVal revisar As Action(Of Menu))
        ' Menu.Main does not return until the menu closes, so the check has to run from a timer
        ' started before it. The timer polls every 50 ms until a visible Menu exists.
        EnVentana(
            Sub()
                Dim reloj As New Windows.Forms.Timer With {.Interval = 50}
                AddHandler reloj.Tick,
                    Sub()
                        Dim m As Menu = Application.OpenForms.OfType(Of Menu)().FirstOrDefault()
                        If m IsNot Nothing AndAlso m.Visible Then
                            ' The timer stops before revisar runs, so the check runs once even if
                            ' revisar takes longer than one tick.
                            reloj.Stop()
                            Try
                                revisar(m)
                            Finally
                                ' MenuItem9 is clicked in Finally so that Main returns even when
                                ' revisar throws. A failed assertion therefore cannot leave the
                                ' program running and the test hung.
                                m.MenuItem9.PerformClick()
                            End Try
                        End If
                    End Sub
                reloj.Start()
                Menu.Main()
            End Sub)
    End Sub

    <Fact>
    Public Sub Inicio_CreaLaBaseConSusTablasYLaConservaAlVolverAArrancar()
        NuevaCarpeta()
        Dim fecha As String = Nothing
        Dim menus As String = Nothing
        Dim imagenes As Integer
        Arrancar(Sub(m)
                     fecha = m.lblProgreso.Text
                     menus = String.Join(",", m.MainMenu1.MenuItems.Cast(Of MenuItem).Select(Function(i) i.Text))
                     ' Counts how many of the seven picture boxes ended up with an image after
                     ' startup.
                     imagenes = {m.PictureBox1, m.PictureBox2, m.PictureBox3, m.PictureBox4, m.PictureBox5, m.PictureBox6, m.PictureBox7}.Count(Function(p) p.Image IsNot Nothing)
                 End Sub)
        Assert.Equal(FechaDelSistema(), fecha)
        Assert.Equal("Tarea,Procesos,Ayuda,Salir", menus)
        Assert.Equal(7, imagenes)
        ' On the first start, each table must exist and be empty.
        For Each tabla As String In {"areas", "articulos", "proveedores", "conteos_cabecera", "conteos_detalle"}
            Assert.Equal("0", Filas("select count(*) from " & tabla).Single())
        Next
        ' This row must still be there after the second start, which shows that startup reuses an
        ' existing database instead of recreating it.
        Ejecutar("insert into areas values (4, 'Deposito')")

        Using logo As New Bitmap(30, 20)
            logo.Save(Path.Combine(Carpeta, "logo.png"), Imaging.ImageFormat.Png)
        End Using
        ' Forces collection and finalization of objects left from the first run before conteo.xml
        ' is read and rewritten.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        ' Inserts a logo entry inside the general element. The second start must then show the
        ' 30x20 bitmap in PictureBox1 at its own size.
        File.WriteAllText("conteo.xml", File.ReadAllText("conteo.xml").Replace("</general>", "<logo>logo.png</logo></general>"))
        Dim tamano As Size
        Arrancar(Sub(m) tamano = m.PictureBox1.Image.Size)

        Assert.Equal(New Size(30, 20), tamano)
        Assert.Equal("4|Deposito", Filas("select * from areas", 2).Single())
    End Sub

    <Fact>
    Public Sub RemitoEntrada_Nuevo_LlenaElComboDeProveedoresDesdeLaTabla()
        NuevaCarpeta()
        Dim proveedores As List(Of String) = Nothing
        EnVentana(Sub()
                      Dim m As Menu = AbrirMenu()
                      ' The providers are inserted after the menu is already open, so the combo
                      ' can only show them if it reads the table when Nuevo opens the form.
                      Ejecutar("insert into proveedores values (7, 'Textil Andina')")
                      Ejecutar("insert into proveedores values (3, 'Limpieza Total')")
                      m.MenuItem10.PerformClick()
                      Abierta(Of ContarCriterios)().cmdNuevo.PerformClick()
                      Dim combo As ComboBox = Abierta(Of Contar)().cmbProv
                      ' Collects the displayed texts, then the values at index 0 and 1. The
                      ' expected result lists names in insertion order (7 before 3) and values
                      ' equal to the ids.
                      proveedores = Enumerable.Range(0, combo.Items.Count).Select(Function(i) combo.GetItemText(combo.Items(i))).ToList()
                      proveedores.Add(combo.SelectedValue.ToString())
                      combo.SelectedIndex = 1
                      proveedores.Add(combo.SelectedValue.ToString())
                  End Sub)
        Assert.Equal({"Textil Andina", "Limpieza Total", "7", "3"}, proveedores)
    End Sub
End Class
