Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Threading.Tasks

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: a fresh working folder for the program, its window work on a thread of its own with
''' the program's message boxes answered, the stand-in server, and reads of the local database.
''' </summary>
Public Module Ayuda
    Public ReadOnly Mensajes As New List(Of String)
    Public ReadOnly Respuestas As New Queue(Of DialogResult)
    Public Carpeta As String
    Private oyente As Net.HttpListener

    ''' <summary>A new working folder holding conteo.xml and the stand-in's data files.</summary>
    Public Sub NuevaCarpeta(Optional ByVal conteoXml As String = Nothing)
        Detener()
        funciones.connection.Close()
        If SQL.conn IsNot Nothing Then SQL.conn.Close()
        SQL.conn = Nothing
        Carpeta = Path.Combine(Path.GetTempPath(), "remitos-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Carpeta)
        Dim origen As String = AppDomain.CurrentDomain.BaseDirectory
        For Each archivo As String In {"conteo.xml", "areas.txt", "proveedores.txt", "articulos.txt"}
            File.Copy(Path.Combine(origen, archivo), Path.Combine(Carpeta, archivo))
        Next
        If conteoXml IsNot Nothing Then File.WriteAllText(Path.Combine(Carpeta, "conteo.xml"), conteoXml)
        Directory.SetCurrentDirectory(Carpeta)
    End Sub

    ''' <summary>Starts the stand-in back-office server on the port of the shipped conteo.xml.</summary>
    Public Sub IniciarServidor()
        Detener()
        oyente = Server.Iniciar(Server.PUERTO, Carpeta)
        Dim hilo As New Thread(Sub() Server.Atender(oyente))
        hilo.IsBackground = True
        hilo.Start()
    End Sub

    ''' <summary>An HTTP proxy on 127.0.0.1:puerto that passes one request on to the stand-in server;
    ''' its result is the request lines it got. With cortarEn, a first request gets that many bytes
    ''' of its answer's body before the connection is closed; when that is more than none, the next
    ''' request is passed on whole.</summary>
    Public Function Proxy(ByVal puerto As Integer, Optional ByVal cortarEn As Integer = -1) As Task(Of String)
        Dim escucha As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, puerto)
        escucha.Start()
        Return Task.Run(
            Function()
                Dim lineas As New List(Of String)
                For vez As Integer = If(cortarEn < 0, 1, 0) To If(cortarEn = 0, 0, 1)
                    Using cliente As Net.Sockets.TcpClient = escucha.AcceptTcpClient(), flujo As Net.Sockets.NetworkStream = cliente.GetStream()
                        Dim lector As New StreamReader(flujo)
                        lineas.Add(lector.ReadLine())
                        While lector.ReadLine() <> ""
                        End While
                        Dim cuerpo() As Byte = New Net.WebClient().DownloadData("http://127.0.0.1:" & Server.PUERTO & New Uri(lineas.Last().Split(" "c)(1)).PathAndQuery)
                        Dim cabecera As String = "HTTP/1.1 200 OK" & vbCrLf & "Content-Length: " & cuerpo.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
                        If vez = 0 Then cabecera = "HTTP/1.1 200 OK" & vbCrLf & "Transfer-Encoding: chunked" & vbCrLf & vbCrLf & If(cortarEn > 0, Hex(cortarEn) & vbCrLf, "")
                        flujo.Write(Text.Encoding.ASCII.GetBytes(cabecera), 0, cabecera.Length)
                        flujo.Write(cuerpo, 0, If(vez = 0, cortarEn, cuerpo.Length))
                        If vez = 0 Then
                            ' The rest is announced as a chunk of its own that never comes, and the
                            ' program reads what was sent before it learns of the close.
                            Dim resto() As Byte = Text.Encoding.ASCII.GetBytes(If(cortarEn > 0, vbCrLf, "") & Hex(cuerpo.Length - cortarEn) & vbCrLf)
                            flujo.Write(resto, 0, resto.Length)
                            Thread.Sleep(1000)
                        End If
                    End Using
                Next
                escucha.Stop()
                Return String.Join(vbLf, lineas)
            End Function)
    End Function

    Public Sub Detener()
        If oyente IsNot Nothing Then oyente.Close()
        oyente = Nothing
    End Sub

    ''' <summary>Runs cuerpo on a UI thread of its own, answering each message box with the next of
    ''' Respuestas (OK when none is left) and keeping its text in Mensajes; closes its windows after.</summary>
    Public Sub EnVentana(ByVal cuerpo As Action)
        Dim falla As Exception = Nothing
        Mensajes.Clear()
        Dim hilo As New Thread(
            Sub()
                Dim reloj As New Windows.Forms.Timer With {.Interval = 30}
                AddHandler reloj.Tick, AddressOf Contestar
                reloj.Start()
                Try
                    cuerpo()
                Catch ex As Exception
                    falla = ex
                End Try
                reloj.Stop()
                For Each ventana As Form In Application.OpenForms.Cast(Of Form).ToList()
                    ventana.Dispose()
                Next
            End Sub)
        hilo.SetApartmentState(ApartmentState.STA)
        hilo.Start()
        hilo.Join()
        Respuestas.Clear()
        funciones.connection.Close()
        If falla IsNot Nothing Then Throw New Exception(falla.ToString())
    End Sub

    Private Sub Contestar(ByVal sender As Object, ByVal e As EventArgs)
        For Each ventana As Form In Application.OpenForms
            If ventana.GetType().Name = "MessageBoxForm" AndAlso ventana.Visible AndAlso ventana.DialogResult = DialogResult.None Then
                Mensajes.Add(CStr(ventana.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(ventana)))
                ventana.DialogResult = If(Respuestas.Count > 0, Respuestas.Dequeue(), DialogResult.OK)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>The main window as the program starts it, shown.</summary>
    Public Function AbrirMenu() As Menu
        Dim m As New Menu
        m.Show()
        Return m
    End Function

    ''' <summary>The last opened window of type T.</summary>
    Public Function Abierta(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>A click on any control, as the mouse gives it.</summary>
    Public Sub Pulsar(ByVal control As Control)
        control.GetType().GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>Types texto into the box and presses Enter.</summary>
    Public Sub Teclear(ByVal caja As TextBox, ByVal texto As String)
        caja.Text = texto
        caja.GetType().GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(caja, {New KeyPressEventArgs(ChrW(13))})
    End Sub

    ''' <summary>The rows of a query on the local database, each as its first columnas values
    ''' joined by "|".</summary>
    Public Function Filas(ByVal consulta As String, Optional ByVal columnas As Integer = 1) As List(Of String)
        Dim conexion As New SqlCeConnection
        conexion.ConnectionString = "Data Source=" & funciones.DB
        conexion.Open()
        Dim lector As SqlCeDataReader = New SqlCeCommand(consulta, conexion).ExecuteReader()
        Dim resultado As New List(Of String)
        While lector.Read()
            resultado.Add(String.Join("|", Enumerable.Range(0, columnas).Select(Function(i) Convert.ToString(lector(i)))))
        End While
        lector.Close()
        conexion.Close()
        Return resultado
    End Function

    Public Sub Ejecutar(ByVal sentencia As String)
        Dim conexion As New SqlCeConnection
        conexion.ConnectionString = "Data Source=" & funciones.DB
        conexion.Open()
        Call New SqlCeCommand(sentencia, conexion).ExecuteNonQuery()
        conexion.Close()
    End Sub
End Module
