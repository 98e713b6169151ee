Imports System.IO

''' <summary>
''' Stand-in for the Windows print spooler as PrinterQueueWatch and System.Printing see it. A job is
''' a pair of files in the spool folder that the registry value DefaultSpoolDirectory names:
''' NNNNN.SPL (the data) and NNNNN.SHD (the printer's name, written last). Printing a job moves
''' both files into printed/ under that folder.
''' </summary>
Namespace Global.PrinterQueueWatch
    Public Class PrintJobEventArgs
        Inherits EventArgs
        Public ReadOnly Property PrintJob As PrintJob

        Public Sub New(ByVal job As PrintJob)
            PrintJob = job
        End Sub
    End Class

    Public Class PrintJob
        Friend ReadOnly Spl As String
        Friend Retenido As Boolean
        Friend Terminado As Boolean
        Public ReadOnly Property JobId As Integer
        Public ReadOnly Property PrinterName As String
        Public ReadOnly Property JobSize As Integer
        Public ReadOnly Property Submitted As Date
        Public ReadOnly Property DataType As String

        Friend Sub New(ByVal shd As String)
            Spl = Path.ChangeExtension(shd, ".SPL")
            JobId = Integer.Parse(Path.GetFileNameWithoutExtension(shd))
            PrinterName = File.ReadAllText(shd).Trim()
            JobSize = CInt(New FileInfo(Spl).Length)
            Submitted = File.GetLastWriteTime(Spl)
            Dim cabecera(3) As Byte
            Using f = File.OpenRead(Spl)
                f.Read(cabecera, 0, 4)
            End Using
            DataType = If(BitConverter.ToInt32(cabecera, 0) = &H10000, "NT EMF 1.008", "RAW")
        End Sub

        ''' <summary>Holds the job, or releases it, which prints it unless its queue is paused.</summary>
        Public Property Paused As Boolean
            Get
                Return Retenido
            End Get
            Set(value As Boolean)
                Retenido = value
                Spooler.Imprime(Me)
            End Set
        End Property

        Public Sub Delete()
            Spooler.Termina(Me, Nothing)
        End Sub
    End Class

    Public Class PrinterMonitorComponent
        Inherits ComponentModel.Component
        Friend ReadOnly Impresoras As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Property MonitorJobAddedEvent As Boolean
        Public Property MonitorJobDeletedEvent As Boolean
        Public Property MonitorJobSetEvent As Boolean
        Public Property MonitorJobWrittenEvent As Boolean
        Public Property MonitorPrinterChangeEvent As Boolean
        Public Event JobAdded(ByVal sender As Object, ByVal e As PrintJobEventArgs)

        Public Sub New()
            Spooler.Registra(Me)
        End Sub

        Public Sub AddPrinter(ByVal name As String)
            SyncLock Impresoras
                Impresoras.Add(name)
            End SyncLock
        End Sub

        Friend Sub Avisa(ByVal job As PrintJob)
            SyncLock Impresoras
                If Not (MonitorJobAddedEvent AndAlso Impresoras.Contains(job.PrinterName)) Then Return
            End SyncLock
            RaiseEvent JobAdded(Me, New PrintJobEventArgs(job))
        End Sub

        ''' <summary>Stops watching: the spooler no longer tells this monitor of new jobs.</summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Spooler.Quita(Me)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' The spooler: its own thread finds each new job in the spool folder, tells every monitor, and
    ''' prints the job once they have returned unless one of them paused it.
    ''' </summary>
    Friend Module Spooler
        Private ReadOnly Monitores As New List(Of PrinterMonitorComponent)
        Private ReadOnly Trabajos As New Dictionary(Of String, PrintJob)
        Private ReadOnly ColasPausadas As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private Hilo As Threading.Thread

        ''' <summary>The folder that the registry names; a missing key is created with a folder of its own.</summary>
        Friend Function Carpeta() As String
            Using clave = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers")
                Dim ruta = CStr(clave.GetValue("DefaultSpoolDirectory"))
                If String.IsNullOrEmpty(ruta) Then
                    ruta = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "spool", "PRINTERS")
                    clave.SetValue("DefaultSpoolDirectory", ruta)
                End If
                Directory.CreateDirectory(ruta)
                Return ruta
            End Using
        End Function

        Friend Sub Registra(ByVal monitor As PrinterMonitorComponent)
            SyncLock Monitores
                Monitores.Add(monitor)
                If Hilo Is Nothing Then
                    Carpeta()
                    Hilo = New Threading.Thread(AddressOf Vigila) With {.IsBackground = True, .Name = "Spooler"}
                    Hilo.Start()
                End If
            End SyncLock
        End Sub

        Friend Sub Quita(ByVal monitor As PrinterMonitorComponent)
            SyncLock Monitores
                Monitores.Remove(monitor)
            End SyncLock
        End Sub

        Private Sub Vigila()
            Do
                Try
                    Dim actuales = Directory.GetFiles(Carpeta(), "*.SHD")
                    SyncLock Trabajos
                        For Each ido In Trabajos.Keys.Except(actuales).ToList()
                            Trabajos.Remove(ido)
                        Next
                    End SyncLock
                    For Each shd In actuales
                        If Not Trabajos.ContainsKey(shd) Then Nuevo(shd)
                    Next
                Catch ex As Exception
                    Console.WriteLine("Spooler: " & ex.Message)
                End Try
                Threading.Thread.Sleep(200)
            Loop
        End Sub

        Private Sub Nuevo(ByVal shd As String)
            Dim job = New PrintJob(shd)
            SyncLock Trabajos
                Trabajos(shd) = job
            End SyncLock
            Dim lista As PrinterMonitorComponent()
            SyncLock Monitores
                lista = Monitores.ToArray()
            End SyncLock
            For Each monitor In lista
                Try
                    monitor.Avisa(job)
                Catch ex As Exception
                    Console.WriteLine("Spooler: " & ex.Message)
                End Try
            Next
            Imprime(job)
        End Sub

        ''' <summary>Prints the job when it is neither held, done, nor on a paused queue.</summary>
        Friend Sub Imprime(ByVal job As PrintJob)
            SyncLock Trabajos
                If job.Retenido OrElse job.Terminado OrElse ColasPausadas.Contains(job.PrinterName) Then Return
                Dim impresos = Path.Combine(Path.GetDirectoryName(job.Spl), "printed")
                Directory.CreateDirectory(impresos)
                Termina(job, impresos)
            End SyncLock
        End Sub

        ''' <summary>Moves the job's files into the folder given, or deletes them when it is Nothing.</summary>
        Friend Sub Termina(ByVal job As PrintJob, ByVal destino As String)
            SyncLock Trabajos
                If job.Terminado Then Return
                job.Terminado = True
                For Each fichero In {job.Spl, Path.ChangeExtension(job.Spl, ".SHD")}
                    If destino Is Nothing Then
                        File.Delete(fichero)
                    Else
                        Dim nuevo = Path.Combine(destino, Path.GetFileName(fichero))
                        File.Delete(nuevo)
                        File.Move(fichero, nuevo)
                    End If
                Next
            End SyncLock
        End Sub

        Friend Sub Pausa(ByVal impresora As String)
            SyncLock Trabajos
                ColasPausadas.Add(impresora)
            End SyncLock
        End Sub

        Friend Sub Reanuda(ByVal impresora As String)
            SyncLock Trabajos
                ColasPausadas.Remove(impresora)
                For Each job In Trabajos.Values.Where(Function(t) String.Equals(t.PrinterName, impresora, StringComparison.OrdinalIgnoreCase)).ToList()
                    Imprime(job)
                Next
            End SyncLock
        End Sub
    End Module
End Namespace

Namespace Global.System.Printing
    Public Enum PrintSystemDesiredAccess
        AdministratePrinter = 12
    End Enum

    ''' <summary>As in System.Printing, server and queue are disposable; here they hold nothing to release.</summary>
    Public Class PrintSystemObject
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PrintServer
        Inherits PrintSystemObject
    End Class

    ''' <summary>A printer's queue: while paused, none of its jobs prints.</summary>
    Public Class PrintQueue
        Inherits PrintSystemObject
        Private ReadOnly Nombre As String

        Public Sub New(ByVal server As PrintServer, ByVal name As String, ByVal access As PrintSystemDesiredAccess)
            Nombre = name
        End Sub

        Public Sub Pause()
            PrinterQueueWatch.Spooler.Pausa(Nombre)
        End Sub

        Public Sub [Resume]()
            PrinterQueueWatch.Spooler.Reanuda(Nombre)
        End Sub
    End Class
End Namespace
