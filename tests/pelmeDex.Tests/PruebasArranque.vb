''' <summary>
''' Tests the start-up pieces: both encodings, the period text built by FechaCompleta, the login
''' through Conexion.PedirUsuario and the text editor. Tests that open windows queue their answers
''' in Ventanas before the blocking call and call Ventanas.Verificar after it, so a step that failed
''' or never ran fails the test. BaseConUsuario gives the login test a fresh database holding
''' exactly one user.
''' </summary>
Public Class PruebasArranque
    <Fact>
    Public Sub DEncriptar_DevuelveElTextoEnAmbosModos()
        Dim Cripto As New Criptografia
        Dim Texto As String = " Contraseña; con ""comillas"" "
        Dim Cifrado As String = Cripto.Encripta(Texto)
        Assert.Equal(Texto, Cripto.Desencripta(Cifrado))
        ' The cipher text must hold only characters 33 to 126 and no semicolon or quote, so it can
        ' sit in an INI line or an SQL literal unchanged.
        Assert.Matches("^[!-~]+$", Cifrado)
        Assert.DoesNotContain(";", Cifrado)
        Assert.DoesNotContain("""", Cifrado)
        Assert.Equal("", Cripto.Desencripta(Nothing))

        ' With blParaINI False each character in 32-126 is shifted by the key within that range,
        ' so the length is kept: "A" (65) at position 0 gives (65-32+7+95) Mod 95 + 32 = 72, "H".
        Dim Acceso As String = SuModulo.DEncriptar("Archivo de acceso, 2026", True, False)
        Assert.Equal(Len("Archivo de acceso, 2026"), Len(Acceso))
        Assert.NotEqual("Archivo de acceso, 2026", Acceso)
        ' Characters outside 32-126 pass through unshifted, so the result stays within 0-255 for
        ' this Latin text.
        Assert.All(Acceso.ToCharArray, Sub(c) Assert.InRange(AscW(c), 0, 255))
        Assert.Equal("Archivo de acceso, 2026", SuModulo.DEncriptar(Acceso, False, False))
    End Sub

    <Fact>
    Public Sub FechaCompleta_NombraElPeriodo()
        ' Month names come from the current culture; fixing es-MX makes the expected Spanish text
        ' hold on any machine.
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
        Dim Cad As New Cadenas
        ' Same month and year gives the short form with the month once; different years spell out
        ' both dates; with one date the text starts with "Desde el".
        Assert.Equal("Del 5 al 9 de marzo del 2026", Cad.FechaCompleta("2026-03-05", "2026-03-09"))
        Assert.Equal("Del 5 de marzo del 2025 al 9 de abril del 2026", Cad.FechaCompleta("2025-03-05", "2026-04-09"))
        Assert.Equal("Desde el 5 de marzo del 2026", Cad.FechaCompleta("2026-03-05"))
    End Sub

    Private Function BaseConUsuario() As BasesDD
        ' Builds the user through AgregaCampo and AgregarRegistro on a fresh table, so that user
        ' gets Id 1, which the login test checks.
        Dim deBdD As BasesDD = BaseNueva("pelmedex_login")
        Dim AU As New AuxiliarUsuarios, cnn As New Odbc.OdbcConnection
        deBdD.AbrirBdD(cnn, deBdD)
        ' Values pass through the AU.Escribe functions, so the stored form is what the login's Lee
        ' expressions read back; the apostrophe in the name tests quoting.
        deBdD.AgregaCampo("Usuario", AU.EscribeUsuario("ANA"), Nothing)
        deBdD.AgregaCampo("Nombre", AU.EscribeNombre("Ana O'Brien López"), Nothing)
        deBdD.AgregaCampo("Codigo", AU.EscribePassword("secreta"), Nothing)
        deBdD.AgregaCampo("Modulos", AU.EscribeModulos("SNS"), Nothing)
        deBdD.AgregaCampo("MasDatos", AU.EscribeMasDatos("extra"), Nothing)
        deBdD.AgregaCampo("ColorFondo", "255", Nothing)
        Assert.True(deBdD.AgregarRegistro(cnn, "usuarios"))
        cnn.Close()
        Return deBdD
    End Function

    <Fact>
    Public Sub PedirUsuario_EntraSoloConLaContraseñaCorrecta()
        Dim deBdD As BasesDD = BaseConUsuario()
        Dim Conex As New Conexion, AU As New AuxiliarUsuarios, Usuario As New Ejemplo.Programa.UsuarioActual

        ' Queued before PedirUsuario because that call blocks on the modal login; the timer in
        ' Ventanas types the answer.
        Ventanas.Responder("frmLoginFlat", Sub(f) Escribir(f, "ANA", "secreta"))
        Assert.True(Conex.PedirUsuario(deBdD, AU, Usuario))
        Ventanas.Verificar()
        Assert.Equal("ANA", Usuario.Usuario)
        ' PedirUsuario fills both AU and the UsuarioActual passed in, including the numeric
        ' ColorFondo stored as "255".
        Assert.Equal("Ana O'Brien López", AU.objNombre)
        Assert.Equal("SNS", Usuario.Modulos)
        Assert.Equal("extra", Usuario.MasDatos)
        Assert.Equal(255, Usuario.ColorFondo)
        Assert.Equal(1, Usuario.IdUsuario)

        ' Five steps for one call: a wrong-case password and an unknown user each bring an
        ' "Acceso" message that is closed, then Cancelar ends the call with False and clears the
        ' user set by the previous call.
        Ventanas.Responder("frmLoginFlat", Sub(f) Escribir(f, "ANA", "Secreta"))
        Ventanas.CerrarMensaje()
        Ventanas.Responder("frmLoginFlat", Sub(f) Escribir(f, "NADIE", "secreta"))
        Ventanas.CerrarMensaje()
        Ventanas.Responder("frmLoginFlat", Sub(f) Pulsar(f, "btnCancelar"))
        Assert.False(Conex.PedirUsuario(deBdD, AU, Usuario))
        Ventanas.Verificar()
        Assert.Equal({"Acceso", "Acceso"}, Ventanas.Titulos)
        Assert.Null(Usuario.Usuario)
    End Sub

    <Fact>
    Public Sub EditarTexto_GrabaElArchivoSoloAlAceptar()
        Dim Archivo As String = ArchivoTemporal(".txt")
        IO.File.WriteAllText(Archivo, "uno")
        ' The window position saved in the INI file must survive both edits unchanged, as checked
        ' at the end.
        Dim Ini As String = ArchivoTemporal(".ini")
        Call New DeINIs().EscribeIni("frmEditor", "Izquierda", "40", Ini)
        Call New DeINIs().EscribeIni("frmEditor", "Arriba", "60", Ini)
        Dim Editor As New EdicionTexto With {.ArchivoAEditar = Archivo, .ArchivoConfiguracion = Ini}

        ' Cancelar after changing the box returns False and leaves the file as it was.
        Ventanas.Responder("frmEditor", Sub(f)
                                            Assert.Equal("uno", Control(Of TextBox)(f, "artEditor").Text)
                                            Control(Of TextBox)(f, "artEditor").Text = "dos"
                                            Pulsar(f, "btnCancelar")
                                        End Sub)
        Assert.False(Editor.EditarTexto())
        Assert.Equal("uno", IO.File.ReadAllText(Archivo))

        ' Aceptar writes the box to the file, returns True and exposes the new text through
        ' Contenido.
        Ventanas.Responder("frmEditor", Sub(f)
                                            Control(Of TextBox)(f, "artEditor").Text = "dos"
                                            Pulsar(f, "btnAceptar")
                                        End Sub)
        Assert.True(Editor.EditarTexto())
        Ventanas.Verificar()
        Assert.Equal("dos", IO.File.ReadAllText(Archivo))
        Assert.Equal("dos", Editor.Contenido)
        Assert.Equal({"40", "60"}, {New DeINIs().LeeIni("frmEditor", "Izquierda", Ini), New DeINIs().LeeIni("frmEditor", "Arriba", Ini)})
    End Sub
End Class
