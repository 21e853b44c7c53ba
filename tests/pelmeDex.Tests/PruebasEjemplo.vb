''' <summary>
''' Runs the sample program end to end. Handlers queued on Ventanas answer the connection dialog,
''' the login form and the greeting form as each one opens. Main then runs with a new INI file.
''' Afterwards the connected-users table must show the supervisor logged out today.
''' </summary>
Public Class PruebasEjemplo
    <Fact>
    Public Sub Ejemplo_ConectaEntraSaludaYRegistraLaSalida()
        ' Dropping the sample database first means every run starts without it.
        Conexion().EjecutarSQL(Conexion(), "DROP DATABASE IF EXISTS pelmedex_ejemplo", False)
        Ventanas.Responder("frmDatosDeConexion", Sub(f)
                                                     Llenar(f, Clave, "pelmedex_ejemplo")
                                                     Pulsar(f, "Button1")
                                                 End Sub)
        Ventanas.Responder("frmLoginFlat", Sub(f)
                                               Assert.Equal("Ejemplo de pelmeDex", Control(Of Label)(f, "lblPrograma").Text)
                                               Escribir(f, "SUPERVISOR", "SUPERVISOR")
                                           End Sub)
        Ventanas.Responder("Form", Sub(f)
                                       Assert.Contains("Bienvenido, ADMINISTRADOR DEL SISTEMA", f.Controls.OfType(Of Label).Select(Function(l) l.Text))
                                       f.Controls.OfType(Of Button).Single.PerformClick()
                                   End Sub)
        Ejemplo.Programa.Main({ArchivoTemporal(".ini")})
        Ventanas.Verificar()
        Dim Registro As DataRow = Fila(Conexion("pelmedex_ejemplo"), "SELECT Usuario, Conectado, FechaSalida FROM usuariosconectados")
        ' Conectado must read back as 0 after the exit, and FechaSalida is compared as text in
        ' dd/MM/yyyy form.
        Assert.Equal({"SUPERVISOR", "0", Format(Now, "dd/MM/yyyy")}, {Registro(0), Registro(1).ToString, Registro(2)})
    End Sub
End Class
