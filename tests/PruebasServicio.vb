''' <summary>The web service: Enviar, its refusals, and the first start's registration (ECOInicio).</summary>
Public Class PruebasServicio
    ''' <summary>
    ''' The vbs that registration rewrites. Its shipped text holds the placeholder checked by the
    ''' refused-registration test.
    ''' </summary>
    Private ReadOnly Vbs As String = Path.Combine(Carpeta, "ZenbeLorIns.vbs")

    ''' <summary>A shop registered with the stand-in web service; gives its id.</summary>
    Private Shared Function Registra() As String
        ' Posts an email and cif as JSON to comercio/ under Url and returns the reply's id field,
        ' which the tests use as Comercio.
        Using w As New Net.WebClient
            Dim respuesta = w.UploadString(Url & "comercio/", "{""email"":""tienda@example.com"",""cif"":""B12345678""}")
            Return Newtonsoft.Json.Linq.JObject.Parse(respuesta)("id").ToString()
        End Using
    End Function

    <Fact>
    Public Sub Enviar_SubeElTicketConSusCampos_BorraElTrabajo_YCierra()
        Nuevo()
        Dim comercio = Registra()
        Arranca("Comercio=" & comercio, "Sector=2", "NombreSector=Moda", "Localidad=Bilbao")
        Dim trabajo As String = Nothing
        Cuando(Of Ticket)(Function(t) t.PictureSPool.Image IsNot Nothing,
            Sub(t)
                ' A user is filled in before Enviar because the service refuses a ticket without
                ' one, as the next test shows.
                t.TUsuario.Text = "cliente7"
                t.Enviar.PerformClick()
            End Sub)
        trabajo = Imprime(PruebasCaptura.Uno)
        ' Waits until the job is no longer held and no Ticket is visible. Impreso being false
        ' afterwards shows Enviar removed the job instead of printing it.
        Assert.True(Bombea(Function() Not Retenido(trabajo) AndAlso Not Application.OpenForms.OfType(Of Ticket)().Any(Function(t) t.Visible)))
        Assert.False(Impreso(trabajo))
        ' The stored ticket is picked from the tickets folders by its comercio line, and Single
        ' requires exactly one match.
        Dim ticket = Directory.GetDirectories(Path.Combine(Datos, "tickets")).Single(Function(d) File.ReadAllLines(Path.Combine(d, "campos.txt")).Contains("comercio=" & comercio))
        Dim campos = File.ReadAllLines(Path.Combine(ticket, "campos.txt"))
        ' The ini values appear under other names: Sector as sector, NombreSector as otrosector
        ' and Localidad as otrolocalidad. fechacompra is today's date as dd/MM/yyyy.
        For Each campo In {"usuario=cliente7", "sector=2", "otrosector=Moda", "otrolocalidad=Bilbao", "fechacompra=" & Date.Now.ToString("dd/MM/yyyy")}
            Assert.Contains(campo, campos)
        Next
        Using imagen As New Bitmap(New MemoryStream(File.ReadAllBytes(Path.Combine(ticket, "imagen"))))
            Assert.Equal(New Size(570, 500), imagen.Size)
        End Using
    End Sub

    <Fact>
    Public Sub Enviar_SinServidor_OSinUsuario_DejaElTrabajoRetenido_YLaVentanaAbierta()
        Nuevo()
        Arranca("Comercio=" & Registra())
        ' URLT points to a free local port, so the first Enviar cannot reach a server.
        ZenbeLorF.URLT = "http://127.0.0.1:" & PuertoLibre() & "/api/ticket/"
        Dim trabajo As String = Nothing
        Dim sinServidor As Func(Of String) = Nothing, rechazo As Func(Of String) = Nothing
        Dim seguiaRetenido = False, abierta = False
        Cuando(Of Ticket)(Function(t) t.PictureSPool.Image IsNot Nothing,
            Sub(t)
                ' Mensaje is taken before each click and gives the shown text when called later.
                ' The failed connection gives an empty message, while the reachable service
                ' refuses for the missing user.
                sinServidor = Mensaje()
                t.Enviar.PerformClick()
                ZenbeLorF.URLT = Url & "ticket/"
                rechazo = Mensaje()
                t.Enviar.PerformClick()
                ' Checked after both failed sends, while the window is still open. Imprimir then
                ' releases the held job so the wait below can end.
                seguiaRetenido = Retenido(trabajo)
                abierta = t.Visible
                t.Imprimir.PerformClick()
            End Sub)
        trabajo = Imprime(PruebasCaptura.Uno)
        Assert.True(Bombea(Function() Impreso(trabajo)))
        Assert.Equal("", sinServidor())
        Assert.Equal("falta el usuario", rechazo())
        Assert.True(seguiaRetenido)
        Assert.True(abierta)
    End Sub

    <Fact>
    Public Sub PrimerArranque_RegistraElComercio_YEscribeElIni_YElVbs()
        Nuevo()
        ' The ini is written without a Comercio, so creating ZenbeLorF below opens ECOInicio.
        EscribeIni()
        ' The vbs template is kept and written back in Finally, because a successful registration
        ' rewrites it.
        Dim plantilla = File.ReadAllText(Vbs)
        Try
            Dim sectores As String() = Nothing
            Cuando(Of ECOInicio)(Function(r) r.CSector.Items.Count > 0,
                Sub(r)
                    ' The list items, then the selected text, are captured while the form is open.
                    sectores = r.CSector.Items.Cast(Of String)().Concat({r.CSector.Text}).ToArray()
                    r.TEmail.Text = "tienda@example.com"
                    r.TCif.Text = "B12345678"
                    r.TLocalidad.Text = "Bilbao"
                    r.Registrar.PerformClick()
                End Sub)
            Dim f As New ZenbeLorF
            ' ordered by orden as a number, the one with pordefecto 1 chosen
            Assert.Equal({"Hostelería", "Moda", "Alimentación", "Hostelería"}, sectores)
            Dim id = LeeIni("Comercio")
            Assert.True(File.Exists(Path.Combine(Datos, "comercios", id & ".json")))
            Assert.Equal(id, ZenbeLorF.IDComercio)
            Assert.Equal("1", LeeIni("Sector"))
            Assert.Equal("Hostelería", LeeIni("NombreSector"))
            Assert.Equal("Bilbao", LeeIni("Localidad"))
            ' The vbs must now hold the quoted URL of the new shop with cuotaactiva=0.
            Assert.Contains("""" & Url & "comercio/" & id & "?cuotaactiva=0""", File.ReadAllText(Vbs))
        Finally
            File.WriteAllText(Vbs, plantilla)
        End Try
    End Sub

    <Fact>
    Public Sub PrimerArranque_SinEmail_MuestraElMotivo_YNoEscribeNada()
        Nuevo()
        EscribeIni()
        ' Kept to prove that a refused registration leaves the ini unchanged.
        Dim antes = File.ReadAllText(Ini)
        Dim motivo As Func(Of String) = Nothing
        Dim abierta = False
        Cuando(Of ECOInicio)(Function(r) r.CSector.Items.Count > 0,
            Sub(r)
                motivo = Mensaje()
                r.TCif.Text = "B12345678"
                r.Registrar.PerformClick()
                abierta = r.Visible
                ' The form stays open after the refusal, so the test closes it.
                r.Close()
            End Sub)
        Dim f As New ZenbeLorF
        Assert.Equal("falta el campo email", motivo())
        Assert.True(abierta)
        ' With no registration, IDComercio is -1.
        Assert.Equal("-1", ZenbeLorF.IDComercio)
        Assert.Equal(antes, File.ReadAllText(Ini))
        Assert.Contains("""@@@""", File.ReadAllText(Vbs))
    End Sub
End Class
