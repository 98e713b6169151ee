Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Printing


Public Class ZenbeLorF
    ''' <summary>
    ''' MenuOcultar and MenuActivar are positions in ContextMenu.MenuItems. CreateContextMenu
    ''' inserts items at these indexes. Ocultar, InicializaCaptura, Load and ZenbeLorF_Shown find
    ''' the hide and capture items by these numbers, so the insertion order must stay in step with
    ''' them.
    ''' </summary>
    Private Const MenuOcultar As Integer = 0
    Private Const MenuActivar As Integer = 1
    Private ContextMenu As New ContextMenu()
    ''' <summary>
    ''' Load replaces this start value with the spooler's DefaultSpoolDirectory. PrinterMon_JobAdded
    ''' searches that folder for .SPL files, and ShowModalForm and ShowModalMas prefix spool file
    ''' names with it.
    ''' </summary>
    Dim ruta As String = My.Application.Info.DirectoryPath
    ''' <summary>
    ''' Holds the last window position written to ZenbeLor.ini. The timer compares it with Location
    ''' and writes to the ini only when the two differ.
    ''' </summary>
    Dim QuePos = New Point
    Dim res As Integer
    ''' <summary>
    ''' One shared buffer for every GetPrivateProfileString call. The constructor gives it a
    ''' capacity of 500. Each read overwrites it, so each value is taken from it right after its own
    ''' call.
    ''' </summary>
    Dim sb As Text.StringBuilder
    Dim JobObj As PrinterQueueWatch.PrintJob
    ''' <summary>
    ''' Root of the drive the program started from. CheckUSB_Elapsed ends the process as soon as
    ''' this root no longer exists.
    ''' </summary>
    Dim DirCarga = IO.Path.GetPathRoot(New IO.FileInfo(Application.StartupPath).FullName)
    Public IDUsuario As String = "02"
    Public RutaJob As String = ""
    ''' <summary>
    ''' A byte size read from the NoPrint key. A job whose JobSize equals it is released untouched,
    ''' and spool files of exactly this size are never chosen.
    ''' </summary>
    Public NoPrint As Integer = 0
    Public Shared oImageFormat As System.Drawing.Imaging.ImageFormat
    Public WithEvents PrinterMon As New PrinterQueueWatch.PrinterMonitorComponent

