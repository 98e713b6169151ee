Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Stand-in for the EMFSpoolfileReader library: a reader of EMF spool files (MS-EMFSPOOL). Each
''' page content record gives a page with its EMF drawn as Metafile and, as Texto, the text that
''' the EMF's text records draw.
''' </summary>
Namespace Global.EMFSpoolfileReader
    Public Class EMFPage
        ''' <summary>
        ''' The page's EMF made into a Bitmap: libgdiplus cannot draw a Metafile from a source
        ''' rectangle, as Ticket.Recorta does, but it draws the EMF's records into a Bitmap.
        ''' </summary>
        Public ReadOnly Property Metafile As Image
        Public ReadOnly Property Texto As String

        Friend Sub New(ByVal emf As Byte())
            Using emfStream As New MemoryStream(emf), dibujo As New Metafile(emfStream)
                Dim bmp As New Bitmap(dibujo.Width, dibujo.Height)
                bmp.SetResolution(dibujo.HorizontalResolution, dibujo.VerticalResolution)
                Using g = Graphics.FromImage(bmp)
                    g.DrawImage(dibujo, 0, 0, dibujo.Width, dibujo.Height)
                End Using
                Metafile = bmp
            End Using
            Dim textos As New List(Of String)
            Dim pos = 0
            While pos + 8 <= emf.Length
                Dim tipo = BitConverter.ToInt32(emf, pos)
                Dim tam = BitConverter.ToInt32(emf, pos + 4)
                If tipo = 14 OrElse tam < 8 OrElse pos + tam > emf.Length Then Exit While ' EMR_EOF
                If (tipo = 83 OrElse tipo = 84) AndAlso tam >= 76 Then ' EMR_EXTTEXTOUTA / EMR_EXTTEXTOUTW
                    Dim letras = BitConverter.ToInt32(emf, pos + 44)
                    Dim inicio = pos + BitConverter.ToInt32(emf, pos + 48)
                    textos.Add(If(tipo = 84, Text.Encoding.Unicode.GetString(emf, inicio, letras * 2), Text.Encoding.GetEncoding(1252).GetString(emf, inicio, letras)))
                End If
                pos += tam
            End While
            Texto = String.Join(Environment.NewLine, textos)
        End Sub
    End Class

    Public Class EMFSpoolfileReader
        ' EMRI_METAFILE, EMRI_FORM_METAFILE, EMRI_BW_METAFILE, EMRI_BW_FORM_METAFILE, EMRI_METAFILE_DATA
        Private Shared ReadOnly RegistrosDePagina As Integer() = {1, 9, 10, 11, 12}
        Public ReadOnly Property Pages As New List(Of EMFPage)

        Public Sub Reset()
            Pages.Clear()
        End Sub

        ''' <summary>Reads the spool file's pages; throws when it is not an EMF spool file.</summary>
        Public Function GetTruePageCount(ByVal fileName As String) As Integer
            Dim datos = File.ReadAllBytes(fileName)
            If datos.Length < 8 OrElse BitConverter.ToInt32(datos, 0) <> &H10000 Then
                Throw New InvalidDataException("No es un fichero de spool EMF")
            End If
            Dim pos = BitConverter.ToInt32(datos, 4)
            While pos + 8 <= datos.Length
                Dim id = BitConverter.ToInt32(datos, pos)
                Dim tam = BitConverter.ToInt32(datos, pos + 4)
                If tam < 0 OrElse pos + 8 + tam > datos.Length Then Throw New InvalidDataException("Registro truncado en " & pos)
                If RegistrosDePagina.Contains(id) Then
                    Dim emf(tam - 1) As Byte
                    Array.Copy(datos, pos + 8, emf, 0, tam)
                    Pages.Add(New EMFPage(emf))
                End If
                pos += 8 + ((tam + 3) And Not 3)
            End While
            Return Pages.Count
        End Function
    End Class
End Namespace
