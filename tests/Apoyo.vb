Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' What the tests share: the program's folder and ZenbeLor.ini, a spool folder of their own named
''' in the registry, the stand-in web service on a free port, printing through stubs/imprime, EMF
''' spool files, and waiting on forms while pumping the message loop.
''' </summary>
Public Module Apoyo
    Public ReadOnly Carpeta As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Ini As String = Path.Combine(Carpeta, "ZenbeLor.ini")
    Public ReadOnly Spool As String = Path.Combine(Carpeta, "spool")
    Public ReadOnly Impresos As String = Path.Combine(Spool, "printed")
    Public ReadOnly Puerto As Integer = PuertoLibre()
    Public ReadOnly Url As String = "http://127.0.0.1:" & Puerto & "/api/"
    Public ReadOnly Datos As String = Path.Combine(Carpeta, "datos")
    Private ReadOnly Formularios As New List(Of ZenbeLorF)
    Private Preparado As Boolean
    Private Vigilante As Timer

    Public Function PuertoLibre() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        PuertoLibre = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>A clean start for each test: no INI, an empty spool folder, the program's shared state as at its start.</summary>
    Public Sub Nuevo()
        If Not Preparado Then
            Preparado = True
            Using clave = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers")
                Dim anterior = clave.GetValue("DefaultSpoolDirectory")
                clave.SetValue("DefaultSpoolDirectory", Spool)
                clave.Flush()
                AddHandler AppDomain.CurrentDomain.DomainUnload,
                    Sub()
                        Using c = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers")
                            If anterior Is Nothing Then c.DeleteValue("DefaultSpoolDirectory") Else c.SetValue("DefaultSpoolDirectory", anterior)
                            c.Flush()
                        End Using
                    End Sub
            End Using
            If Directory.Exists(Datos) Then Directory.Delete(Datos, True)
            Servidor.Servidor.Inicia(Puerto, Datos)
        End If
        ' A minute on, whatever the test left open (a window, a message box) is closed, so that a
        ' broken job makes the test fail instead of hanging in a modal loop.
        If Vigilante IsNot Nothing Then Vigilante.Dispose()
        Vigilante = New Timer With {.Interval = 60000}
        AddHandler Vigilante.Tick,
            Sub()
                Vigilante.Stop()
                For Each abierto In Application.OpenForms.Cast(Of Form)().Where(Function(x) Not TypeOf x Is ZenbeLorF).ToList()
                    abierto.Close()
                Next
            End Sub
        Vigilante.Start()
        ' Earlier widgets stop watching the printers; closing one would end the process.
        For Each f In Formularios
            f.PrinterMon = Nothing
            f.Hide()
        Next
        If Directory.Exists(Spool) Then Directory.Delete(Spool, True)
        Directory.CreateDirectory(Spool)
        File.Delete(Ini)
        ZenbeLorF.CadenaFija.Clear()
        ZenbeLorF.MonitorearSiNo = True
        ZenbeLorF.DesplazamientoL = 0
        ZenbeLorF.DesplazamientoR = 0
        ' Only ZenbeLor.ini points the program at the stand-in web service.
        ZenbeLorF.URLC = Nothing
        ZenbeLorF.URLT = Nothing
        ZenbeLorF.URLR = Nothing
        ZenbeLorF.URLIns = Nothing
    End Sub

    ''' <summary>
    ''' Points the registry, and so the spooler, at another spool folder. The key is only held for the
    ''' moment, as Mono's registry fails a key that stays open while the spooler's thread closes it.
    ''' </summary>
    Public Sub CarpetaDelSpooler(ByVal carpeta As String)
        Using clave = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers")
            clave.SetValue("DefaultSpoolDirectory", carpeta)
            clave.Flush()
        End Using
    End Sub

    ''' <summary>ZenbeLor.ini with the stand-in web service's addresses and these lines.</summary>
    Public Sub EscribeIni(ParamArray lineas As String())
        File.WriteAllLines(Ini, {"[Definicion]", "URLC=" & Url & "sector/", "URLT=" & Url & "ticket/", "URLR=" & Url & "comercio/", "URLIns=" & Url & "comercio/@@@?cuotaactiva=0"}.Concat(lineas))
    End Sub

    ''' <summary>Starts the widget as the program does, with ZenbeLor.ini holding these lines.</summary>
    Public Function Arranca(ParamArray lineas As String()) As ZenbeLorF
        EscribeIni(lineas)
        Return Abre()
    End Function

    Public Function Abre() As ZenbeLorF
        Dim f As New ZenbeLorF
        Formularios.Add(f)
        f.Show()
        Bombea(Function() False, 0.5)
        Return f
    End Function

    Public Function LeeIni(ByVal clave As String) As String
        Return File.ReadAllLines(Ini).Where(Function(l) l.StartsWith(clave & "=")).Select(Function(l) l.Substring(clave.Length + 1)).FirstOrDefault()
    End Function

    ''' <summary>Pumps the message loop until the condition holds or the time runs out.</summary>
    Public Function Bombea(ByVal condicion As Func(Of Boolean), Optional ByVal segundos As Double = 20) As Boolean
        Dim limite = Date.Now.AddSeconds(segundos)
        Do
            Application.DoEvents()
            If condicion() Then Return True
            Threading.Thread.Sleep(50)
        Loop While Date.Now < limite
        Return False
    End Function

    ''' <summary>
    ''' Once an open form of type T meets the condition, runs the action on it. A timer does it, so
    ''' it also runs inside a modal dialog's own loop.
    ''' </summary>
    Public Sub Cuando(Of T As Form)(ByVal condicion As Func(Of T, Boolean), ByVal accion As Action(Of T))
        Dim reloj As New Timer With {.Interval = 100}
        AddHandler reloj.Tick,
            Sub()
                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso condicion(x))
                If f Is Nothing Then Return
                reloj.Stop()
                accion(f)
            End Sub
        reloj.Start()
    End Sub

    ''' <summary>The next message box shown: its text is kept and it is closed.</summary>
    Public Function Mensaje() As Func(Of String)
        Dim texto As String = Nothing
        Cuando(Of Form)(Function(m) m.GetType().Name = "MessageBoxForm",
            Sub(m)
                texto = CStr(m.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m))
                m.Close()
            End Sub)
        Return Function() texto
    End Function

    ''' <summary>Prints the data as a job through stubs/imprime to the first monitored printer; gives the job's number.</summary>
    Public Function Imprime(ByVal datos As Byte()) As String
        Dim raiz = Carpeta
        While Not File.Exists(Path.Combine(raiz, "stubs", "imprime"))
            raiz = Path.GetDirectoryName(raiz.TrimEnd("/"c))
        End While
        Dim fichero = Path.GetTempFileName()
        File.WriteAllBytes(fichero, datos)
        Dim impresora = Drawing.Printing.PrinterSettings.InstalledPrinters.Cast(Of String)().First(Function(p) p.ToUpper <> "NOZENBELOR")
        Dim info As New ProcessStartInfo("bash", String.Format("""{0}"" ""{1}"" ""{2}""", Path.Combine(raiz, "stubs", "imprime"), fichero, impresora)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(info)
            Imprime = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
        End Using
        File.Delete(fichero)
    End Function

    Public Function Impreso(ByVal trabajo As String) As Boolean
        Return File.Exists(Path.Combine(Impresos, trabajo & ".SPL"))
    End Function

    Public Function Retenido(ByVal trabajo As String) As Boolean
        Return File.Exists(Path.Combine(Spool, trabajo & ".SPL"))
    End Function

    ''' <summary>An EMF spool file with one page per list of rectangles, each an EMR_POLYGON16 filled black.</summary>
    Public Function SpoolEmf(ParamArray paginas As Rectangle()()) As Byte()
        Dim sal As New MemoryStream
        Dim w As New BinaryWriter(sal)
        For Each v In {&H10000, 16, 0, 0}
            w.Write(v)
        Next
        For Each pagina In paginas
            Dim datos = Emf(pagina)
            w.Write(12) ' EMRI_METAFILE_DATA
            w.Write(datos.Length)
            w.Write(datos)
        Next
        Return sal.ToArray()
    End Function

    Private Function Emf(ByVal rectangulos As Rectangle()) As Byte()
        Dim registros As New MemoryStream
        Dim r As New BinaryWriter(registros)
        For Each v In {37, 12, &H80000004} ' EMR_SELECTOBJECT BLACK_BRUSH
            r.Write(v)
        Next
        For Each q In rectangulos
            For Each v In {86, 44, q.Left, q.Top, q.Right, q.Bottom, 4} ' EMR_POLYGON16
                r.Write(v)
            Next
            For Each p In {q.Location, New Point(q.Right, q.Top), New Point(q.Right, q.Bottom), New Point(q.Left, q.Bottom)}
                r.Write(CShort(p.X))
                r.Write(CShort(p.Y))
            Next
        Next
        For Each v In {14, 20, 0, 16, 20} ' EMR_EOF
            r.Write(v)
        Next
        Dim sal As New MemoryStream
        Dim h As New BinaryWriter(sal)
        ' EMR_HEADER: a 400x600 page on a 96 dpi device; nHandles 1 and sReserved 0 as one Integer
        For Each v In {1, 88, 0, 0, 399, 599, 0, 0, 10583, 15875, &H464D4520, &H10000, 88 + CInt(registros.Length), rectangulos.Length + 3, 1, 0, 0, 0, 1024, 768, 271, 203}
            h.Write(v)
        Next
        h.Write(registros.ToArray())
        Return sal.ToArray()
    End Function
End Module