#Region "Plus"
    ''' <summary>
    ''' Decides whether new print jobs are intercepted. It is loaded from ActivarCaptura, toggled by
    ''' Activar_Click and checked at the start of each JobAdded event.
    ''' </summary>
    Public Shared MonitorearSiNo = True
    Public Shared IDComercio As String = "01"
    Public Shared IDSector As String = "02"
    Public Shared Localidad As String = "03"
    Public Shared NombreSector As String = "04"
    ''' <summary>
    ''' Load maps this text to oImageFormat. On a first run the ini key is missing, so "png" stays
    ''' and Png is chosen. The default written to the ini is "1", which maps to Jpeg on the next
    ''' start.
    ''' </summary>
    Public Shared TipoGraph As String = "png"
    Public Shared DesplazamientoL As Integer = 0
    Public Shared DesplazamientoR As Integer = 0
    ''' <summary>
    ''' Built in Load from CadenaFija, a comma-separated list of character codes. For example
    ''' "72,73" gives "HI", which is then written to Directo.txt.
    ''' </summary>
    Public Shared CadenaFija As New Text.StringBuilder
    Public Shared URLC As String = "https://ws.tickets.example/phototicket/web/app_dev.php/api/sector/"
    Public Shared URLT As String = "https://ws.tickets.example/phototicket/web/app_dev.php\api\ticket\"
    Public Shared URLR As String = "https://ws.tickets.example/phototicket/web/app_dev.php/api/comercio\"
    Public Shared URLIns As String = "https://ws.tickets.example/phototicket/web/app_dev.php/api/comercio/@@@?cuotaactiva=0"
    ''' <summary>
    ''' Encriptar and Desencriptar both derive their TripleDES key as the MD5 hash of myKey's UTF-16
    ''' bytes, so the two only round-trip with the same myKey.
    ''' </summary>
    Public Shared hashmd5 As New MD5CryptoServiceProvider
    Public Shared myKey As String = "<ENCRYPTION_KEY>"
    ''' <summary>
    ''' The Ticket window. Load creates one before any job arrives, so its Visible flag can be read
    ''' in JobAdded. ShowModalForm replaces it for each new dialog, and ShowModalMas reuses the open
    ''' one.
    ''' </summary>
    Public Respuesta As Ticket
    ''' <summary>
    ''' Registration dialog, shown only by the constructor when the ini has no Comercio value.
    ''' </summary>
    Public RegistroF As ECOInicio



#Region "Función para ocultar el mensaje al moverum mensaje"
    ' controlar el movimiento del formulario sin borde
    Const HTCLIENT = 1
    Const HTCAPTION = 2
    Const WM_NCHITTEST = &H84
    Const WM_LBUTTONUP = &H202

    ''' <summary>
    ''' Lets the borderless form be dragged from anywhere. The base handler runs first so m.Result
    ''' holds the default hit-test answer, then a client-area hit is reported as a caption hit. Any
    ''' exception is swallowed.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            MyBase.WndProc(m)
            If m.Msg = WM_NCHITTEST Then
                If m.Result = New IntPtr(HTCLIENT) Then m.Result = New IntPtr(HTCAPTION)
            End If
        Catch
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Reads the four service URLs from the Definicion section of ZenbeLor.ini, passing each
    ''' field's current value as the default. A missing key therefore leaves that URL as it is. Then
    ''' it loads the Comercio id, or registers one through ECOInicio when none is stored.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' 500 characters is the most any ini value can return here; the API truncates longer
        ' values.
        sb = New Text.StringBuilder(500)
        'Direcciones del servicio web; si no están en el ini se quedan las de arriba
        GetPrivateProfileString("Definicion", "URLC", URLC, sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        URLC = sb.ToString
        GetPrivateProfileString("Definicion", "URLT", URLT, sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        URLT = sb.ToString
        GetPrivateProfileString("Definicion", "URLR", URLR, sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        URLR = sb.ToString
        GetPrivateProfileString("Definicion", "URLIns", URLIns, sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        URLIns = sb.ToString
        ' res is the count of characters copied, so 0 means the key is absent or empty.
        res = GetPrivateProfileString("Definicion", "Comercio", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            'Creamos el registro
            IDComercio = -1
            RegistroF = New ECOInicio
            RegistroF.ShowDialog(Me)
            If IDComercio <> -1 Then
                ' Persists the sector, name, locality and id that ECOInicio left in the shared
                ' fields.
                WritePrivateProfileString("Definicion", "Sector", IDSector, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
                WritePrivateProfileString("Definicion", "NombreSector", NombreSector, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
                WritePrivateProfileString("Definicion", "Localidad", Localidad, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
                WritePrivateProfileString("Definicion", "Comercio", IDComercio.ToString(), My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
                Dim tmpURLIns As String = URLIns
                Dim textVBS As String
                Try
                    ' The @@@ placeholder in URLIns becomes the commerce id. For example, id 57
                    ' yields "comercio/57?cuotaactiva=0" at the end of the URL.
                    tmpURLIns = tmpURLIns.Replace("@@@", IDComercio.ToString)
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                End Try
                ' The script's own @@@ placeholder is replaced by that full URL, and the script is
                ' rewritten as ASCII. This happens only on the registration path.
                textVBS = My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & "\ZenbeLorIns.vbs").Replace("@@@", tmpURLIns)
                My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\ZenbeLorIns.vbs", textVBS, False, System.Text.Encoding.ASCII)

            End If

        Else
            ' Already registered: the id comes straight from the ini.
            IDComercio = sb.ToString
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Each setting follows one pattern: read the key, and if it is missing write a default,
    ''' otherwise parse it into its field. When a key is missing the field keeps its initial value,
    ''' not the written default. For example, DesplazamientoL stays 0 in memory while 130 is written
    ''' for the next start.
    ''' </summary>
    Private Sub ZenbeLorF_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' Making white the transparency key turns every white area of the form see-through.
        Me.TransparencyKey = Color.White
        Me.BackColor = Color.White

        ' The designer location is the default when the ini holds no position.
        QuePos = Me.Location

        'Buscamos la posición que tiene y si no existe que la crea por defecto
        res = GetPrivateProfileString("Definicion", "PosicionX", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "PosicionX", QuePos.X.ToString, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            ' Integer.Parse throws on a non-numeric value, and Load does not catch it.
            QuePos.X = Integer.Parse(sb.ToString())
        End If
        res = GetPrivateProfileString("Definicion", "PosicionY", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "PosicionY", QuePos.Y.ToString, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            QuePos.Y = Integer.Parse(sb.ToString())
        End If
        Me.Location = QuePos

        Respuesta = New Ticket
        Respuesta.SvcControl("START")

        ' The menu has to exist before InicializaCaptura and the Visualizar check, because both
        ' index into MenuItems.
        CreateContextMenu()
        Dim regKey As Microsoft.Win32.RegistryKey
        ' The spooler's own folder is where the .SPL files searched in JobAdded appear.
        regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers")
        ruta = CStr(regKey.GetValue("DefaultSpoolDirectory"))
        regKey.Close()
#Region "Plus"


        res = GetPrivateProfileString("Definicion", "Sector", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "Sector", "01", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            IDSector = sb.ToString
        End If
        res = GetPrivateProfileString("Definicion", "Localidad", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "Localidad", "01", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            Localidad = sb.ToString
        End If
        'Fichero graph
        res = GetPrivateProfileString("Definicion", "TipoGraph", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "TipoGraph", "1", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            TipoGraph = sb.ToString
        End If
        ' A "." is added so a stored value such as "png" matches an extension label. Any other
        ' value, including the ini default "1", falls to Jpeg.
        Select Case "." & TipoGraph.ToLower()
            Case ".jpg", ".jpeg"
                oImageFormat = Drawing.Imaging.ImageFormat.Jpeg
            Case ".png"
                oImageFormat = Drawing.Imaging.ImageFormat.Png
            Case ".bmp"
                oImageFormat = Drawing.Imaging.ImageFormat.Bmp
            Case ".gif"
                oImageFormat = Drawing.Imaging.ImageFormat.Gif
            Case ".tif", ".tiff"
                oImageFormat = Drawing.Imaging.ImageFormat.Tiff
            Case ".ico", ".icon"
                oImageFormat = Drawing.Imaging.ImageFormat.Icon
            Case ".emf"
                oImageFormat = Drawing.Imaging.ImageFormat.Emf
            Case ".exif"
                oImageFormat = Drawing.Imaging.ImageFormat.Exif
            Case ".wmf"
                oImageFormat = Drawing.Imaging.ImageFormat.Wmf
            Case Else
                oImageFormat = Drawing.Imaging.ImageFormat.Jpeg
        End Select

        'Activamos monitorear o no al start
        res = GetPrivateProfileString("Definicion", "ActivarCaptura", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "ActivarCaptura", "1", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            ' Only the exact text "1" turns capture on; any other stored value turns it off.
            MonitorearSiNo = sb.ToString = "1"
        End If

        InicializaCaptura()

        res = GetPrivateProfileString("Definicion", "Visualizar", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "Visualizar", "1", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            ' Only "0" marks the form as hidden. The menu text set here is what ZenbeLorF_Shown
            ' checks.
            If sb.ToString = "0" Then
                ContextMenu.MenuItems(MenuOcultar).Text = "Visualizar"
            End If
        End If

        'Leemos el contador del fichero para saber cual es el archivo correcto
        res = GetPrivateProfileString("Definicion", "NoPrint", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "NoPrint", "0", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            NoPrint = Integer.Parse(sb.ToString())
        End If
        'Leemos el Desplazamiento del fichero y si no existe lo ponemos
        res = GetPrivateProfileString("Definicion", "DesplazamientoL", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "DesplazamientoL", "130", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            DesplazamientoL = Integer.Parse(sb.ToString())
        End If
        res = GetPrivateProfileString("Definicion", "DesplazamientoR", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "DesplazamientoR", "0", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            DesplazamientoR = Integer.Parse(sb.ToString())
        End If
        Try
            ' Directo.txt is a relative path, so it lives in the current working directory. It is
            ' deleted at each start and recreated only when CadenaFija is set. SendToPrint prints
            ' this same file.
            IO.File.Delete("Directo.txt")
        Catch
        End Try
        'Leemos la cadena que queremos que este fijada en un archivo <descripción>,###,##,26
        res = GetPrivateProfileString("Definicion", "CadenaFija", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "CadenaFija", "", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            ' Each comma-separated token goes through Val, then Chr. A non-numeric token gives Val
            ' 0 and so Chr(0).
            Dim Tmp = sb.ToString.Split(",")
            For f As Integer = 0 To Tmp.Length - 1
                CadenaFija.Append(Chr(Val(Tmp(f))))
            Next
            Try
                IO.File.WriteAllText("Directo.txt", CadenaFija.ToString())
            Catch
            End Try
        End If


        'Nombre Comercio
        res = GetPrivateProfileString("Definicion", "NombreSector", "", sb, sb.Capacity, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        If res = 0 Then
            WritePrivateProfileString("Definicion", "NombreSector", "01", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        Else
            NombreSector = sb.ToString
        End If

#End Region

        ''''''''' MADRE MIA DE CUANTAS FORMAS HE PROBADO
        PrinterMon.MonitorPrinterChangeEvent = False
        PrinterMon.MonitorJobAddedEvent = True
        PrinterMon.MonitorJobDeletedEvent = False
        PrinterMon.MonitorJobSetEvent = False
        PrinterMon.MonitorJobWrittenEvent = False

        For Each Impresoras As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            ' A printer named NOZENBELOR, in any letter case, is never watched, so jobs sent to it
            ' are not captured.
            If Impresoras.ToUpper <> "NOZENBELOR" Then
                PrinterMon.AddPrinter(Impresoras)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Assigning the WithEvents field detaches JobAdded from the old component. The field is then
    ''' cleared after 500 ms and the tray icon is disposed. End in Finally terminates the process
    ''' even if any of these steps throws.
    ''' </summary>
    Private Sub Salida()
        Try
            PrinterMon = New PrinterQueueWatch.PrinterMonitorComponent()
            System.Threading.Thread.Sleep(500)
            PrinterMon = Nothing

            Me.NotifyIcon1.Dispose()

        Catch ex As Exception
            Console.WriteLine(ex.Message)
        Finally
            End
        End Try

    End Sub
#Region "Eventos"
    'Evento para desasignar la impresora
    Private Sub ZenbeLor_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Salida()
    End Sub

    'Evento para desasignar la impresora
    Private Sub DesInstalar_Click(sender As Object, e As EventArgs)
        ' Starts msiexec without waiting for it, then shuts the program down through Salida.
        If MessageBox.Show("¿Desea eliminar Zenbelor?", "!Atención!", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            Shell("msiexec /uninstall {D091C181-1CD0-4FAE-9397-AD0F627ECF9F}", AppWinStyle.MinimizedFocus, False, -1)
            Salida()
        End If
    End Sub

    'Salimos de la aplicación
    Private Sub Salir_Click(sender As Object, e As EventArgs) Handles Salir.Click
        ' Salida, and with it the tray icon disposal, runs only when the button is hidden. End
        ' follows in both cases.
        If Salir.Visible = False Then
            Salida()
        End If
        End
    End Sub
    'Activa o desactiva la monitorización
    Private Sub Activar_Click(sender As Object, e As EventArgs) Handles Activar.Click
        ' The new state is saved and the button and menu are refreshed. Jobs already paused are
        ' not affected.
        MonitorearSiNo = Not MonitorearSiNo
        WritePrivateProfileString("Definicion", "ActivarCaptura", IIf(MonitorearSiNo, "1", "0"), My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        InicializaCaptura()
    End Sub
    'Ocultar el icono
    Private Sub Ocultar_Click(sender As Object, e As EventArgs)
        Ocultar()
    End Sub
    'Ocultamos el formulario y lo habilitamos
    Private Sub Ocultar()
        ' Toggles the form's visibility and saves it to Visualizar. It also swaps the menu text
        ' that ZenbeLorF_Shown later uses as the hidden marker.
        If Me.Visible Then
            Me.Hide()
            WritePrivateProfileString("Definicion", "Visualizar", "0", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
            ContextMenu.MenuItems(MenuOcultar).Text = "Visualizar"
        Else
            Me.Show()
            WritePrivateProfileString("Definicion", "Visualizar", "1", My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
            ContextMenu.MenuItems(MenuOcultar).Text = "Ocultar"
        End If
    End Sub
#End Region

    Private Sub ZenbeLorF_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' A form cannot stay hidden from Load, so hiding waits until the first Shown event when
        ' Visualizar was 0.
        If ContextMenu.MenuItems(MenuOcultar).Text = "Visualizar" Then
            Me.Hide()
        End If
    End Sub

    'Activar captura o no dependiendo de los permisos
    Private Sub InicializaCaptura()
        ' A red image with "Activar" means capture is off; a green image with "Desactivar" means
        ' it is on.
        Try
            If Not MonitorearSiNo Then
                Activar.BackgroundImage = My.Resources.boton_redondo_rojo
                ContextMenu.MenuItems(MenuActivar).Text = "Activar"
            Else
                Activar.BackgroundImage = My.Resources.boton_cuadrado_verde
                ContextMenu.MenuItems(MenuActivar).Text = "Desactivar"
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    'Pulsación MENU con botón derecho del ratón
    Public Sub CreateContextMenu()
        ' Items go at indexes 0, 1, 3 and 5, with separators filling 2 and 4, so MenuOcultar and
        ' MenuActivar keep pointing at the hide and capture items.
        ContextMenu.MenuItems.Add(MenuOcultar, New MenuItem("Ocultar", AddressOf Ocultar_Click))
        ContextMenu.MenuItems.Add(MenuActivar, New MenuItem("Desactivar", AddressOf Activar_Click))
        ContextMenu.MenuItems.Add("-")
        ContextMenu.MenuItems.Add(3, New MenuItem("Desinstalar", AddressOf DesInstalar_Click))
        ContextMenu.MenuItems.Add("-")
        ContextMenu.MenuItems.Add(5, New MenuItem("Salir", AddressOf Salir_Click))
        NotifyIcon1.Text = "Gestión de Tickets Zenbelor"
        NotifyIcon1.ContextMenu = ContextMenu

        'Si necesita monitorizar las entradas activar
        Dim autoImpresoras As Double = 1000


        Dim CheckUSBTimer As Timers.Timer
        ' A System.Timers.Timer ticks every 1000 ms on a pool thread, not on the UI thread.
        CheckUSBTimer = New Timers.Timer(autoImpresoras)
        AddHandler CheckUSBTimer.Elapsed, AddressOf CheckUSB_Elapsed
        CheckUSBTimer.Start()

    End Sub

    ''' <summary>
    ''' On each tick the process ends if the start drive's root is gone. Otherwise the window
    ''' position is saved whenever the form has moved, so a drag reaches the ini within about a
    ''' second.
    ''' </summary>
    Private Sub CheckUSB_Elapsed(sender As Object, e As Timers.ElapsedEventArgs)

        If Not Directory.Exists(DirCarga) Then
            End
        End If

        If QuePos <> Me.Location Then
            QuePos = Me.Location
            WritePrivateProfileString("Definicion", "PosicionX", QuePos.X.ToString, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
            WritePrivateProfileString("Definicion", "PosicionY", QuePos.Y.ToString, My.Application.Info.DirectoryPath & "\ZenbeLor.ini")
        End If
    End Sub

    ''' <summary>
    ''' Asks the shell to apply its "print" verb to Directo.txt in a hidden window, then waits until
    ''' the started process is idle.
    ''' </summary>
    Private Sub SendToPrint()
        Dim p As Process
        Dim ps As ProcessStartInfo
        ps = New ProcessStartInfo()

        ps.Verb = "print"
        ps.FileName = "Directo.txt"
        ps.CreateNoWindow = True
        ps.WindowStyle = ProcessWindowStyle.Hidden
        p = New Process
        p.StartInfo = ps
        p.Start()
        p.WaitForInputIdle()
    End Sub

    'ShowMODALS
    Public Sub ShowModalForm()
        Respuesta = New Ticket
        Respuesta.JobObj = JobObj
        Respuesta.Origen = Me
        Respuesta.RutaJob = ruta & "\" & RutaJob
        Respuesta.Text = "Ticket: " & JobObj.JobId.ToString

        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(AddressOf Me.ShowModalForm))
        Else
            If IsNothing(RutaJob) Then
                Respuesta.RutaJob = ruta & "\" & RutaJob
            End If
            ' ShowDialog blocks until the ticket is closed. While it is open, Visible is true, so
            ' JobAdded routes new jobs to ShowModalMas.
            Respuesta.ShowDialog(Me)
        End If
    End Sub
    ''' <summary>
    ''' Passes a new job and its spool path to the already open Ticket through NuevoTrabajo, running
    ''' on the UI thread.
    ''' </summary>
    Public Sub ShowModalMas()
        Respuesta.JobObj = JobObj
        Respuesta.Origen = Me
        Respuesta.RutaJob = ruta & "\" & RutaJob
        Respuesta.Text = "Ticket: " & JobObj.JobId.ToString

        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(AddressOf Me.ShowModalMas))
        Else
            Respuesta.NuevoTrabajo(ruta & "\" & RutaJob, JobObj)
        End If
    End Sub

    '''''' Evento retornado por el Componente por cada Job
    Private Sub PrinterMon_JobAdded(ByVal sender As Object, ByVal e As PrinterQueueWatch.PrintJobEventArgs) Handles PrinterMon.JobAdded
        ' From here on WinForms stops raising errors when any control is touched from a non-UI
        ' thread. That covers the timer's read of Location as well.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        Try
            Dim Trabajo = e.PrintJob
            '' Aquí ya tenemos el Job Completo
            If MonitorearSiNo Then


                JobObj = e.PrintJob

                'Extraemos el Archivo de spl
                Trabajo.Paused = True
                RutaJob = ""
                '' Le damos 15 como máximo para la palomita
                For x = 0 To 30

                    Console.Write(x)
                    ' A candidate is a file with the exact extension ".SPL", written within 1 s of
                    ' the job's submit time. Its name must contain the JobId or its size must
                    ' equal JobSize, and its size must differ from NoPrint. Candidates are ordered
                    ' oldest first. For example, submitted at 10:00:00.400 and written at
                    ' 10:00:01.200 is 800 ms apart and passes.
                    Dim NoOrder = From Fil In Directory.EnumerateFiles(ruta) _
                            Select Archivo = Fil, fileCreationTime = IO.File.GetLastWriteTime(Fil) _
                            Let MSize = My.Computer.FileSystem.GetFileInfo(Archivo).Length _
                            Let Nombre = System.IO.Path.GetFileName(Archivo) _
                    Where Math.Abs((fileCreationTime - e.PrintJob.Submitted).TotalMilliseconds) < 1000 And System.IO.Path.GetExtension(Archivo) = ".SPL" And (Nombre.Contains(e.PrintJob.JobId.ToString) Or e.PrintJob.JobSize = MSize) And MSize <> NoPrint _
                                    Order By fileCreationTime _
                                    Select System.IO.Path.GetFileName(Archivo)

                    ' A job whose size equals NoPrint is resumed at once and gets no ticket.
                    If e.PrintJob.JobSize <> NoPrint Then

                        If (NoOrder.Count > 0) Then


                            RutaJob = NoOrder.ElementAtOrDefault(0)

                            ' The query is lazy, so Count and ElementAtOrDefault each rescan the
                            ' folder. A file that vanishes between the two scans gives Nothing,
                            ' which triggers one more search after 5 s.
                            If IsNothing(RutaJob) Then
                                System.Threading.Thread.Sleep(5000)
                                NoOrder = From Fil In Directory.EnumerateFiles(ruta) _
                                    Select Archivo = Fil, fileCreationTime = IO.File.GetLastWriteTime(Fil) _
                                    Let MSize = My.Computer.FileSystem.GetFileInfo(Archivo).Length _
                                    Let Nombre = System.IO.Path.GetFileName(Archivo) _
                                    Where Math.Abs((fileCreationTime - e.PrintJob.Submitted).TotalMilliseconds) < 1000 And System.IO.Path.GetExtension(Archivo) = ".SPL" And (Nombre.Contains(e.PrintJob.JobId.ToString) Or e.PrintJob.JobSize = MSize) And MSize <> NoPrint _
                                            Order By fileCreationTime _
                                            Select System.IO.Path.GetFileName(Archivo)
                                Console.WriteLine(NoOrder)
                                RutaJob = NoOrder.ElementAtOrDefault(0)
                            End If

                            '' Llamamos a VB para iniciar la ventana del Ticket
                            If Not (Respuesta.Visible) Then
                                ShowModalForm()
                            Else
                                ShowModalMas()
                            End If
                            Exit For
                        Else
                            System.Threading.Thread.Sleep(500)
                        End If
                    Else
                        Trabajo.Paused = False
                        Exit Sub
                    End If

                Next
                'Sin fichero de spool no hay ticket: el trabajo se suelta para que se imprima
                If RutaJob = "" Then Trabajo.Paused = False

            End If
            Trabajo = Nothing


        Catch ex As Exception
            ' Any exception is shown in a message box; a job paused before the error stays paused.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empty or whitespace text gives "". Otherwise the UTF-8 bytes are encrypted with TripleDES in
    ''' ECB mode under the 16-byte MD5 key, using the provider's default padding, and the result is
    ''' returned as Base64.
    ''' </summary>
    Public Shared Function Encriptar(ByVal texto As String) As String
        Dim Proveedor As New TripleDESCryptoServiceProvider

        If Trim(texto) = "" Then
            Return ""
        End If

        Proveedor.Key = hashmd5.ComputeHash((New System.Text.UnicodeEncoding).GetBytes(myKey))
        Proveedor.Mode = CipherMode.ECB

        Dim encrypt As ICryptoTransform = Proveedor.CreateEncryptor()
        Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(texto)

        Return Convert.ToBase64String(encrypt.TransformFinalBlock(buffer, 0, buffer.Length))
    End Function

    ''' <summary>
    ''' The inverse of Encriptar. Text that is not Base64 makes FromBase64String throw, and a
    ''' mismatched key or corrupted data normally fails in TransformFinalBlock.
    ''' </summary>
    Public Shared Function Desencriptar(ByVal texto As String) As String
        Dim Proveedor As New TripleDESCryptoServiceProvider

        If Trim(texto) = "" Then
            Return ""
        End If

        Proveedor.Key = hashmd5.ComputeHash((New System.Text.UnicodeEncoding).GetBytes(myKey))
        Proveedor.Mode = CipherMode.ECB

        Dim decrypt As ICryptoTransform = Proveedor.CreateDecryptor()
        Dim buffer() As Byte = Convert.FromBase64String(texto)

        Return System.Text.Encoding.UTF8.GetString(decrypt.TransformFinalBlock(buffer, 0, buffer.Length))
    End Function

    ''' <summary>
    ''' Replaces the monitor with a new one configured exactly as in Load, so printers installed
    ''' since start-up are watched too. Assigning the WithEvents field rehooks PrinterMon_JobAdded
    ''' to the new instance.
    ''' </summary>
    Public Sub Reactualiza()
        Try
            If PrinterMon IsNot Nothing Then PrinterMon.Dispose()
            PrinterMon = New PrinterQueueWatch.PrinterMonitorComponent()
            PrinterMon.MonitorPrinterChangeEvent = False
            PrinterMon.MonitorJobAddedEvent = True
            PrinterMon.MonitorJobDeletedEvent = False
            PrinterMon.MonitorJobSetEvent = False
            PrinterMon.MonitorJobWrittenEvent = False
            For Each Impresoras As String In Drawing.Printing.PrinterSettings.InstalledPrinters
                If Impresoras.ToUpper <> "NOZENBELOR" Then
                    PrinterMon.AddPrinter(Impresoras)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Returns True only if a stream to a fixed public web page opens. Any exception gives False,
    ''' and the call blocks until the request finishes or fails.
    ''' </summary>
    Public Function IsInternetConnected() As Boolean
        Try

            Using OurWebClient As New System.Net.WebClient()
                Using OurStream As IO.Stream = OurWebClient.OpenRead("http://www.google.com")
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

End Class
