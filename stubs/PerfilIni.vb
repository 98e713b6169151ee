''' <summary>
''' Stand-in for the Windows profile API (kernel32's GetPrivateProfileString and
''' WritePrivateProfileString, which Mono lacks): the same two functions over an INI file.
''' </summary>
Public Module PerfilIni
    ''' <summary>
    ''' Copies the key's value, or lpDefault when the file, section or key is missing, into
    ''' lpReturnedString, at most nSize - 1 characters, and returns how many it copied.
    ''' </summary>
    Public Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim lineas = LeeLineas(lpFileName)
        Dim pos = BuscaClave(lineas, lpAppName, lpKeyName)
        Dim valor = If(pos.Clave >= 0, lineas(pos.Clave).Substring(lineas(pos.Clave).IndexOf("="c) + 1).Trim(), If(lpDefault, ""))
        If valor.Length > nSize - 1 Then valor = valor.Substring(0, Math.Max(nSize - 1, 0))
        lpReturnedString.Clear().Append(valor)
        Return valor.Length
    End Function

    ''' <summary>
    ''' Creates the file, section or key as needed and replaces the key's value.
    ''' </summary>
    Public Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Boolean
        Dim lineas = LeeLineas(lpFileName)
        Dim pos = BuscaClave(lineas, lpAppName, lpKeyName)
        Dim linea = lpKeyName & "=" & lpString
        If pos.Clave >= 0 Then
            lineas(pos.Clave) = linea
        ElseIf pos.Seccion >= 0 Then
            lineas.Insert(pos.Fin, linea)
        Else
            lineas.Add("[" & lpAppName & "]")
            lineas.Add(linea)
        End If
        IO.File.WriteAllLines(lpFileName, lineas)
        Return True
    End Function

    Private Function LeeLineas(ByVal fichero As String) As List(Of String)
        Return If(IO.File.Exists(fichero), IO.File.ReadAllLines(fichero).ToList(), New List(Of String))
    End Function

    ''' <summary>
    ''' Line of the section's header, of the key (-1 when missing) and after the section's last
    ''' non-blank line; names compare without case, as Windows does.
    ''' </summary>
    Private Function BuscaClave(ByVal lineas As List(Of String), ByVal seccion As String, ByVal clave As String) As (Seccion As Integer, Clave As Integer, Fin As Integer)
        Dim res = (Seccion:=-1, Clave:=-1, Fin:=lineas.Count)
        For i = 0 To lineas.Count - 1
            Dim l = lineas(i).Trim()
            If l.StartsWith("[") Then
                If res.Seccion >= 0 Then Exit For
                If String.Equals(l.Trim("["c, "]"c), seccion, StringComparison.OrdinalIgnoreCase) Then res.Seccion = i : res.Fin = i + 1
            ElseIf res.Seccion >= 0 AndAlso l <> "" Then
                res.Fin = i + 1
                If String.Equals(l.Split("="c)(0).Trim(), clave, StringComparison.OrdinalIgnoreCase) AndAlso l.Contains("=") Then res.Clave = i
            End If
        Next
        Return res
    End Function
End Module
