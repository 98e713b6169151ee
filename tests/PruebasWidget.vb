''' <summary>The widget: start, Activar, Ocultar/Visualizar, its saved place, Encriptar/Desencriptar.</summary>
Public Class PruebasWidget
    <Fact>
    Public Sub Arranque_ColocaElWidget_EscribeLosValoresPorDefecto_YDirecto()
        Nuevo()
        ' Deleted first so the check below sees the file written by this start.
        File.Delete("Directo.txt")
        Dim f = Arranca("Comercio=5", "PosicionX=210", "PosicionY=160", "CadenaFija=72,79,76,65")
        Assert.Equal(New Point(210, 160), f.Location)
        Assert.Equal("5", ZenbeLorF.IDComercio)
        ' Keys missing from the ini are written with these defaults at start.
        For Each valor In {"Sector=01", "Localidad=01", "TipoGraph=1", "ActivarCaptura=1", "Visualizar=1", "NoPrint=0", "DesplazamientoL=130", "DesplazamientoR=0", "NombreSector=01"}
            Assert.Contains(valor, File.ReadAllLines(Ini))
        Next
        ' The text must match what CadenaFija's list gives.
        Assert.Equal("HOLA", File.ReadAllText("Directo.txt"))
    End Sub

    <Fact>
    Public Sub Activar_ConElBotonYConElMenu_ConmutaLaCaptura()
        Nuevo()
        Dim f = Arranca("Comercio=5")
        ' Item 1 of the tray menu toggles capture, and item 0 hides or shows the widget.
        Dim menu = f.NotifyIcon1.ContextMenu.MenuItems(1)
        ' The button and the menu item must have the same effect. Each flips MonitorearSiNo, the
        ' saved ActivarCaptura, the menu text and the button image together.
        f.Activar.PerformClick()
        Assert.Equal(False, ZenbeLorF.MonitorearSiNo)
        Assert.Equal("0", LeeIni("ActivarCaptura"))
        Assert.Equal("Activar", menu.Text)
        ' The button image is compared with the resource by its corner pixel.
        Assert.Equal(Global.ZenbeLor.My.Resources.Resources.boton_redondo_rojo.GetPixel(0, 0), CType(f.Activar.BackgroundImage, Bitmap).GetPixel(0, 0))
        menu.PerformClick()
        Assert.Equal(True, ZenbeLorF.MonitorearSiNo)
        Assert.Equal("1", LeeIni("ActivarCaptura"))
        Assert.Equal("Desactivar", menu.Text)
        Assert.Equal(Global.ZenbeLor.My.Resources.Resources.boton_cuadrado_verde.GetPixel(0, 0), CType(f.Activar.BackgroundImage, Bitmap).GetPixel(0, 0))
    End Sub

    <Fact>
    Public Sub Ocultar_EscondeYMuestraElWidget_YConVisualizar0ArrancaOculto()
        Nuevo()
        Dim f = Arranca("Comercio=5")
        Dim menu = f.NotifyIcon1.ContextMenu.MenuItems(0)
        menu.PerformClick()
        Assert.False(f.Visible)
        Assert.Equal("0", LeeIni("Visualizar"))
        Assert.Equal("Visualizar", menu.Text)
        menu.PerformClick()
        Assert.True(f.Visible)
        Assert.Equal("1", LeeIni("Visualizar"))
        Assert.Equal("Ocultar", menu.Text)
        ' A fresh start with Visualizar=0 begins hidden.
        Assert.False(Arranca("Comercio=5", "Visualizar=0").Visible)
    End Sub

    <Fact>
    Public Sub Posicion_SeGuardaAlMoverElWidget_YVuelveAlArrancar()
        Nuevo()
        Dim f = Arranca("Comercio=5", "PosicionX=10", "PosicionY=10")
        f.Location = New Point(321, 123)
        ' Moving the form saves the place. Bombea waits up to 5 for both values to be written.
        Assert.True(Bombea(Function() LeeIni("PosicionX") = "321" AndAlso LeeIni("PosicionY") = "123", 5))
        ' Abre starts the widget again, and it must take its place from the saved ini.
        Assert.Equal(New Point(321, 123), Abre().Location)
    End Sub

    <Fact>
    Public Sub Encriptar_YDesencriptar_DevuelvenElTexto_YEnBlancoDanVacio()
        Dim cifrado = ZenbeLorF.Encriptar("Ticket 42")
        Assert.NotEqual("Ticket 42", cifrado)
        Assert.Equal("Ticket 42", ZenbeLorF.Desencriptar(cifrado))
        ' A blank input gives an empty result, and decrypting an empty string does too.
        Assert.Equal("", ZenbeLorF.Encriptar(" "))
        Assert.Equal("", ZenbeLorF.Desencriptar(""))
    End Sub
End Class
