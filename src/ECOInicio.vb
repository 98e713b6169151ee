Imports Newtonsoft.Json

''' <summary>
''' First-start registration: lists the web service's sectors and registers the shop with it. On
''' success ZenbeLorF.IDComercio holds the new shop's id; closed without registering it stays -1.
''' </summary>
Public Class ECOInicio
    Private ListaSectores As New List(Of Sectores)

    ''' <summary>
    ''' A request with the headers that the ticket upload sends.
    ''' </summary>
    Private Function Peticion(ByVal url As String, ByVal metodo As RestSharp.Method, Optional ByVal cuerpo As Object = Nothing) As RestSharp.IRestResponse
        Dim cliente As RestSharp.RestClient = New RestSharp.RestClient(url)
        cliente.Timeout = -1
        Dim request As RestSharp.RestRequest = New RestSharp.RestRequest(metodo)
        request.AddHeader("Auth", "YOUR_AUTH_TOKEN")
        request.AddHeader("Accept-Language", "ES")
        If cuerpo IsNot Nothing Then
            request.AddParameter("application/json", JsonConvert.SerializeObject(cuerpo), RestSharp.ParameterType.RequestBody)
        End If
        Dim response As RestSharp.IRestResponse = cliente.Execute(request)
        If response.StatusCode <> Net.HttpStatusCode.OK Then
            ' Como en el envío del ticket: guiones bajos por espacios y sin comillas
            MsgBox(If(String.IsNullOrEmpty(response.Content), response.ErrorMessage, response.Content.Replace("_", " ").Replace("""", "")))
            Return Nothing
        End If
        Return response
    End Function

    'Sectores ordenados por su orden, con el de por defecto elegido
    Private Sub ECOInicio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim response = Peticion(ZenbeLorF.URLC, RestSharp.Method.GET)
        If response Is Nothing Then Exit Sub
        ListaSectores = JsonConvert.DeserializeObject(Of List(Of Sectores))(response.Content).OrderBy(Function(s) Integer.Parse(s.orden)).ToList()
        For Each s In ListaSectores
            CSector.Items.Add(s.sector)
            If Val(s.pordefecto) = 1 Then CSector.SelectedIndex = CSector.Items.Count - 1
        Next
    End Sub

    'Registramos el comercio con el sector elegido
    Private Sub Registrar_Click(sender As Object, e As EventArgs) Handles Registrar.Click
        If CSector.SelectedIndex < 0 Then Exit Sub
        Dim sector = ListaSectores(CSector.SelectedIndex)
        Dim oComercio As New Comercio
        oComercio.email = TEmail.Text
        oComercio.contrasenna = TContrasenna.Text
        oComercio.cif = TCif.Text
        oComercio.denominacionfiscal = TDenominacion.Text
        oComercio.otrolocalidad = TLocalidad.Text
        oComercio.sectorcomercial = sector.id

        Dim response = Peticion(ZenbeLorF.URLR, RestSharp.Method.POST, oComercio)
        If response Is Nothing Then Exit Sub
        ZenbeLorF.IDComercio = JsonConvert.DeserializeObject(Of Comercio)(response.Content).id
        ZenbeLorF.IDSector = sector.id
        ZenbeLorF.NombreSector = sector.sector
        ZenbeLorF.Localidad = oComercio.otrolocalidad
        Me.Close()
    End Sub
End Class
