Imports System.Text
Imports System.Printing
Imports System.ServiceProcess
Imports System.IO
Imports EMFSpoolfileReader
Imports System.Security.Permissions

''' <summary>
''' Shows a held receipt job; only jobs still paused after reading are kept, and they are either
''' deleted after a successful upload or unpaused to print.
''' </summary>
Public Class Ticket
    Public JobObj As PrinterQueueWatch.PrintJob
    Public RutaJob As String = ""
    Public Origen As ZenbeLorF
    Public LectorEMF As New EMFSpoolfileReader.EMFSpoolfileReader
    '
    Private CurrentPrintPage As Integer 'To hold the current page
    Private ImgTrab As Image 'Imagen Ticket
    Private ImpresoraBase As String 'Impresora por la que salimos
    '
    Private CW As Integer = Me.Width
    Private CH As Integer = Me.Height
    Private IW As Integer = Me.Width
    Private IH As Integer = Me.Height
    'For Solution items rename path. In VS Express items not in solution so use currentdirectory
    Dim strPath As String = My.Computer.FileSystem.CurrentDirectory

    'Fichero con el ticket
    Private Trabajos As New List(Of Trabajo)
    Private NumeroTrabajosReales = 0
    Private NombreFic = My.Application.Info.DirectoryPath & "\Temp\" & "Ticket_.png"

    ''' <summary>
    ''' Jobs are deleted only when the upload returns "OK"; on "KO" they stay paused and the form
    ''' stays open, so staff can retry or print.
    ''' </summary>
    Private Sub Enviar_Click(sender As Object, e As EventArgs) Handles Enviar.Click
        Dim Ret = HttpUploadFile()
        'Los Eliminamos de la cola de impresión:

        If Ret = "OK" Then
            Dim oPrintServer As New System.Printing.PrintServer()
            For Each o As Trabajo In Trabajos
                Dim oPrintQueue As New System.Printing.PrintQueue(oPrintServer, o.JobObj.PrinterName, PrintSystemDesiredAccess.AdministratePrinter)
                ' Resume sits in Finally so a job that fails to delete never leaves its queue
                ' paused; the loop goes on to the next job.
                Try
                    oPrintQueue.Pause()
                    o.JobObj.Delete()
                Catch ex As Exception
                    MsgBox(ex.Message)
                Finally
                    oPrintQueue.Resume()
                    oPrintQueue.Dispose()
                End Try
            Next
            oPrintServer.Dispose()
            Salida()

        End If

    End Sub
    ''' <summary>
    ''' Clearing Paused lets the spooler print each held job.
    ''' </summary>
    Private Sub Imprimir_Click(sender As Object, e As EventArgs) Handles Imprimir.Click
        For Each o As Trabajo In Trabajos
            o.JobObj.Paused = False
        Next
        Salida()
    End Sub

    ''' <summary>
    ''' Returns "OK" only when the status name contains "OK" (200 gives "OK", 201 "Created" gives
    ''' "KO"); any exception also gives "KO", after its message is shown.
    ''' </summary>
    Private Function HttpUploadFile()
        Try

            Dim NombreFic = IO.Path.Combine(My.Application.Info.DirectoryPath, "Temp", "TicketHttp_." & ZenbeLorF.TipoGraph)
            ' The image is written to disk first because AddFile attaches it from this path.
            PictureSPool.Image.Save(NombreFic, ZenbeLorF.oImageFormat)
            Dim cliente As RestSharp.RestClient = New RestSharp.RestClient(ZenbeLorF.URLT)
            cliente.Timeout = -1
            Dim request As RestSharp.RestRequest = New RestSharp.RestRequest(RestSharp.Method.POST)

            request.AddHeader("Auth", "YOUR_AUTH_TOKEN")
            request.AddHeader("Accept-Language", "ES")
            request.AddParameter("usuario", TUsuario.Text)
            request.AddParameter("comercio", ZenbeLorF.IDComercio.ToString)
            request.AddParameter("isFromComercio", "1")
            request.AddParameter("otrolocalidad", ZenbeLorF.Localidad.ToString)
            request.AddParameter("sector", ZenbeLorF.IDSector.ToString)
            request.AddParameter("otrosector", ZenbeLorF.NombreSector.ToString)

            ' Day comes first, so the fifth of March is sent as "05/03/" plus the year.
            request.AddParameter("fechacompra", Format(Date.Now(), "dd/MM/yyyy"))
            request.AddParameter("validezticket", "9")
            request.AddFile("imagen", NombreFic)
            request.AddParameter("tipoticket", "1")
            request.AddParameter("tipogeneral", "1")
            request.AddParameter("otrotipoticket", "Gasto")
            request.AddParameter("otrotipogeneral", "Particular")

            Dim response As RestSharp.IRestResponse = cliente.Execute(request)
            Dim Resultado = If(response.StatusCode.ToString.Contains("OK"), "OK", "KO")
            If Resultado = "KO" Then
                ' Underscores become spaces and double quotes are removed before the server reply
                ' is shown.
                MsgBox(response.Content.Replace("_", " ").Replace("""", ""))
            End If
            Return Resultado
        Catch ex As Exception
            MsgBox(ex.Message)
            Return "KO"
        End Try
    End Function

    ''' <summary>
    ''' Temp is deleted, ignoring failures such as locked files, before NuevoTrabajo recreates it,
    ''' so each showing starts with no leftover files or jobs.
    ''' </summary>
    Private Sub Ticket_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Directory.Delete(My.Application.Info.DirectoryPath & "\Temp", True)
        Catch : End Try

        ImgTrab = Nothing
        PictureSPool.Image = Nothing
        NombreFic = My.Application.Info.DirectoryPath & "\Temp\" & "Ticket_.png"
        Trabajos = New List(Of Trabajo)
        NumeroTrabajosReales = 0
        NuevoTrabajo(RutaJob, JobObj)

    End Sub

    ''' <summary>
    ''' An empty RutaJob returns before any queue is opened or paused.
    ''' </summary>
    Public Sub NuevoTrabajo(RutaJob As String, JobObj As PrinterQueueWatch.PrintJob)

        If RutaJob = "" Then  ' NO hay Ruta, o las lecturas falla, o esta desactivaad
            Exit Sub
        End If

        Dim ResetPrint As Boolean = False

        Dim oPrintServer As New System.Printing.PrintServer()
        Dim oPrintQueue As New System.Printing.PrintQueue(oPrintServer, JobObj.PrinterName, PrintSystemDesiredAccess.AdministratePrinter)
        Dim NombreFic = My.Application.Info.DirectoryPath & "\Temp\" & "Ticket_.png"
        ImpresoraBase = JobObj.PrinterName
        Try
            If Not (Directory.Exists(My.Application.Info.DirectoryPath & "\Temp")) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Temp")
            End If


            ' Three one-second waits block the UI thread for 3 s before the queue is paused.
            For i As Integer = 0 To 2
                System.Threading.Thread.Sleep(1000)
            Next

            'Hay que pausar la cola de impresión
            oPrintQueue.Pause()

            'asegurarme de tener acceso al fichero:
            Dim demand1 As New FileIOPermission(FileIOPermissionAccess.Read, RutaJob)
            'Test for the permission.
            Dim IsGranted As Boolean = System.Security.SecurityManager.IsGranted(demand1)
            ' Without read access the spooler service is stopped; ResetPrint makes Finally start
            ' it again even if a later step throws.
            If Not IsGranted Then
                SvcControl("STOP")
                ResetPrint = True
            End If


            ' Now you can safely access the file...

            'Creamos siempre un fichero, porque si no el documento puede estar bloqueado por la apliación
            Dim strDestFile As String = My.Application.Info.DirectoryPath & "\Temp\" & "ZenbeLor.spl"

            ' CopyFile without overwrite throws when the target exists, so the previous copy goes
            ' first.
            If File.Exists(strDestFile) Then
                File.Delete(strDestFile)
            End If
            '‘Copy the file.
            My.Computer.FileSystem.CopyFile(RutaJob, strDestFile)

            Dim TratadoEMF As Boolean = False
            ' An EMF job is read as an EMF spool file only when opening the copy as XPS throws;
            ' otherwise it falls through to the XPS path.
            If JobObj.DataType.Contains("EMF") Then
                Try
                    AbreXPS(strDestFile)

                Catch ex As Exception
                    TratadoEMF = True
                End Try

                If TratadoEMF Then
                    ' ReiniciaLector hands back the shared reader after Reset, not a new one, so
                    ' pages from the previous job are cleared.
                    Dim Lector As EMFSpoolfileReader.EMFSpoolfileReader = ReiniciaLector()
                    Try
                        Lector.GetTruePageCount(strDestFile)
                    Catch ex2 As Exception
                        ' Just ignore this ?
                        Console.Write("File is either corrupt or not an EMF format spool file - " & ex2.Message & " - Error loading " & RutaJob)
                    End Try
                    ' A job with no pages is released to print and, no longer paused, is not added
                    ' to Trabajos.
                    If Lector.Pages.Count > 0 Then
                        If Lector.Pages(0).Texto IsNot Nothing Then
                            ' The first job is cropped; later jobs are cropped and appended below
                            ' the current image.
                            If NumeroTrabajosReales > 0 Then
                                ImgTrab = CombineImages(Lector.Pages(0).Metafile)
                            Else
                                ImgTrab = Recorta(Lector.Pages(0).Metafile)
                            End If
                            PictureSPool.Image = ImgTrab
                        End If
                        Lector = Nothing
                    Else
                        Lector = Nothing
                        JobObj.Paused = False
                    End If
                End If
            End If

            If Not TratadoEMF Then
                Try

                    PintaXPS(strDestFile, NombreFic)

                Catch
                    ' A job that can't be rendered is released, like one with no pages.
                    JobObj.Paused = False
                End Try
            End If

            ' Only jobs still paused are held for Enviar or Imprimir.
            If JobObj.Paused Then
                Dim oT As New Trabajo
                oT.Fichero = NombreFic
                oT.tipo = JobObj.DataType
                oT.JobObj = JobObj
                Trabajos.Add(oT)
                NumeroTrabajosReales += 1
            End If

        Catch ex As Exception
            ' Any failure shows the message and releases the job so it prints normally.
            MsgBox(ex.Message)
            JobObj.Paused = False
        Finally
            If ResetPrint Then
                SvcControl("RESTART")
            End If
            oPrintQueue.Resume()
            oPrintQueue.Dispose()
            oPrintServer.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' WPF pieces of NuevoTrabajo, each in a method of its own: Mono compiles a whole method at
    ''' once and has no WPF, so only these fail there and the EMF path of NuevoTrabajo still runs.
    ''' </summary>
    Private Sub AbreXPS(strDestFile As String)
        Dim xpsDocument As New System.Windows.Xps.Packaging.XpsDocument(strDestFile, FileAccess.Read)
        xpsDocument.Close()
    End Sub

    Private Sub PintaXPS(RutaJob As String, NombreFic As String)
        ' RutaJob is the copy of the spool file; only page 0 is rendered.
        Dim xpsDocument As New System.Windows.Xps.Packaging.XpsDocument(RutaJob, FileAccess.Read)
        Try
            Dim fixedDocSeq As System.Windows.Documents.FixedDocumentSequence = xpsDocument.GetFixedDocumentSequence()
            For i As Integer = 0 To 0
                Dim documentPage As System.Windows.Documents.DocumentPage = fixedDocSeq.DocumentPaginator.GetPage(i)
                ' At 96 DPI one WPF unit is one pixel, so a 300x800 page gives a 300x800
                ' bitmap.
                Dim renderBitmap As New System.Windows.Media.Imaging.RenderTargetBitmap(CInt(documentPage.Size.Width), CInt(documentPage.Size.Height), 96.0, 96.0, System.Windows.Media.PixelFormats.[Default])
                renderBitmap.Render(documentPage.Visual)
                Dim ms As New System.IO.MemoryStream()
                Dim encoder As New System.Windows.Media.Imaging.BmpBitmapEncoder()
                encoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(renderBitmap))
                encoder.Save(ms)
                If NumeroTrabajosReales > 0 Then
                    ImgTrab = CombineImages(New Bitmap(ms))
                Else
                    ' The uncropped first page is saved as PNG at NombreFic, the path
                    ' stored as Fichero.
                    PictureSPool.Image = New Bitmap(ms)
                    PictureSPool.Image.Save(NombreFic, System.Drawing.Imaging.ImageFormat.Png)

                    ImgTrab = Recorta(New Bitmap(ms))

                End If
                PictureSPool.Image = ImgTrab
            Next
        Finally
            xpsDocument.Close()
        End Try
    End Sub

    Private Function ReiniciaLector() As EMFSpoolfileReader.EMFSpoolfileReader
        Me.LectorEMF.Reset()

        ReiniciaLector = Me.LectorEMF
    End Function

    Private Function ConvertTextToImage(ByVal txt As Object) As Bitmap
        Dim bmp As New Bitmap(PictureSPool.Width, PictureSPool.Height)
        Dim grafico As Graphics = Graphics.FromImage(bmp)
        Dim font As New Font("Courier New", 6)
        grafico.FillRectangle(New SolidBrush(Color.White), 0, 0, bmp.Width, bmp.Height)
        grafico.DrawString(CType(txt, String), font, New SolidBrush(Color.Black), 0, 0)
        grafico.Flush()
        font.Dispose()
        grafico.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' Samples every tenth pixel and keeps the largest x and y of any non-transparent sample;
    ''' content past the last sample is cut.
    ''' </summary>
    Private Function Recorta(ByRef imagen As Image) As Image
        Dim alfa As New Bitmap(imagen)
        Dim W As Integer = alfa.Width
        Dim H As Integer = alfa.Height
        Dim Target As Bitmap
        Dim i As Integer
        Dim j As Integer
        Dim minW As Integer = 0
        Dim minH As Integer = 0
        For j = 0 To (H - 10) Step 10
            For i = 0 To (W - 10) Step 10
                If alfa.GetPixel(i, j).A <> 0 Then
                    If i > minW Then minW = i
                    If j > minH Then minH = j
                End If
            Next
        Next
        alfa.Dispose()
        alfa = Nothing
        ' Margins of 270 by 50: a last opaque sample at (400, 1200) gives a 670x1250 image; a
        ' fully transparent image gives 270x50 of white.
        Target = New Bitmap(minW + 270, minH + 50)
        Target.SetResolution(imagen.HorizontalResolution, imagen.VerticalResolution)

        Dim g As Graphics = Graphics.FromImage(Target)
        g.Clear(Color.White)
        Try
            ' Source width minW is drawn DesplazamientoL to the right and narrowed by
            ' DesplazamientoR; drawing errors leave the white target.
            g.DrawImage(imagen, New Rectangle(ZenbeLorF.DesplazamientoL, 0, minW - ZenbeLorF.DesplazamientoR, minH), New Rectangle(0, 0, minW, minH), GraphicsUnit.Pixel)
        Catch ex As Exception

        Finally


            g.Dispose()
            g = Nothing
        End Try
        Return Target
    End Function


    ''' <summary>
    ''' Needs ImgTrab already set; img2 is cropped, then stacked below it.
    ''' </summary>
    Public Function CombineImages(ByVal img2 As Image) As Image
        Dim img1 As Image = Me.ImgTrab
        img2 = Recorta(img2)
        ' create a Bitmap the Size of the original photograph
        Dim combinedHeight = img1.Height + img2.Height 'HH '80 eran unas lineas que terminaban en un punto cuadrado (seguramente imagen erronea)
        Dim combinedWidth = Math.Max(img1.Width, img2.Width)
        Dim bmPhoto As New Bitmap(combinedWidth, combinedHeight)

        bmPhoto.SetResolution(img2.HorizontalResolution, img2.VerticalResolution)
        ' load the Bitmap into a Graphics object 
        Dim grPhoto As Graphics = Graphics.FromImage(bmPhoto)
        Try
            ' draw imagen2 and Imagen1 on the graphics object
            grPhoto.DrawImage(img1, ZenbeLorF.DesplazamientoL, 0)
            grPhoto.DrawImage(img2, ZenbeLorF.DesplazamientoL, img1.Height, img2.Width - ZenbeLorF.DesplazamientoR,
                                            img2.Height)
            PictureSPool.Image = Nothing

        Catch ex As Exception

        Finally
            grPhoto.Dispose()
            grPhoto = Nothing
        End Try

        Return bmPhoto
    End Function


    ''' <summary>
    ''' Concatenates every Glyphs UnicodeString across all documents and pages with no separator, so
    ''' "AB" then "12" gives "AB12".
    ''' </summary>
    Public Function GetTextFromXPS(ByVal Ruta) As String
        'Cargar el documento XPS
        Dim xpsDocument As New System.Windows.Xps.Packaging.XpsDocument(CType(Ruta, String), FileAccess.Read)
        'Obtener el lector de secuencias del documento (no confundir con el lector del contenido de las paginas, que está de una en una)
        Dim xpsDocumentSequenceReader As System.Windows.Xps.Packaging.IXpsFixedDocumentSequenceReader = xpsDocument.FixedDocumentSequenceReader
        Dim sb As New System.Text.StringBuilder()
        'Recorrer las secuencias hasta obtener un documento.
        'Cada documento tiene una imprimible definida por XPS y contiene páginas, que se recorren después.
        For Each xpsDocumentReader As System.Windows.Xps.Packaging.IXpsFixedDocumentReader In xpsDocumentSequenceReader.FixedDocuments
            For Each page As System.Windows.Xps.Packaging.IXpsFixedPageReader In xpsDocumentReader.FixedPages
                'Leer el contenido de cada página
                Dim xmlReader As Xml.XmlReader = page.XmlReader
                If Not IsNothing(xmlReader) Then
                    'Leer las cadenas de texto según como están guardadas (puede ser a nivel de caracter (así que se lee una cadena por caracter) o a nivel de cifras (leyendo número a número))
                    While xmlReader.Read()
                        If xmlReader.Name = "Glyphs" AndAlso xmlReader.HasAttributes = True AndAlso xmlReader.GetAttribute("UnicodeString") <> Nothing Then
                            sb.Append(xmlReader.GetAttribute("UnicodeString"))
                        End If
                    End While
                End If
            Next
        Next
        xpsDocument.Close()
        Return sb.ToString
    End Function


    Private Sub Salida()
        Me.Close()
    End Sub
    ''' <summary>
    ''' "RESTART" only starts the service, since it follows a "STOP"; the wait throws if the state
    ''' is not reached within 15 minutes.
    ''' </summary>
    Sub SvcControl(ByVal action As String)
        Dim scNewState As ServiceControllerStatus
        Dim Servicio As New ServiceController("SPOOLER")

        Select Case action
            Case "START"
                If Servicio.Status <> ServiceControllerStatus.Running Then
                    Servicio.Start()
                End If
                scNewState = ServiceControllerStatus.Running

            Case "STOP"
                If Servicio.Status <> ServiceControllerStatus.Stopped Then
                    Servicio.Stop()
                End If
                scNewState = ServiceControllerStatus.Stopped
            Case "PAUSE"

                Servicio.Pause()
                scNewState = ServiceControllerStatus.Paused
            Case "RESTART"
                SvcControl("START")
                scNewState = ServiceControllerStatus.Running
        End Select
        'Wait for the service to enter the desired state
        Servicio.WaitForStatus(scNewState, New TimeSpan(0, 15, 0))
    End Sub

    Private Sub Ticket_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim scW As Integer = Me.Height
        ' Height becomes two thirds of the working area and width keeps the aspect ratio: height
        ' 500 to 693 turns width 250 into 346.
        Me.Height = Screen.PrimaryScreen.WorkingArea.Height / 1.5

        Me.Width = CInt((Me.Width * Me.Height) / scW)

        Me.CenterToScreen()
        IW = Me.Width
        IH = Me.Height
        Me.Show()

        TUsuario.Text = ""
        Enviar.BackColor = Color.DarkSeaGreen
        Enviar.Enabled = True

        TUsuario.Select()

    End Sub

    Private Sub TUsuario_TextChanged(sender As Object, e As EventArgs) Handles TUsuario.TextChanged
    End Sub

    Private Sub Ticket_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Each control grows by the same ratio as the form: width 200 to 300 gives 0.5, so a
        ' 100-wide control at left 10 becomes 150 wide at left 15; rounding adds up over repeated
        ' resizes.
        Dim scW As Double = (Me.Width - CW) / CW
        Dim scH As Double = (Me.Height - CH) / CH
        For Each c As Control In Me.Controls
            c.Width += CInt(c.Width * scW)
            c.Height += CInt(c.Height * scH)
            c.Left += CInt(c.Left * scW)
            c.Top += CInt(c.Top * scH)
        Next
        CW = Me.Width
        CH = Me.Height
    End Sub
End Class
