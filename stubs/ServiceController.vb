''' <summary>
''' Stand-in for System.ServiceProcess.ServiceController (Mono's throws NotImplementedException on
''' Linux): each service's state is kept for the whole process, the spooler Running at first.
''' </summary>
Namespace Global.System.ServiceProcess
    Public Enum ServiceControllerStatus
        Stopped = 1
        Running = 4
        Paused = 7
    End Enum

    Public Class ServiceController
        Private Shared ReadOnly Estados As New Dictionary(Of String, ServiceControllerStatus)(StringComparer.OrdinalIgnoreCase) From {{"SPOOLER", ServiceControllerStatus.Running}}
        Private ReadOnly Nombre As String

        Public Sub New(ByVal name As String)
            Nombre = name
        End Sub

        Public Property Status As ServiceControllerStatus
            Get
                SyncLock Estados
                    Dim estado As ServiceControllerStatus
                    Return If(Estados.TryGetValue(Nombre, estado), estado, ServiceControllerStatus.Stopped)
                End SyncLock
            End Get
            Private Set(value As ServiceControllerStatus)
                SyncLock Estados
                    Estados(Nombre) = value
                End SyncLock
            End Set
        End Property

        Public Sub Start()
            Status = ServiceControllerStatus.Running
        End Sub

        Public Sub [Stop]()
            Status = ServiceControllerStatus.Stopped
        End Sub

        Public Sub Pause()
            Status = ServiceControllerStatus.Paused
        End Sub

        ''' <summary>Waits until the service is in the state asked for; throws when the time runs out.</summary>
        Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus, ByVal timeout As TimeSpan)
            Dim limite = Date.UtcNow + timeout
            While Status <> desiredStatus
                If Date.UtcNow >= limite Then Throw New TimeoutException("El servicio " & Nombre & " no llegó a " & desiredStatus.ToString())
                Threading.Thread.Sleep(100)
            End While
        End Sub
    End Class
End Namespace
