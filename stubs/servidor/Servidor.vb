' Main starts the listener and then sleeps forever, so the process keeps serving, while a caller
' in the same process can call Inicia directly and get the listener back. Inicia must run first,
' because it sets Datos, the folder that every handler reads and writes. Atiende routes each
' request by method and path ending; a Rechazo becomes a 400, and an unknown route becomes a 404.
' Shop and ticket ids are the count of files or folders already there plus one, taken under a lock
' on the module's type. Form bodies are read as Latin-1, so each byte maps to one character.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json.Linq

''' <summary>
''' Stand-in for ZenbeLor's web service (api/sector, api/comercio, api/ticket): an HttpListener on
''' 127.0.0.1 that keeps the shops and tickets it receives in files under its data folder, so a
''' restart keeps them. A refusal is a 400 with a short reason in quotes and underscores.
''' Usage: mono Servidor.exe PORT [DATA_FOLDER]
''' </summary>
Public Module Servidor
    Private Datos As String

    Private Class Rechazo
        Inherits Exception
        Public Sub New(ByVal motivo As String)
            MyBase.New(motivo)
        End Sub
    End Class

    Public Sub Main(ByVal args As String())
        Inicia(Integer.Parse(args(0)), If(args.Length > 1, args(1), "datos"))
        Console.WriteLine("Servidor en http://127.0.0.1:" & args(0) & "/, datos en " & Datos)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Listens on 127.0.0.1:puerto and answers on a thread of its own.</summary>
    Public Function Inicia(ByVal puerto As Integer, ByVal carpeta As String) As HttpListener
        Datos = Path.GetFullPath(carpeta)
        Directory.CreateDirectory(Path.Combine(Datos, "comercios"))
        Directory.CreateDirectory(Path.Combine(Datos, "tickets"))
        Dim escucha As New HttpListener
        escucha.Prefixes.Add("http://127.0.0.1:" & puerto & "/")
        escucha.Start()
        Dim hilo As New Threading.Thread(
            Sub()
                While escucha.IsListening
                    Try
                        Atiende(escucha.GetContext())
                    Catch ex As HttpListenerException
                    End Try
                End While
            End Sub) With {.IsBackground = True}
        hilo.Start()
        Return escucha
    End Function

    Private Sub Atiende(ByVal ctx As HttpListenerContext)
        Dim codigo = 200
        Dim respuesta As String
        Try
            Dim ruta = ctx.Request.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant()
            Dim metodo = ctx.Request.HttpMethod
            If metodo = "GET" AndAlso ruta.EndsWith("/api/sector") Then
                respuesta = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sectores.json"))
            ElseIf metodo = "POST" AndAlso ruta.EndsWith("/api/comercio") Then
                respuesta = AltaComercio(ctx.Request)
            ElseIf metodo = "POST" AndAlso ruta.EndsWith("/api/ticket") Then
                respuesta = GuardaTicket(ctx.Request)
            Else
                codigo = 404
                respuesta = """no_encontrado"""
            End If
        Catch ex As Rechazo
            codigo = 400
            respuesta = """" & ex.Message & """"
        End Try
        Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " -> " & codigo)
        Dim bytes = Text.Encoding.UTF8.GetBytes(respuesta)
        ctx.Response.StatusCode = codigo
        ctx.Response.ContentType = "application/json; charset=utf-8"
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>Stores the shop with the next id and answers it; without email or cif it refuses.</summary>
    Private Function AltaComercio(ByVal req As HttpListenerRequest) As String
        Dim comercio As JObject
        Using lector As New StreamReader(req.InputStream, Text.Encoding.UTF8)
            comercio = JObject.Parse(lector.ReadToEnd())
        End Using
        For Each campo In {"email", "cif"}
            If String.IsNullOrWhiteSpace(CStr(comercio(campo))) Then Throw New Rechazo("falta_el_campo_" & campo)
        Next
        Dim carpeta = Path.Combine(Datos, "comercios")
        SyncLock GetType(Servidor)
            Dim id = Directory.GetFiles(carpeta, "*.json").Length + 1
            comercio("id") = id
            File.WriteAllText(Path.Combine(carpeta, id & ".json"), comercio.ToString())
        End SyncLock
        Return comercio.ToString()
    End Function

    ''' <summary>
    ''' Takes the multipart form of the ticket upload and saves its image and fields in a folder of
    ''' their own under tickets/.
    ''' </summary>
    Private Function GuardaTicket(ByVal req As HttpListenerRequest) As String
        If String.IsNullOrEmpty(req.Headers("Auth")) Then Throw New Rechazo("falta_la_cabecera_Auth")
        Dim campos = LeeFormulario(req)
        Dim comercio As String = Nothing
        If Not campos.TryGetValue("comercio", comercio) OrElse Not File.Exists(Path.Combine(Datos, "comercios", Val(comercio) & ".json")) Then
            Throw New Rechazo("comercio_no_registrado")
        End If
        If Not campos.ContainsKey("usuario") OrElse campos("usuario").Trim() = "" Then Throw New Rechazo("falta_el_usuario")
        Dim carpeta As String
        SyncLock GetType(Servidor)
            carpeta = Path.Combine(Datos, "tickets", (Directory.GetDirectories(Path.Combine(Datos, "tickets")).Length + 1).ToString())
            Directory.CreateDirectory(carpeta)
        End SyncLock
        Dim latin1 = Text.Encoding.GetEncoding(28591)
        Dim lineas As New List(Of String)
        For Each campo In campos
            If campo.Key = "imagen" Then
                File.WriteAllBytes(Path.Combine(carpeta, "imagen"), latin1.GetBytes(campo.Value))
            Else
                lineas.Add(campo.Key & "=" & Text.Encoding.UTF8.GetString(latin1.GetBytes(campo.Value)))
            End If
        Next
        File.WriteAllLines(Path.Combine(carpeta, "campos.txt"), lineas)
        Return """OK"""
    End Function

    ''' <summary>The parts of a multipart/form-data body by name, each byte kept as one character.</summary>
    Private Function LeeFormulario(ByVal req As HttpListenerRequest) As Dictionary(Of String, String)
        Dim campos As New Dictionary(Of String, String)
        Dim tipo = If(req.ContentType, "")
        If Not tipo.Contains("boundary=") Then Return campos
        Dim limite = "--" & tipo.Substring(tipo.IndexOf("boundary=") + 9).Split(";"c)(0).Trim(""""c)
        Dim cuerpo As String
        Using lector As New StreamReader(req.InputStream, Text.Encoding.GetEncoding(28591))
            cuerpo = lector.ReadToEnd()
        End Using
        For Each parte In cuerpo.Split({limite}, StringSplitOptions.None)
            Dim corte = parte.IndexOf(vbCrLf & vbCrLf)
            If corte < 0 Then Continue For
            Dim nombre = Text.RegularExpressions.Regex.Match(parte.Substring(0, corte), "name=""?([^"";]*)").Groups(1).Value
            campos(nombre) = parte.Substring(corte + 4, Math.Max(parte.Length - corte - 6, 0))
        Next
        Return campos
    End Function
End Module
