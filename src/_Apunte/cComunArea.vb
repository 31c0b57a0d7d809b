Namespace _Apunte

    ''' <summary>Área de comunicación de la página: base de datos y textos</summary>
    Public Class cComunArea

        Public BaseDatos As cBaseDatos

        Public Sub New(ByVal conexion As ConnectionStringSettings)
            BaseDatos = New cBaseDatos(conexion)
        End Sub

        'un texto que empieza por "¬" es literal y se devuelve sin él
        Public Function GetWord(ByVal texto As String, ByVal parametros As Object) As String
            If texto.StartsWith("¬") Then Return texto.Substring(1)
            Return texto
        End Function

    End Class

End Namespace
