'pruebas de la página arrancada con ./start, por HTTP
Public Class WFCampoForm2PdfTests

    ''' <summary>
    ''' Tests call the running page over HTTP and check its answers against rows seeded in the
    ''' SQLite database. The shared constructor rebuilds the Archivos table once, before any test
    ''' runs: row 1 holds _pdf and row 2 holds NULL. Pedir sends each request, and the tests check
    ''' either the downloaded bytes and headers or the message shown after the redirect to
    ''' WFMensaje.
    ''' </summary>
    Private Shared ReadOnly _pdf As Byte() = {37, 80, 68, 70, 0, 255}

    Shared Sub New()
        'los registros de prueba, en la base de datos del Web.config
        Using con As DbConnection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection()
            ' The relative path is resolved against the working directory, so the tests must run
            ' four directory levels below the folder that holds src.
            con.ConnectionString = "Data Source=" & Path.GetFullPath("../../../../src/App_Data/Apunte.db")
            con.Open()
            Dim cmd As DbCommand = con.CreateCommand()
            ' Row 2 is NULL so that the theory can reach the page's no-content message.
            cmd.CommandText = "DROP TABLE IF EXISTS Archivos; CREATE TABLE Archivos(Id INTEGER, PdfDATOS BLOB); INSERT INTO Archivos VALUES(1, @pdf), (2, NULL)"
            Dim p As DbParameter = cmd.CreateParameter()
            p.ParameterName = "@pdf"
            p.Value = _pdf
            cmd.Parameters.Add(p)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Pedir(ByVal consulta As String) As HttpWebResponse
        Dim peticion As HttpWebRequest = WebRequest.Create("http://127.0.0.1:8080/WFCampoForm2Pdf.aspx?" & consulta)
        ' Without a cookie container, the session cookie would not be sent on the automatic
        ' redirect, and WFMensaje would not find the message stored in the session.
        peticion.CookieContainer = New CookieContainer()
        Return peticion.GetResponse()
    End Function

    <Fact>
    Public Sub DescargaElPdfDelCampo()
        Using r As HttpWebResponse = Pedir("tabla=Archivos&campo=Pdf&campoId=Id&id=1&nombre=a.pdf"), datos As New MemoryStream()
            r.GetResponseStream().CopyTo(datos)
            Assert.Equal("application/pdf", r.ContentType)
            Assert.Equal("attachment; filename=a.pdf", r.Headers("content-disposition"))
            Assert.Equal(_pdf, datos.ToArray())
        End Using
    End Sub

    <Theory>
    <InlineData("tabla=Archivos&campo=Pdf&campoId=Id&id=1", "Falta al menos uno de los parámetros requeridos en la URL. Nombre del parámetro: ""nombre"".")>
    <InlineData("tabla=Archivos&campo=Pdf&campoId=Id&id=1%20OR%201=1&nombre=a.pdf", "Alguno de los parámetros de la URL no tiene un valor válido.")>
    <InlineData("tabla=Archivos&campo=Pdf&campoId=Id&id=2&nombre=a.pdf", "No se puede leer el fichero porque no tiene contenido binario.")>
    Public Sub MuestraElMensajeDeLaPagina(ByVal consulta As String, ByVal mensaje As String)
        Using r As HttpWebResponse = Pedir(consulta), lector As New StreamReader(r.GetResponseStream())
            ' ResponseUri holds the final address after the redirect has been followed.
            Assert.EndsWith("/WFMensaje.aspx", r.ResponseUri.AbsolutePath)
            ' HtmlDecode undoes the Server.HtmlEncode that WFMensaje applies, so the message can
            ' be compared as plain text.
            Assert.Equal(mensaje, WebUtility.HtmlDecode(lector.ReadToEnd()))
        End Using
    End Sub

End Class
