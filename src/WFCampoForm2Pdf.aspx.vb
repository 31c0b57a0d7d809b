Imports _Apunte
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Streams a binary column from one database row to the browser as a downloadable PDF, with the
''' table, column, key column, key value and file name taken from the query string. All the work
''' runs once the page has finished loading, and the shared communication object is prepared first
''' because both the database read and the error messages use it. The parameters are then checked
''' for presence and against character patterns, and the row is read into a byte array. On success
''' the response is replaced by those bytes and ended; problems found after preparation go to
''' TratarError, which passes the message through _com.GetWord and redirects.
''' </summary>
Public Class WFCampoForm2Pdf
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents mydiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected Const DEFAULT_FORMULARIOPRINCIPAL As String = "PanelControl.General"
    Private _tabla As String = ""
    Private _campo As String = ""
    Private _campoId As String = ""
    Private _id As String = ""
    Private _nombre As String = ""
    Private _com As cComunArea
    Private _PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so the Length test after a failed read works
    ''' when the read has not filled it.
    ''' </summary>
    Private _binario As Byte() = {}


    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property


    ''' <summary>
    ''' Runs at LoadComplete, so the page and session are ready before PrepararPagina_ builds _com,
    ''' which every later step uses.
    ''' </summary>
    Protected Sub Page_Loadcomplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        Try
            'actualizamos las variables globales de comunicación
            _com = cUtilMisc.PrepararPagina_(Me, _PreferenciasDeUsuario, True, False, True, True, False, 0, True)
            If _com Is Nothing Then
                'Si no se puede leer la com lo mensajes ha realizado el PrepararPagina_
                Exit Sub
            End If

            'leemos los parámetros de la url
            _tabla = Request.QueryString.Item("tabla")
            _campo = Request.QueryString.Item("campo")
            _campoId = Request.QueryString.Item("campoId")
            _id = Request.QueryString.Item("id")
            _nombre = Request.QueryString.Item("nombre")

            'comprobamos que esten filtrados
            If String.IsNullOrEmpty(_tabla) Then
                TratarError("¬Falta al menos uno de los parámetros requeridos en la URL. Nombre del parámetro: ""tabla"".")
            End If
            If String.IsNullOrEmpty(_campo) Then
                TratarError("¬Falta al menos uno de los parámetros requeridos en la URL. Nombre del parámetro: ""campo"".")
            End If
            If String.IsNullOrEmpty(_campoId) Then
                TratarError("¬Falta al menos uno de los parámetros requeridos en la URL. Nombre del parámetro: ""campoId"".")
            End If
            If String.IsNullOrEmpty(_id) Then
                TratarError("¬Falta al menos uno de los parámetros requeridos en la URL. Nombre del parámetro: ""id"".")
            End If
            If String.IsNullOrEmpty(_nombre) Then
                TratarError("¬Falta al menos uno de los parámetros requeridos en la URL. Nombre del parámetro: ""nombre"".")
            End If

            'solo se admiten nombres e identificadores simples en la consulta
            Dim patronSeguro As String = "^[A-Za-z0-9_.]+$"
            ' If() turns a missing parameter into an empty string, which fails the pattern instead
            ' of making Regex.IsMatch throw on Nothing; the id pattern drops the dot, so "42"
            ' passes but "4.2" does not.
            If Not Regex.IsMatch(If(_tabla, ""), patronSeguro) OrElse Not Regex.IsMatch(If(_campo, ""), patronSeguro) _
                OrElse Not Regex.IsMatch(If(_campoId, ""), patronSeguro) OrElse Not Regex.IsMatch(If(_id, ""), "^[A-Za-z0-9_]+$") Then
                TratarError("¬Alguno de los parámetros de la URL no tiene un valor válido.")
                Exit Sub
            End If

            'leemos y mostramos el pfd
            If _com.BaseDatos.LeerArchivo(_tabla, _campo & "DATOS", String.Format("WHERE {0}={1}", _campoId, _id), _binario, -1) Then
                ' Clearing drops any buffered page output, so only the PDF bytes reach the client.
                Response.Clear()
                Response.ContentType = "application/pdf"
                Response.AppendHeader("content-disposition", "attachment; filename=" + _nombre)
                Response.BinaryWrite(_binario)
                ' Response.End raises ThreadAbortException, and the Catch filter lets it pass so a
                ' finished download is not reported as an error.
                Response.End()
            Else
                'informamos del error 
                If _binario.Length = 0 Then
                    TratarError("¬No se puede leer el fichero porque no tiene contenido binario.")
                Else
                    TratarError("¬No se puede leer el fichero (motivo no especificado).")
                End If
            End If

        Catch ex As Exception When Not TypeOf ex Is Threading.ThreadAbortException
            ' Any other exception, including one from the database read, ends in the generic
            ' message.
            TratarError("¬No se puede leer el fichero (motivo no especificado).")
        End Try

    End Sub

    Protected Sub TratarError(ByVal mensaje As String)

        ' Needs the _com set up in Page_Loadcomplete.
        Dim msg As String = _com.GetWord(mensaje, Nothing)
        cUtilMisc.MensajeRedirect(msg, Response, Session, "WFCampoForm2Pdf", True, 1, False)

    End Sub

End Class
