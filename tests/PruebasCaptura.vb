''' <summary>Capturing print jobs: the Ticket window, its image, Imprimir, Reactualiza and SvcControl.</summary>
Public Class PruebasCaptura
    ' Its last opaque samples of ten are at (300, 450): Recorta makes it 570x500.
    Public Shared ReadOnly Uno As Byte() = SpoolEmf({New Rectangle(25, 25, 180, 80), New Rectangle(55, 305, 250, 150)})
    ' Last opaque sample at (380, 300): 650x350.
    Private Shared ReadOnly Dos As Byte() = SpoolEmf({New Rectangle(25, 25, 360, 280)})

    Private Shared Function ConImagen(ByVal t As Ticket) As Boolean
        Return t.PictureSPool.Image IsNot Nothing
    End Function

    ''' <summary>
    ''' True when no Ticket form in Application.OpenForms is visible, so a Ticket that is only
    ''' hidden still counts as no window.
    ''' </summary>
    Private Shared Function SinVentana() As Boolean
        Return Not Application.OpenForms.OfType(Of Ticket)().Any(Function(t) t.Visible)
    End Function

    <Fact>
    Public Sub Captura_RetieneElTrabajo_MuestraElTicketRecortado_EImprimirLoSuelta()
        Nuevo()
        Arranca("Comercio=5", "DesplazamientoL=130")
        ' A spool file left from an hour ago, of the same size, is not taken for the job
        Dim viejo = Path.Combine(Spool, "viejo.SPL")
        File.WriteAllBytes(viejo, SpoolEmf({New Rectangle(25, 25, 50, 50), New Rectangle(25, 25, 50, 50)}))
        File.SetLastWriteTime(viejo, Date.Now.AddHours(-1))
        Dim trabajo As String = Nothing
        Dim imagen As Bitmap = Nothing
        Dim retenidoAlMostrar = False
        ' The handler is registered before Imprime is called, so it is in place when the window
        ' shows its image. The lambda reads trabajo, which the Imprime call below has assigned by
        ' the time the handler runs.
        Cuando(Of Ticket)(AddressOf ConImagen,
            Sub(t)
                ' The image is copied into a new Bitmap so that the size and pixel checks made
                ' after the window closes do not rely on the picture box's own image.
                imagen = New Bitmap(t.PictureSPool.Image)
                ' Retenido is read while the window is showing and before Imprimir is clicked, so
                ' the assertion below proves the job was held during display.
                retenidoAlMostrar = Retenido(trabajo)
                t.Imprimir.PerformClick()
            End Sub)
        trabajo = Imprime(Uno)
        ' Bombea waits until the job has printed and no Ticket is visible. The assertions that
        ' follow check values the handler captured.
        Assert.True(Bombea(Function() Impreso(trabajo) AndAlso SinVentana()))
        Assert.True(retenidoAlMostrar)
        Assert.Equal(New Size(570, 500), imagen.Size)
        ' Recorta draws the page DesplazamientoL (130) to the right
        Assert.Equal(Color.Black.ToArgb(), imagen.GetPixel(130 + 100, 50).ToArgb())
        ' Uno's first rectangle starts at x=25, so shifted by 130 it starts at 155. x=230 falls
        ' inside it and is black, while x=100 lies left of it and must stay white.
        Assert.Equal(Color.White.ToArgb(), imagen.GetPixel(100, 50).ToArgb())
    End Sub

    <Fact>
    Public Sub SegundoTrabajo_ConLaVentanaAbierta_SeApilaDebajo_EImprimirSueltaLosDos()
        Nuevo()
        Arranca("Comercio=5")
        Dim primero As String = Nothing, segundo As String = Nothing
        Dim alto = 0
        ' The first handler fires on the first image and prints a second job while the window is
        ' still open. The second handler waits for an image taller than 500, Uno's height alone,
        ' so it only runs once Dos is stacked below.
        Cuando(Of Ticket)(AddressOf ConImagen, Sub(t) segundo = Imprime(Dos))
        Cuando(Of Ticket)(Function(t) ConImagen(t) AndAlso t.PictureSPool.Image.Height > 500,
            Sub(t)
                alto = t.PictureSPool.Image.Height
                t.Imprimir.PerformClick()
            End Sub)
        primero = Imprime(Uno)
        ' A larger limit is passed because two jobs must be spooled, shown and released.
        Assert.True(Bombea(Function() segundo IsNot Nothing AndAlso Impreso(primero) AndAlso Impreso(segundo) AndAlso SinVentana(), 40))
        ' The expected height is Uno's 500 plus Dos's 350, one page stacked under the other.
        Assert.Equal(500 + 350, alto)
    End Sub

    <Fact>
    Public Sub SinPaginas_ElTrabajoSeSuelta_YNoSeRetiene()
        Nuevo()
        Arranca("Comercio=5")
        Dim trabajo As String = Nothing
        Dim sinImagen = False
        ' The condition is Impreso(trabajo) rather than ConImagen. The handler then records
        ' whether the Ticket found at that point has no image.
        Cuando(Of Ticket)(Function(t) Impreso(trabajo),
            Sub(t)
                sinImagen = Not ConImagen(t)
                t.Imprimir.PerformClick()
            End Sub)
        ' SpoolEmf with no rectangles gives the job with no pages.
        trabajo = Imprime(SpoolEmf())
        Assert.True(Bombea(Function() Impreso(trabajo) AndAlso SinVentana()))
        Assert.True(sinImagen)
    End Sub

    <Fact>
    Public Sub CapturaDesactivada_TrabajoDelTamannoNoPrint_OSinFicheroDeSpool_SeImprimeSinVentana()
        Nuevo()
        ' With ActivarCaptura=0 no handler is set, and the job must reach Impreso without a
        ' window.
        Arranca("Comercio=5", "ActivarCaptura=0")
        Dim trabajo = Imprime(Uno)
        Assert.True(Bombea(Function() Impreso(trabajo)))
        Nuevo()
        ' NoPrint is set to Uno's exact byte length, so a job whose spool file has that size is
        ' let through uncaptured.
        Arranca("Comercio=5", "NoPrint=" & Uno.Length)
        trabajo = Imprime(Uno)
        Assert.True(Bombea(Function() Impreso(trabajo)))
        ' Bombea with a limit of 1 returning False shows that no Ticket became visible within that
        ' wait.
        Assert.False(Bombea(Function() Not SinVentana(), 1))
        ' The spooler's folder changed after the start: no spool file is found and the job is let go
        Nuevo()
        Arranca("Comercio=5")
        Dim otra = Directory.CreateDirectory(Path.Combine(Spool, "otra")).FullName
        ' A subfolder of Spool becomes the spooler's folder after the start. The released job is
        ' then looked for in its printed subfolder, under the job's name with .SPL.
        CarpetaDelSpooler(otra)
        Try
            trabajo = Imprime(Uno)
            Assert.True(Bombea(Function() File.Exists(Path.Combine(otra, "printed", trabajo & ".SPL")), 30))
        Finally
            ' Restored in Finally so that later tests use Spool again, even if the wait fails.
            CarpetaDelSpooler(Spool)
        End Try
        Assert.True(SinVentana())
    End Sub

    <Fact>
    Public Sub Reactualiza_VigilaLasImpresorasConUnMonitorNuevo()
        Nuevo()
        Dim f = Arranca("Comercio=5")
        Dim anterior = f.PrinterMon
        ' Reactualiza must replace PrinterMon with a new object. The rest of the test shows that
        ' the new monitor still catches and holds a job.
        f.Reactualiza()
        Assert.NotSame(anterior, f.PrinterMon)
        Dim trabajo As String = Nothing
        Dim capturado = False
        Cuando(Of Ticket)(AddressOf ConImagen,
            Sub(t)
                capturado = Retenido(trabajo)
                t.Imprimir.PerformClick()
            End Sub)
        trabajo = Imprime(Uno)
        Assert.True(Bombea(Function() Impreso(trabajo) AndAlso SinVentana()))
        Assert.True(capturado)
    End Sub

    <Fact>
    Public Sub SvcControl_ParaReanudaYPausaElSpooler()
        ' This drives the machine's real SPOOLER service. Each status is read right after the
        ' call, so SvcControl must finish the change before returning. The sequence ends with the
        ' spooler running.
        Dim spooler As New ServiceProcess.ServiceController("SPOOLER")
        Dim t As New Ticket
        t.SvcControl("STOP")
        Assert.Equal(ServiceProcess.ServiceControllerStatus.Stopped, spooler.Status)
        t.SvcControl("RESTART")
        Assert.Equal(ServiceProcess.ServiceControllerStatus.Running, spooler.Status)
        t.SvcControl("PAUSE")
        Assert.Equal(ServiceProcess.ServiceControllerStatus.Paused, spooler.Status)
        t.SvcControl("START")
        Assert.Equal(ServiceProcess.ServiceControllerStatus.Running, spooler.Status)
    End Sub
End Class
