' Avisa al servicio web de que este comercio ha instalado ZenbeLor: al registrar el comercio, el
' programa escribe su direccion en lugar de las tres arrobas de abajo.
Dim http
Set http = CreateObject("MSXML2.ServerXMLHTTP")
http.Open "GET", "@@@", False
http.Send
