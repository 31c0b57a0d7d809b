Namespace _Apunte

    ''' <summary>Acceso a la base de datos de una entrada connectionStrings del Web.config</summary>
    Public Class cBaseDatos

        Private _conexion As ConnectionStringSettings

        Public Sub New(ByVal conexion As ConnectionStringSettings)
            _conexion = conexion
        End Sub

        'lee en datos los bytes del campo del registro de la tabla que cumple el filtro; True si hay bytes
        Public Function LeerArchivo(ByVal tabla As String, ByVal campo As String, ByVal filtro As String, ByRef datos As Byte(), ByVal registro As Integer) As Boolean
            Using con As DbConnection = DbProviderFactories.GetFactory(_conexion.ProviderName).CreateConnection()
                con.ConnectionString = _conexion.ConnectionString
                con.Open()
                Using cmd As DbCommand = con.CreateCommand()
                    cmd.CommandText = String.Format("SELECT {0} FROM {1} {2}", campo, tabla, filtro)
                    datos = If(TryCast(cmd.ExecuteScalar(), Byte()), New Byte() {})
                End Using
            End Using
            Return datos.Length > 0
        End Function

    End Class

End Namespace
