''' <summary>The jobs that reach the maker's servers, here the stand-ins that setup.sh starts.</summary>
Public Class PruebasServidores
    <Fact>
    Public Sub IPpublica_DaLaDireccionDelEquipo()
        ' In this setup the address service answers with loopback. RegistraIngreso stores the same
        ' address in the new connected-users row and returns that row's Id.
        Assert.Equal("127.0.0.1", New Equipo().IPpublica())
        Dim deBdD As BasesDD = BaseNueva("pelmedex_ip")
        Dim Id As Short = New Conexion().RegistraIngreso(deBdD, New Odbc.OdbcConnection, "ANA", "dd/MM/yyyy")
        Assert.Equal("127.0.0.1", Fila(deBdD, "SELECT IP FROM usuariosconectados WHERE Id = " & Id)(0))
    End Sub

    <Fact>
    Public Sub PluginConexiones_AgregaYActualizaSuFila()
        Dim Central As BasesDD = Conexion("puntodev_dinamica")
        ' Removing license 77 first makes the counts start from zero.
        Central.EjecutarSQL(Central, "DELETE FROM plugins_conexiones WHERE Licencia = 77")
        Dim Complementos As New Plugins
        Complementos.PluginConexiones(4, 77, "servidor1", "ventas", "ana", "secreta", 3306)
        ' A repeated call with the same data adds no second row. A call with a different server
        ' and port updates the single existing row.
        Complementos.PluginConexiones(4, 77, "servidor1", "ventas", "ana", "secreta", 3306)
        Assert.Equal(1L, CLng(Escalar(Central, "SELECT COUNT(*) FROM plugins_conexiones WHERE Licencia = 77")))
        Complementos.PluginConexiones(4, 77, "servidor2", "ventas", "ana", "secreta", 3307)
        Dim Registro As DataRow = Fila(Central, "SELECT * FROM plugins_conexiones WHERE Licencia = 77")
        Assert.Equal({"4", "servidor2", "ventas", "ana", "secreta", "3307"},
                     {Registro("Plugin").ToString, Registro("Ruta"), Registro("BaseDeDatos"), Registro("Usuario"), Registro("Password"), Registro("Puerto").ToString})
        Assert.Equal(1L, CLng(Escalar(Central, "SELECT COUNT(*) FROM plugins_conexiones WHERE Licencia = 77")))
    End Sub

    <Fact>
    Public Sub Licencias_SeNieganSinDatosDeLicencia()
        Dim deBdD As BasesDD = Conexion(), Complementos As New Plugins
        ' With no license data, LicenciaDePlugins gives 0 and PluginsComprados gives 1000 N
        ' characters, so no plugin counts as bought.
        Assert.Equal(0L, Complementos.LicenciaDePlugins(deBdD))
        Assert.Equal(New String("N"c, 1000), Complementos.PluginsComprados(deBdD))
        Assert.False(Complementos.PluginComprado(1, 0, deBdD, False))
        ' Passing False suppresses the message. By default an Alerta box is shown, which
        ' CerrarMensaje closes.
        Ventanas.CerrarMensaje()
        Assert.False(Complementos.PluginComprado(1, 0, deBdD))
        Ventanas.Verificar()
        Assert.Equal({"Alerta"}, Ventanas.Titulos)

        ' PluginCorrecto checks the character at the 1-based position: s and S pass, n fails, and
        ' a position past the end fails.
        Assert.True(Complementos.PluginCorrecto("snS", 1))
        Assert.False(Complementos.PluginCorrecto("snS", 2))
        Assert.True(Complementos.PluginCorrecto("snS", 3))
        Assert.False(Complementos.PluginCorrecto("snS", 4))
    End Sub

    <Fact>
    Public Sub LeerDeConexion_LeeElINIQueGrabaElDialogo()
        Dim Ini As String = ArchivoTemporal(".ini")
        Ventanas.Responder("frmDatosDeConexion", Sub(f)
                                                     Llenar(f, Clave, "pelmedex")
                                                     Pulsar(f, "Button1")
                                                 End Sub)
        ' The queued handler fills and confirms the dialog, which writes the INI that
        ' LeerDeConexion reads back into the connection fields.
        Call New frmDatosDeConexion With {.deBdD = New BasesDD, .stElIni = Ini, .blEntrando = True}.ShowDialog()
        Ventanas.Verificar()

        Dim deBdD As New BasesDD, Complementos As New Plugins
        Assert.True(Complementos.LeerDeConexion(deBdD, Ini))
        Assert.Equal({Servidor, Usuario, Clave, "pelmedex"}, {deBdD.cRuta, deBdD.cUsuario, deBdD.cPassword, deBdD.cMiBase})
        Assert.Equal(3306, deBdD.cPuerto)
        Ventanas.CerrarMensaje()
        ' With Nothing and 3 as extra arguments, the same INI is not accepted and a message box
        ' appears.
        Assert.False(Complementos.LeerDeConexion(deBdD, Ini, Nothing, 3))
        Ventanas.Verificar()

        ' Storing a different password, encrypted with Encripta, makes the next read fail.
        Call New DeINIs().EscribeIni("Conexión", "Contraseña", New Criptografia().Encripta("mala"), Ini)
        Assert.False(Complementos.LeerDeConexion(deBdD, Ini))
    End Sub
End Class
