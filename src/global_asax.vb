Namespace ASP

    ''' <summary>Aplicación web (sin Global.asax)</summary>
    Public Class global_asax
        Inherits HttpApplication
    End Class

End Namespace
