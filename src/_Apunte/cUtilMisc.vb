Namespace _Apunte

    ''' <summary>Utilidades comunes de las páginas</summary>
    Public Class cUtilMisc

        'devuelve el área de comunicación con la base de datos BaseDatos del Web.config
        Public Shared Function PrepararPagina_(ByVal pagina As Page, ByRef preferencias As cPreferenciasDeUsuario, ByVal a As Boolean, ByVal b As Boolean, ByVal c As Boolean, ByVal d As Boolean, ByVal e As Boolean, ByVal n As Integer, ByVal f As Boolean) As cComunArea
            Return New cComunArea(ConfigurationManager.ConnectionStrings("BaseDatos"))
        End Function

        'guarda el mensaje en la sesión y lleva a la página WFMensaje, que lo muestra
        Public Shared Sub MensajeRedirect(ByVal mensaje As String, ByVal response As HttpResponse, ByVal session As SessionState.HttpSessionState, ByVal origen As String, ByVal terminar As Boolean, ByVal n As Integer, ByVal b As Boolean)
            session("Mensaje") = mensaje
            response.Redirect("WFMensaje.aspx", terminar)
        End Sub

    End Class

End Namespace
