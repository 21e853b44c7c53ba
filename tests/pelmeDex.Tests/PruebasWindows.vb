''' <summary>The jobs that call Windows DLLs, mapped under Mono by pelmeDex.dll.config.</summary>
Public Class PruebasWindows
    ''' <summary>
    ''' INI round trip: a missing key reads back as Nothing, a section is found with or without
    ''' brackets, the key "ruta" is found though it was written as "Ruta", and LeerInicialesDelIni
    ''' returns the stored value when the key exists and otherwise returns the default.
    ''' </summary>
    <Fact>
    Public Sub INI_EscribeLeeYBuscaSeccionesYLlaves()
        Dim Ini As String = ArchivoTemporal(".ini"), DeIni As New DeINIs
        DeIni.EscribeIni("Conexión", "Ruta", "servidor", Ini)
        Assert.Equal("servidor", DeIni.LeeIni("Conexión", "Ruta", Ini))
        Assert.Null(DeIni.LeeIni("Conexión", "Falta", Ini))
        Assert.True(DeIni.ExisteSeccionOllave(Ini, "[Conexión]"))
        Assert.True(DeIni.ExisteSeccionOllave(Ini, "Conexión", "ruta"))
        Assert.False(DeIni.ExisteSeccionOllave(Ini, "Conexión", "Falta"))
        Assert.False(DeIni.ExisteSeccionOllave(Ini, "Otra"))
        ' Puerto is absent, so the default "3306" is returned and, as the next line proves, also
        ' written to the file.
        Assert.Equal("3306", DeIni.LeerInicialesDelIni("Conexión", "Puerto", "3306", Ini))
        Assert.Equal("3306", DeIni.LeeIni("Conexión", "Puerto", Ini))
        ' Ruta already holds "servidor", so the default "otro" is neither returned nor written.
        Assert.Equal("servidor", DeIni.LeerInicialesDelIni("Conexión", "Ruta", "otro", Ini))
        ' Writing Nothing for a key leaves it reading back as Nothing, the same as a key never
        ' written.
        DeIni.EscribeIni("Conexión", "Vacio", Nothing, Ini)
        Assert.Null(DeIni.LeeIni("Conexión", "Vacio", Ini))
    End Sub

    <Fact>
    Public Sub Conectar_PideLosDatosSinServidorLosGrabaCifradosYCreaLaBase()
        Dim Ini As String = ArchivoTemporal(".ini"), Conex As New Conexion
        ' The database is dropped first so the test can see Conectar create it.
        Conexion().EjecutarSQL(Conexion(), "DROP DATABASE IF EXISTS pelmedex_conectar", False)

        Ventanas.Responder("frmDatosDeConexion", Sub(f)
                                                     ' The dialog opens with the database name taken from
                                                     ' the cMiBase passed to Conectar.
                                                     Assert.Equal("pelmedex_conectar", Control(Of TextBox)(f, "txtBaseDD").Text)
                                                     Llenar(f, Clave, "pelmedex_conectar")
                                                     Pulsar(f, "Button1")
                                                 End Sub)
        Assert.True(Conex.Conectar(New BasesDD With {.cMiBase = "pelmedex_conectar"}, Ini))
        Ventanas.Verificar()
        ' After a successful connect the splash form stays visible with this label until
        ' CerrarSplash, which disposes it.
        Assert.Equal("Verificando base de datos y tablas...", Conex.EtiquetaSplash.Text)
        Dim Splash As Form = Conex.EtiquetaSplash.FindForm
        Assert.True(Splash.Visible)
        Conex.CerrarSplash()
        Assert.True(Splash.IsDisposed)
        Assert.Equal("pelmedex_conectar", Escalar(Conexion(), "SHOW DATABASES LIKE 'pelmedex_conectar'"))
        ' The password is stored encrypted: the INI value differs from Clave but decrypts back to
        ' it.
        Dim Guardado As String = New DeINIs().LeeIni("Conexión", "Contraseña", Ini)
        Assert.NotEqual(Clave, Guardado)
        Assert.Equal(Clave, New Criptografia().Desencripta(Guardado))

        Dim deBdD As New BasesDD
        ' An empty BasesDD is filled from the now-complete INI with server, user, database and
        ' port 3306.
        Assert.True(Conex.Conectar(deBdD, Ini))
        Conex.CerrarSplash()
        Assert.Equal({Servidor, Usuario, "pelmedex_conectar"}, {deBdD.cRuta, deBdD.cUsuario, deBdD.cMiBase})
        Assert.Equal(3306, deBdD.cPuerto)

        ' A wrong password: the error, then the dialog again, where Finalizar gives up
        Call New DeINIs().EscribeIni("Conexión", "Contraseña", New Criptografia().Encripta("mala"), Ini)
        Ventanas.CerrarMensaje()
        Ventanas.Responder("frmDatosDeConexion", Sub(f) Pulsar(f, "btnFin"))
        Assert.False(Conex.Conectar(New BasesDD, Ini))
        Ventanas.Verificar()
        ' Only one message title is recorded, so the wrong password produces exactly one "Error"
        ' box before btnFin makes Conectar return False.
        Assert.Equal({"Error"}, Ventanas.Titulos)
    End Sub

    <Fact>
    Public Sub DatosDeConexion_ProbarAvisaYGrabarRechazaUnCampoVacio()
        Dim Ini As String = ArchivoTemporal(".ini")
        Conexion().EjecutarSQL(Conexion(), "DROP DATABASE IF EXISTS pelmedex_probar", False)
        ' With blEntrando set, Button2 tests the data: the right password shows "Atención" and
        ' creates the database (checked below), and "mala" shows "Error". Button1 with an empty
        ' database name writes no INI file and adds no message, and btnFin then leaves blContinuar
        ' False.
        Dim Dialogo As New frmDatosDeConexion With {.deBdD = New BasesDD, .stElIni = Ini, .blEntrando = True}
        Ventanas.Responder("frmDatosDeConexion", Sub(f)
                                                     Llenar(f, Clave, "pelmedex_probar")
                                                     Pulsar(f, "Button2")
                                                 End Sub)
        Ventanas.CerrarMensaje()
        Ventanas.Responder("frmDatosDeConexion", Sub(f)
                                                     Llenar(f, "mala", "pelmedex_probar")
                                                     Pulsar(f, "Button2")
                                                 End Sub)
        Ventanas.CerrarMensaje()
        Ventanas.Responder("frmDatosDeConexion", Sub(f)
                                                     Llenar(f, Clave, "")
                                                     Pulsar(f, "Button1")
                                                     Assert.False(IO.File.Exists(Ini))
                                                     Pulsar(f, "btnFin")
                                                 End Sub)
        Dialogo.ShowDialog()
        Ventanas.Verificar()
        Assert.Equal({"Atención", "Error"}, Ventanas.Titulos)
        Assert.False(Dialogo.blContinuar)
        Assert.Equal("pelmedex_probar", Escalar(Conexion(), "SHOW DATABASES LIKE 'pelmedex_probar'"))

        ' Outside the start, another server is saved and the dialog closes for the restart
        Dialogo = New frmDatosDeConexion With {.deBdD = New BasesDD With {.cRuta = "otro"}, .stElIni = Ini}
        ' Without blEntrando and with a server other than the cRuta "otro", saving hides the form
        ' and shows "El programa se cerrará". The Ruta key is stored encrypted, as the final
        ' assertion decrypts it.
        Ventanas.Responder("frmDatosDeConexion", Sub(f)
                                                     Llenar(f, Clave, "pelmedex_probar")
                                                     Pulsar(f, "Button1")
                                                     Assert.False(f.Visible)
                                                 End Sub)
        Ventanas.CerrarMensaje()
        Dialogo.ShowDialog()
        Ventanas.Verificar()
        Assert.Equal({"El programa se cerrará"}, Ventanas.Titulos)
        Assert.False(Dialogo.blContinuar)
        Assert.Equal(Servidor, New Criptografia().Desencripta(New DeINIs().LeeIni("Conexión", "Ruta", Ini)))
    End Sub

    <Fact>
    Public Sub Coordenadas_YAnchosDeColumnas_SeGrabanYSeLeen()
        Dim Ini As String = ArchivoTemporal(".ini")
        Dim Forma As New Form With {.Name = "frmPrueba", .StartPosition = FormStartPosition.Manual, .Left = 100, .Top = 120, .Width = 300, .Height = 200}
        Dim deForm As New deFormularios
        ' The bounds are saved, then overwritten with SetBounds, so the equality below proves
        ' LeerCoordenadas restored the saved 100, 120, 300, 200.
        deForm.GrabarCoordenadas(Forma, Ini)
        Forma.SetBounds(5, 6, 400, 250)
        deForm.LeerCoordenadas(Forma, Ini)
        Assert.Equal(New Rectangle(100, 120, 300, 200), Forma.Bounds)

        Dim Rejilla As New DataGridView With {.Name = "dgvDetalle"}
        Rejilla.Columns.Add("A", "A") : Rejilla.Columns.Add("B", "B")
        Dim Ctl As New Controles
        Ctl.GrabaTamañoColumnaDGV("Ventas", Rejilla, 0, 120, Ini)
        Ctl.GrabaTamañoColumnaDGV("Ventas", Rejilla, 1, 80, Ini)
        ' Column index -1 stores the row header width, so the three saved values come back as the
        ' two column widths and RowHeadersWidth.
        Ctl.GrabaTamañoColumnaDGV("Ventas", Rejilla, -1, 50, Ini)
        ' The widths are reset to 10 so the reads below must come from the INI.
        Rejilla.Columns(0).Width = 10 : Rejilla.Columns(1).Width = 10
        Ctl.LeerTamañosDGV("Ventas", Rejilla, Ini)
        Assert.Equal({120, 80, 50}, {Rejilla.Columns(0).Width, Rejilla.Columns(1).Width, Rejilla.RowHeadersWidth})
    End Sub

    <Fact>
    Public Sub MiliSegundos_DaLaParteDeMilisegundos()
        ' Five reads 7 ms apart sample different millisecond values, including some near the wrap.
        For i As Integer = 1 To 5
            Dim Leido As Integer = New Equipo().MiliSegundos()
            ' How far the clock has gone since the call, across the wrap at 1000
            Assert.InRange((Date.UtcNow.Millisecond - Leido + 1000) Mod 1000, 0, 15)
            Threading.Thread.Sleep(7)
        Next
    End Sub

    <Fact>
    Public Sub CrearODBCparaPZ_DejaUnDSNQueAbre()
        Dim deBdD As BasesDD = Conexion()
        deBdD.EjecutarSQL(deBdD, "CREATE DATABASE IF NOT EXISTS datos1", False)
        ' Opening the DSN over ODBC and getting "datos1" from SELECT DATABASE() shows the DSN
        ' points at that database.
        Call New Conexion().CrearODBCparaPZ("pelmedex-pz", deBdD)
        Using cnn As New Odbc.OdbcConnection("DSN=pelmedex-pz")
            cnn.Open()
            Assert.Equal("datos1", New Odbc.OdbcCommand("SELECT DATABASE()", cnn).ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub RedondearBordes_DejaFueraLasEsquinas()
        ' A 200 by 100 region with 40, 40 for the corners: the centre and the top-edge middle
        ' (100, 2) are inside, points 2 px from the top-left corner and 3 px from the bottom-right
        ' corner are cut off, and (250, 50) lies beyond the width.
        Dim Region As Region = New Efectos().RedondearBordes(200, 100, 40, 40)
        Assert.True(Region.IsVisible(100, 50))
        Assert.True(Region.IsVisible(100, 2))
        Assert.False(Region.IsVisible(2, 2))
        Assert.False(Region.IsVisible(197, 97))
        Assert.False(Region.IsVisible(250, 50))
    End Sub

    <Fact>
    Public Sub MoverFormulario_ConElBotonIzquierdoVuelveALaPantalla()
        Dim Area As Rectangle = SystemInformation.WorkingArea
        ' The same checks run against both deFormularios and yFormularios.
        For Each Mover As Action(Of Form, MouseButtons) In {
                Sub(f As Form, b As MouseButtons) Call New deFormularios With {.Formulario = f}.MoverFormulario(New MouseEventArgs(b, 1, 0, 0, 0)),
                Sub(f As Form, b As MouseButtons) Call New yFormularios With {.Formulario = f}.MoverFormulario(New MouseEventArgs(b, 1, 0, 0, 0))}
            Dim Forma As New Form With {.StartPosition = FormStartPosition.Manual, .Width = 300, .Height = 200}
            Forma.Location = New Point(Area.Width - 50, -20)
            ' A right-button event leaves the form where it is.
            Mover(Forma, MouseButtons.Right)
            Assert.Equal(New Point(Area.Width - 50, -20), Forma.Location)
            Mover(Forma, MouseButtons.Left)
            ' The form started 250 px past the right edge and 20 px above the top. A left-button
            ' event brings its right edge 5 px inside the width and its top to 1. With a width of
            ' 1920, x goes from 1870 to 1615, so the right edge is at 1915.
            Assert.Equal(New Point(Area.Width - 305, 1), Forma.Location)
        Next
    End Sub
End Class
