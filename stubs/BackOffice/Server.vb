' STAND-IN: not the real back-office web server. A small HTTP server on 127.0.0.1 that answers the
' pages the program asks for, computed from the plain data files areas.txt, proveedores.txt and
' articulos.txt (one record a line, fields split by commas), and that keeps the slips it receives
' in remitos.txt in its working folder. Sign-in is not rebuilt: user and password are not checked.
' Run: mono BackOffice.exe [port] [data folder]; the port defaults to the one in src/conteo.xml.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Text

Public Module Server
    Const BASE As String = "/regente/_plugins/"
    Public Const PUERTO As Integer = 8765
    Public Const REMITOS As String = "remitos.txt"

    Private carpeta As String

    Public Sub Main(ByVal args() As String)
        Dim oyente As HttpListener = Iniciar(If(args.Length > 0, CInt(args(0)), PUERTO),
                                             If(args.Length > 1, args(1), AppDomain.CurrentDomain.BaseDirectory))
        Console.WriteLine("Back-office stand-in listening on " & oyente.Prefixes.First())
        Atender(oyente)
    End Sub

    ''' <summary>Starts listening on 127.0.0.1 at the port, with the data files of the folder.</summary>
    Public Function Iniciar(ByVal puerto As Integer, ByVal datos As String) As HttpListener
        carpeta = datos
        Dim oyente As New HttpListener
        oyente.Prefixes.Add("http://127.0.0.1:" & puerto & "/")
        oyente.Start()
        Return oyente
    End Function

    ''' <summary>Answers requests, one at a time, until the listener is stopped.</summary>
    Public Sub Atender(ByVal oyente As HttpListener)
        While oyente.IsListening
            Dim contexto As HttpListenerContext
            Try
                contexto = oyente.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Dim estado As Integer = 200
            Dim cuerpo As String = Responder(contexto.Request, estado)
            Dim bytes() As Byte = New UTF8Encoding(False).GetBytes(cuerpo)
            contexto.Response.StatusCode = estado
            contexto.Response.ContentType = "text/plain; charset=utf-8"
            contexto.Response.ContentLength64 = bytes.Length
            contexto.Response.OutputStream.Write(bytes, 0, bytes.Length)
            contexto.Response.Close()
        End While
    End Sub

    Private Function Responder(ByVal pedido As HttpListenerRequest, ByRef estado As Integer) As String
        Dim q As Specialized.NameValueCollection = pedido.QueryString
        Select Case pedido.Url.AbsolutePath
            Case BASE & "mobile/aPocketArea.php"
                Return Registros(Leer("areas.txt"))
            Case BASE & "mobile/aProveedores.php"
                Return Registros(Leer("proveedores.txt"))
            Case BASE & "mobile/aPocketArticulo.php"
                Return Registros(Leer("articulos.txt").Skip(CInt(q("progreso"))).Take(CInt(q("ventana"))))
            Case BASE & "busqArea.asp"
                Return Buscar(Leer("areas.txt"), 0, q("idArea"))
            Case BASE & "busqArticulo.asp"
                Return Buscar(Leer("articulos.txt"), 2, q("idArticulo"), 3)
            Case BASE & "mobile/dePocket.php"
                Return Recibir(q("cadCabRec"), q("cadDet"))
        End Select
        estado = 404
        Return "No existe: " & pedido.Url.AbsolutePath
    End Function

    Private Function Leer(ByVal archivo As String) As List(Of String())
        Return File.ReadAllLines(Path.Combine(carpeta, archivo), Encoding.UTF8) _
            .Where(Function(l) l.Trim() <> "").Select(Function(l) l.Split(","c)).ToList()
    End Function

    ''' <summary>Every record as its fields joined by commas, each record closed by a pipe.</summary>
    Private Function Registros(ByVal filas As IEnumerable(Of String())) As String
        Return String.Concat(filas.Select(Function(f) String.Join(",", f) & "|"))
    End Function

    ''' <summary>The first record whose field columna equals valor, its first campos fields joined by
    ''' semicolons; empty when there is none.</summary>
    Private Function Buscar(ByVal filas As List(Of String()), ByVal columna As Integer, ByVal valor As String, Optional ByVal campos As Integer = 2) As String
        Dim fila As String() = filas.FirstOrDefault(Function(f) f(columna) = Trim(valor))
        If fila Is Nothing OrElse Trim(valor) = "" Then Return ""
        Return String.Join(";", fila.Take(campos))
    End Function

    ''' <summary>Keeps a slip whose header, reception record and lines all parse into name/value
    ''' pairs, and answers "1;number"; anything else is refused.</summary>
    Private Function Recibir(ByVal cabRec As String, ByVal detalle As String) As String
        Dim cabecera As List(Of String) = Pares(cabRec)
        Dim lineas As List(Of String) = Pares(detalle)
        If cabecera Is Nothing OrElse cabecera.Count <> 2 Then Return "Cabecera o recepcion invalida"
        If lineas Is Nothing OrElse lineas.Count = 0 Then Return "Remito sin lineas validas"
        Dim archivo As String = Path.Combine(Directory.GetCurrentDirectory(), REMITOS)
        Dim numero As Integer = If(File.Exists(archivo), File.ReadAllLines(archivo).Length, 0) + 1
        Dim registro As String = numero & vbTab & String.Join(vbTab, cabecera) & vbTab & String.Join(" / ", lineas)
        File.AppendAllText(archivo, registro & vbLf, Encoding.UTF8)
        Console.WriteLine("Remito " & registro)
        Return "1;" & numero
    End Function

    ''' <summary>Each ";;" record "I,,name,,value,,..." as "name=value name=value ..."; Nothing when
    ''' a record does not parse.</summary>
    Private Function Pares(ByVal cadena As String) As List(Of String)
        Dim resultado As New List(Of String)
        If cadena Is Nothing OrElse cadena = "" Then Return resultado
        For Each registro As String In cadena.Split(New String() {";;"}, StringSplitOptions.None)
            Dim partes() As String = registro.Split(New String() {",,"}, StringSplitOptions.None)
            If partes.Length < 3 OrElse partes.Length Mod 2 = 0 OrElse partes(0) <> "I" Then Return Nothing
            Dim campos As New List(Of String)
            For i As Integer = 1 To partes.Length - 1 Step 2
                If partes(i) = "" Then Return Nothing
                campos.Add(partes(i) & "=" & partes(i + 1))
            Next
            resultado.Add(String.Join(" ", campos))
        Next
        Return resultado
    End Function
End Module
