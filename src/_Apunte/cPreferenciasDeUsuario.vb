Namespace _Apunte

    ''' <summary>Preferencias del usuario de la sesión</summary>
    Public Class cPreferenciasDeUsuario
    End Class

End Namespace
