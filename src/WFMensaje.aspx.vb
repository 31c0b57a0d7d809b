'muestra el mensaje que ha dejado en la sesión cUtilMisc.MensajeRedirect
Public Class WFMensaje
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Write(Server.HtmlEncode(Session("Mensaje")))
    End Sub

End Class
