''' <summary>
''' Plain field-only records with no behaviour: Sectores and Comercio hold every value as a string
''' except Comercio.id, and Trabajo ties a paused print job to its spool data type and the image
''' file rendered from it. Only Sectores is marked serializable.
''' </summary>
<Serializable()>
Public Class Sectores
    Public id As String
    Public sector As String
    Public etiqueta As String
    Public fechaCreacion As String
    Public fechaModificacion As String
    Public pordefecto As String
    Public orden As String
End Class


Public Class Comercio
    Public id As Integer
    Public logo As String
    Public adjunto As String
    Public cif As String
    Public ofertapromo As String
    Public ofertapromoimg As String
    Public denominacionfiscal As String
    Public direccionfiscal As String
    Public sectorcomercial As String
    Public cuotaactiva As String
    Public csv As String
    Public fechapago As String
    Public dsOrder As String
    Public email As String
    Public contrasenna As String
    Public tipo As String
    Public nombre As String
    Public apellidos As String
    Public otroprovincia As String
    Public otrolocalidad As String
    Public codigopostal As String 'Ayuntamiento que da cobertura
    Public annonacimiento As String
    Public fechaCreacion As String
    Public fechaModificacion As String
    Public genero As String
End Class

''' <summary>
''' One entry per print job the ticket form keeps paused; after a successful upload the job is
''' deleted, otherwise printing resumes it.
''' </summary>
Public Class Trabajo
    Public Fichero As String
    Public tipo As String
    Public CadenaOCR As String
    Public JobObj As PrinterQueueWatch.PrintJob
End Class
