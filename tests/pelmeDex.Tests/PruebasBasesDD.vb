''' <summary>The database jobs against MariaDB.</summary>
Public Class PruebasBasesDD
    ''' <summary>
    ''' SiCreaUsuarioDefault must add SUPERVISOR only to an empty usuarios table, and that user must
    ''' then be able to log in.
    ''' </summary>
    <Fact>
    Public Sub SiCreaUsuarioDefault_CreaSUPERVISORUnaSolaVez()
        Dim deBdD As BasesDD = BaseNueva("pelmedex_default")
        Dim AU As New AuxiliarUsuarios, Usuario As New Ejemplo.Programa.UsuarioActual
        ' The same AU, with these four strings, writes SUPERVISOR and builds the login queries, so
        ' both sides must agree on the stored form.
        Call New Criptografia().AsignarCodecs(AU, "11", "22", "33", "44")
        AU.SiCreaUsuarioDefault(deBdD, 30)
        ' The second call finds a user already there and adds none, so the count stays 1.
        AU.SiCreaUsuarioDefault(deBdD, 30)
        Assert.Equal(1L, CLng(Escalar(deBdD, "SELECT COUNT(*) FROM usuarios")))

        Ventanas.Responder("frmLoginFlat", Sub(f) Escribir(f, "SUPERVISOR", "SUPERVISOR"))
        Assert.True(New Conexion().PedirUsuario(deBdD, AU, Usuario))
        Ventanas.Verificar()
        Assert.Equal("ADMINISTRADOR DEL SISTEMA", Usuario.Nombre)
        ' The 30 given to SiCreaUsuarioDefault becomes 30 "S" in Modulos, one per module.
        Assert.Equal(New String("S"c, 30), Usuario.Modulos)
    End Sub

    <Fact>
    Public Sub RegistraIngresoYSalida_UsanUnaFilaPorUsuario()
        ' RegistraIngreso keeps one row per user name in usuariosconectados and returns its Id;
        ' RegistraSalida marks that row as out.
        Dim deBdD As BasesDD = BaseNueva("pelmedex_ingreso")
        Dim Conex As New Conexion, cnn As New Odbc.OdbcConnection
        Dim Id As Short = Conex.RegistraIngreso(deBdD, cnn, "ANA", "yyyy/MM/dd")
        Dim Registro As DataRow = Fila(deBdD, "SELECT * FROM usuariosconectados WHERE Id = " & Id)
        ' The entry date is written with the pattern passed in, and Equipo is the machine name.
        Assert.Equal({"ANA", "1", Format(Now, "yyyy/MM/dd"), Environment.MachineName},
                     {Registro("Usuario"), Registro("Conectado").ToString, Registro("FechaIngreso"), Registro("Equipo")})
        ' The entry time is stored as hours and minutes only.
        Assert.Matches("^\d\d:\d\d$", Registro("HoraIngreso"))

        ' The exit date uses its own pattern, independent of the one used at entry.
        Conex.RegistraSalida(deBdD, cnn, Id, "dd-MM-yyyy")
        Registro = Fila(deBdD, "SELECT * FROM usuariosconectados WHERE Id = " & Id)
        Assert.Equal({"0", Format(Now, "dd-MM-yyyy")}, {Registro("Conectado").ToString, Registro("FechaSalida")})

        ' The same user again reuses its row and Id; a new user adds a second row.
        Assert.Equal(Id, Conex.RegistraIngreso(deBdD, cnn, "ANA", "yyyy/MM/dd"))
        Assert.NotEqual(Id, Conex.RegistraIngreso(deBdD, cnn, "LUIS", "yyyy/MM/dd"))
        Assert.Equal(2L, CLng(Escalar(deBdD, "SELECT COUNT(*) FROM usuariosconectados")))
        ' A backslash in the name is stored and matched literally, so "PC\ANA" gets one row on
        ' repeated entries.
        Id = Conex.RegistraIngreso(deBdD, cnn, "PC\ANA", "yyyy/MM/dd")
        Assert.Equal(Id, Conex.RegistraIngreso(deBdD, cnn, "PC\ANA", "yyyy/MM/dd"))
        Assert.Equal("PC\ANA", Fila(deBdD, "SELECT Usuario FROM usuariosconectados WHERE Id = " & Id)(0))
        Assert.Equal(3L, CLng(Escalar(deBdD, "SELECT COUNT(*) FROM usuariosconectados")))

        ' A user name longer than the column: one error and no entry
        Ventanas.CerrarMensaje()
        ' The message is answered first because it blocks RegistraIngreso; 0 is the Id returned
        ' for the failed insert.
        Assert.Equal(0S, Conex.RegistraIngreso(deBdD, cnn, New String("X"c, 51), "yyyy/MM/dd"))
        Ventanas.Verificar()
        Assert.Equal({"ERROR"}, Ventanas.Titulos)
        Assert.Equal(3L, CLng(Escalar(deBdD, "SELECT COUNT(*) FROM usuariosconectados")))
    End Sub

    <Fact>
    Public Sub TreeModulos_CargaMarcaYEscribeLosModulos()
        Dim deBdD As BasesDD = BaseNueva("pelmedex_modulos")
        ' The second value is the depth: each row hangs under the nearest earlier row one level
        ' up, so Cancelar (3) falls under Facturas, and Pedidos under Compras.
        deBdD.EjecutarSQL(deBdD, "INSERT INTO modulos VALUES (1,1,1,'Ventas'),(2,2,2,'Facturas'),(3,3,3,'Cancelar')," &
                                 "(4,2,4,'Clientes'),(5,1,5,'Compras'),(6,2,6,'Pedidos')")
        ' One character per row, in row order: Ventas S, Facturas S, Cancelar N, Clientes S,
        ' Compras N, Pedidos S.
        Dim Arbol As New TreeView, Modulos As New TreeModulos, Lista As String = "SSNSNS"
        Modulos.CargarModulos(Arbol, Lista, deBdD)
        Dim Ventas As TreeNode = Arbol.Nodes(0), Compras As TreeNode = Arbol.Nodes(1)
        Assert.Equal({"Ventas", "Compras"}, {Ventas.Text, Compras.Text})
        Assert.Equal({"Facturas", "Clientes"}, {Ventas.Nodes(0).Text, Ventas.Nodes(1).Text})
        Assert.Equal("Cancelar", Ventas.Nodes(0).Nodes(0).Text)
        Assert.Equal("Pedidos", Compras.Nodes(0).Text)
        Assert.Equal({True, True, False, True, False, True},
                     {Ventas.Checked, Ventas.Nodes(0).Checked, Ventas.Nodes(0).Nodes(0).Checked, Ventas.Nodes(1).Checked, Compras.Checked, Compras.Nodes(0).Checked})

        ' Checking a node checks its children.
        Compras.Checked = True
        Modulos.NodoCheck(New TreeViewEventArgs(Compras), Arbol, Lista)
        Assert.True(Compras.Nodes(0).Checked)
        ' Unchecking a node clears all its descendants, grandchildren included.
        Ventas.Checked = False
        Modulos.NodoCheck(New TreeViewEventArgs(Ventas), Arbol, Lista)
        Assert.False(Ventas.Nodes(1).Checked)
        Assert.False(Ventas.Nodes(0).Nodes(0).Checked)
        ' A child cannot stay checked while its parent is unchecked: NodoCheck undoes it.
        Ventas.Nodes(0).Checked = True
        Modulos.NodoCheck(New TreeViewEventArgs(Ventas.Nodes(0)), Arbol, Lista)
        Assert.False(Ventas.Nodes(0).Checked)
        ' Read back in row order: four N under the cleared Ventas, then S for Compras and Pedidos.
        Assert.Equal("NNNNSS", Modulos.CadenaModulos(Arbol, Lista))
    End Sub

    <Fact>
    Public Sub Configuracion_IniciaGrabaYLeeCadaTipo()
        Dim deBdD As BasesDD = BaseNueva("pelmedex_config"), cnn As New Odbc.OdbcConnection
        deBdD.AbrirBdD(cnn, deBdD)
        deBdD.IniciaDato("Empresa", "Abarrotes", "C", "Nombre", cnn)
        deBdD.IniciaDato("Iva", 16, "N", "Tasa", cnn)
        deBdD.IniciaDato("Cierre", #3/5/2026#, "F", "", cnn)
        deBdD.IniciaDato("Activo", True, "L", "", cnn)
        deBdD.IniciaDato("Fondo", "10,20,30", "R", "", cnn)
        deBdD.IniciaDato("Letras", "Red", "R", "", cnn)
        ' An existing key in other case is not replaced: LeeDato("Empresa") still gives
        ' "Abarrotes".
        deBdD.IniciaDato("empresa", "Otra", "C", "", cnn)
        deBdD.IniciaDato("Abierto", True, "B", "", cnn)
        deBdD.IniciaDato("Cerrado", False, "B", "", cnn)
        deBdD.IniciaDato("Inicio", "2026-01-31", "d", "", cnn)
        Assert.Equal("Abarrotes", deBdD.LeeDato("Empresa", cnn))
        ' With the fourth argument True, LeeDato returns the description instead of the value.
        Assert.Equal("Nombre", deBdD.LeeDato("Empresa", cnn, , True))
        ' Type N is returned as a Double.
        Assert.Equal(16.0, deBdD.LeeDato("Iva", cnn))
        Assert.Equal(#3/5/2026#, deBdD.LeeDato("Cierre", cnn))
        Assert.Equal(True, deBdD.LeeDato("Activo", cnn))
        Assert.Equal(Color.FromArgb(10, 20, 30), deBdD.LeeDato("Fondo", cnn))
        Assert.Equal(Color.Red, deBdD.LeeDato("Letras", cnn))
        Assert.Equal({True, #1/31/2026#}, {deBdD.LeeDato("Abierto", cnn), deBdD.LeeDato("Inicio", cnn)})
        ' An absent key reads as False.
        Assert.Equal(False, deBdD.LeeDato("Falta", cnn))

        ' GrabaDato converts the text by the key's stored type: "8.5" becomes 8.5, and a text that
        ' is no date reads back as Nothing.
        deBdD.GrabaDato("Iva", "8.5", cnn)
        deBdD.GrabaDato("Cierre", "no es fecha", cnn)
        deBdD.GrabaDato("Activo", False, cnn)
        deBdD.GrabaDato("Empresa", "O'Brien", cnn)
        deBdD.GrabaDato("Fondo", "0,0,255", cnn)
        deBdD.GrabaDato("Cerrado", True, cnn)
        deBdD.GrabaDato("Inicio", "2026-02-28", cnn)
        ' Saving an absent key returns Nothing.
        Assert.Null(deBdD.GrabaDato("Falta", "x", cnn))
        Assert.Equal(8.5, deBdD.LeeDato("Iva", cnn))
        Assert.Null(deBdD.LeeDato("Cierre", cnn))
        Assert.Equal(False, deBdD.LeeDato("Activo", cnn))
        Assert.Equal("O'Brien", deBdD.LeeDato("Empresa", cnn))
        Assert.Equal({Color.FromArgb(0, 0, 255), True, #2/28/2026#},
                     {deBdD.LeeDato("Fondo", cnn), deBdD.LeeDato("Cerrado", cnn), deBdD.LeeDato("Inicio", cnn)})
        deBdD.CerrarBdD(cnn)
    End Sub

    <Fact>
    Public Sub Registros_SeAgreganActualizanYConsultan()
        Dim deBdD As BasesDD = BaseNueva("pelmedex_datos"), cnn As New Odbc.OdbcConnection
        ' EjecutarSQL reports bad SQL by returning False rather than throwing.
        Assert.True(deBdD.EjecutarSQL(deBdD, "CREATE TABLE articulos (Id INT AUTO_INCREMENT PRIMARY KEY, Nombre VARCHAR(50), Precio DOUBLE)"))
        Assert.False(deBdD.EjecutarSQL(deBdD, "CREATE TABLA mal"))
        Assert.True(deBdD.AbrirBdD(cnn, deBdD))
        ' Backslashes in the names must arrive unchanged, as checked for Ids 4 and 5.
        For Each Articulo As String() In {({"Sal", "5"}), ({"Azúcar", "20.5"}), ({"Café", "12"}), ({"C:\tmp\nota.txt", "1"}), ({"fin\", "2"})}
            deBdD.AgregaCampo("Nombre", Articulo(0))
            ' With Nothing as third argument the value goes into the SQL as written; with two
            ' arguments it becomes a "?" parameter, as the UPDATE text shows.
            deBdD.AgregaCampo("Precio", Articulo(1), Nothing)
            Assert.True(deBdD.AgregarRegistro(cnn, "articulos"))
        Next
        Assert.Equal(5L, deBdD.LastId(cnn, "articulos"))
        Assert.Equal({"C:\tmp\nota.txt", "fin\"}, {Fila(deBdD, "SELECT Nombre FROM articulos WHERE Id = 4")(0), Fila(deBdD, "SELECT Nombre FROM articulos WHERE Id = 5")(0)})
        deBdD.EjecutarSQL(deBdD, "DELETE FROM articulos WHERE Id > 3")
        ' Id 1 already exists, so this insert fails and returns False.
        deBdD.AgregaCampo("Id", "1", Nothing)
        Assert.False(deBdD.AgregarRegistro(cnn, "articulos", False))

        deBdD.AgregaCampo("Nombre", "Sal de mar's")
        deBdD.AgregaCampo("Precio", "7.5", Nothing)
        deBdD.ActualizarRegistro(cnn, "articulos", "Id = 1")
        Assert.Equal("UPDATE articulos SET Nombre=?,Precio=7.5  WHERE Id = 1", deBdD.SentenciaSQL)
        deBdD.AgregaCampo("Precio", "20.5", Nothing)
        deBdD.ActualizarRegistro(cnn, "articulos", "WHERE Id = 2")
        Assert.Equal(20.5, Fila(deBdD, "SELECT Precio FROM articulos WHERE Id = 2")(0))

        Dim Lector As Odbc.OdbcDataReader = Nothing
        ' AbrirConsulta builds the SELECT from the table with its clause and the column list; the
        ' order by price gives 7.5, 12, 20.5.
        Assert.True(deBdD.AbrirConsulta(Lector, cnn, "Articulos WHERE Precio > 7 ORDER BY Precio", "Nombre"))
        Dim Nombres As New List(Of String)
        While Lector.Read : Nombres.Add(Lector(0)) : End While
        Lector.Close()
        Assert.Equal({"Sal de mar's", "Café", "Azúcar"}, Nombres)
        ' A query with no rows returns False but still leaves a reader to close.
        Assert.False(deBdD.EjecutarConsulta(Lector, cnn, "SELECT * FROM articulos WHERE Precio > 100"))
        Lector.Close()

        Dim Adaptador As Object = Nothing, Datos As New DataSet, Registro As DataRow = Nothing
        Assert.True(deBdD.AbrirTabla(Adaptador, Datos, cnn, "articulos"))
        Assert.Equal(3, Datos.Tables("articulos").Rows.Count)
        ' Given a table and condition, AbrirDataRow loads the first matching row; it returns False
        ' when no row matches.
        Assert.True(deBdD.AbrirDataRow(cnn, Registro, "articulos WHERE Id = 3"))
        Assert.Equal("Café", Registro("Nombre"))
        Assert.False(deBdD.AbrirDataRow(cnn, Registro, "SELECT * FROM articulos WHERE Id = 9"))

        Assert.Equal(20.5, Val(deBdD.FuncionSQL(cnn, "articulos", "MAX(Precio)")))
        ' LastRec counts rows, 0 when none match; Sum adds Ids 2 and 3, 20.5 + 12 = 32.5, and
        ' gives 0 for no rows.
        Assert.Equal(3, deBdD.LastRec(cnn, "articulos"))
        Assert.Equal(0, deBdD.LastRec(cnn, "articulos WHERE Precio > 100"))
        Assert.Equal(32.5, deBdD.Sum(cnn, "articulos WHERE Id > 1", "Precio"))
        Assert.Equal(0.0, deBdD.Sum(cnn, "articulos WHERE Id > 9", "Precio"))
        Assert.True(deBdD.HayBaseDD(cnn, "pelmedex_datos"))
        Assert.False(deBdD.HayBaseDD(cnn, "pelmedex_no_existe"))
        ' The table lookup ignores case.
        Assert.True(deBdD.HayTabla(cnn, "ARTICULOS"))
        Assert.False(deBdD.HayTabla(cnn, "ventas"))
        deBdD.CerrarBdD(cnn)
        Assert.Equal(ConnectionState.Closed, cnn.State)
    End Sub

    <Fact>
    Public Sub Archivos_SeGuardanExtraenYMuestran()
        ' Every way of saving a file into a BLOB must keep its bytes exactly, with the condition
        ' written with or without "WHERE".
        Dim deBdD As BasesDD = BaseNueva("pelmedex_blob"), cnn As New Odbc.OdbcConnection
        deBdD.EjecutarSQL(deBdD, "CREATE TABLE archivos (Id INT PRIMARY KEY, Contenido LONGBLOB)")
        deBdD.EjecutarSQL(deBdD, "INSERT INTO archivos (Id) VALUES (1), (2), (3), (4)")
        Dim Imagen As String = ArchivoTemporal(".png")
        Using Mapa As New Bitmap(4, 3)
            Mapa.SetPixel(1, 1, Color.Red)
            Mapa.Save(Imagen, Imaging.ImageFormat.Png)
        End Using
        Dim Bytes() As Byte = IO.File.ReadAllBytes(Imagen)
        deBdD.AbrirBdD(cnn, deBdD)
        deBdD.ActualizarBLOB(cnn, "archivos", "Contenido", "Id = 1", Imagen)
        Assert.True(deBdD.ActualizarDocumento(cnn, "archivos", "Contenido", "Id = 2", Imagen))
        deBdD.ActualizarBLOB(cnn, "archivos", "Contenido", "WHERE Id = 3", Imagen)
        Assert.True(deBdD.ActualizarDocumento(cnn, "archivos", "Contenido", "WHERE Id = 4", Imagen))
        For Each Id As Integer In {1, 2, 3, 4}
            Dim Guardado() As Byte = Fila(deBdD, "SELECT Contenido FROM archivos WHERE Id = " & Id)(0)
            Assert.Equal(Bytes, Guardado)
            Dim Copia As String = ArchivoTemporal(".png")
            ' ExtraerArchivoBLOB writes the bytes back to a file and MostrarBLOB loads them as an
            ' image of the same 4 by 3 size.
            deBdD.ExtraerArchivoBLOB(Guardado, Copia)
            Assert.Equal(Bytes, IO.File.ReadAllBytes(Copia))
            Dim Cuadro As New PictureBox
            deBdD.MostrarBLOB(Guardado, Cuadro)
            Assert.Equal(New Size(4, 3), Cuadro.Image.Size)
        Next
        ' Bytes that are no image bring one message instead of an exception.
        Ventanas.CerrarMensaje()
        deBdD.MostrarBLOB({1, 2, 3}, New PictureBox)
        Ventanas.Verificar()
        deBdD.CerrarBdD(cnn)
    End Sub

    <Fact>
    Public Sub ExtraeRPT_UneLosTrozosEnSuOrden()
        Dim deBdD As BasesDD = BaseNueva("pelmedex_rpt"), cnn As New Odbc.OdbcConnection
        ' A report is stored in pieces, one row per number, next to other reports in the same
        ' table.
        deBdD.EjecutarSQL(deBdD, "CREATE TABLE reportes (Archivo VARCHAR(50), Numero INT, Texto BLOB)")
        deBdD.EjecutarSQL(deBdD, "INSERT INTO reportes VALUES ('ventas.rpt',2,'BBB'),('ventas.rpt',10,'CCC'),('ventas.rpt',1,'AAA'),('otro.rpt',1,'ZZZ')")
        Dim Carpeta As String = ArchivoTemporal("")
        IO.Directory.CreateDirectory(Carpeta)
        deBdD.AbrirBdD(cnn, deBdD)
        Dim Extractor As New CamposBinPZ
        ' Pieces are joined in numeric order (2 before 10) and rows of other files are ignored;
        ' the optional last argument saves under another name, and only the two files asked for
        ' are written.
        Assert.True(Extractor.ExtraeRPT(deBdD, "ventas.rpt", cnn, "reportes", "Archivo", "Numero", "Texto", Carpeta))
        Assert.Equal("AAABBBCCC", IO.File.ReadAllText(IO.Path.Combine(Carpeta, "ventas.rpt")))
        Assert.True(Extractor.ExtraeRPT(deBdD, "ventas.rpt", cnn, "reportes", "Archivo", "Numero", "Texto", Carpeta, "copia.rpt"))
        Assert.Equal("AAABBBCCC", IO.File.ReadAllText(IO.Path.Combine(Carpeta, "copia.rpt")))
        Assert.Equal({"copia.rpt", "ventas.rpt"}, IO.Directory.GetFiles(Carpeta).Select(AddressOf IO.Path.GetFileName).OrderBy(Function(n) n))
        deBdD.CerrarBdD(cnn)
    End Sub

    ''' <summary>Debian's JET4 sample from mrtg-contrib, read through the Access driver that setup.sh registers.</summary>
    <Fact>
    Public Sub AbrirAccess_LeeUnArchivoMdb()
        ' Gets the sample .mdb by downloading a package with apt and unpacking it with dpkg into a
        ' temporary folder, so the test needs those tools and network access.
        Dim Carpeta As String = ArchivoTemporal("")
        IO.Directory.CreateDirectory(Carpeta)
        Dim Bajar As New ProcessStartInfo("bash", "-c ""apt-get download -qq mrtg-contrib && dpkg-deb -x mrtg-contrib_*.deb . 2>/dev/null""") With {.WorkingDirectory = Carpeta, .UseShellExecute = False}
        Process.Start(Bajar).WaitForExit()
        Dim Monitor As String = Carpeta & "/usr/share/doc/mrtg-contrib/examples/contrib/monitor"
        Dim deBdD As New BasesDD With {.cMiBase = "Monitor.mdb"}, cnn As Odbc.OdbcConnection = Nothing
        Dim Lector As Object = Nothing, Registro As DataRow = Nothing

        ' Read by position: mdbtools gives empty column names
        For Each Ruta As String In {Monitor, Monitor & "/"}
            ' The folder is given with and without a trailing slash; AbrirAccess must join it with
            ' cMiBase either way.
            deBdD.cRuta = Ruta
            ' cnn starts as Nothing; AbrirAccess creates it and leaves it open.
            Assert.True(deBdD.AbrirAccess(cnn))
            Assert.Equal(ConnectionState.Open, cnn.State)
            Assert.True(deBdD.AbrirConsulta(Lector, cnn, "SELECT ID, LineSpeed, EMail_Address FROM Monitor_Authenticate"))
            Assert.True(Lector.Read())
            Assert.Equal({"1", "33600", "nobody@sunnyline.co.za"}, {CStr(Lector(0)), CStr(Lector(1)), CStr(Lector(2))})
            Lector.Close()
            Assert.True(Lector.IsClosed)
            ' With only a table name, AbrirDataRow loads the first row, all 12 columns.
            Assert.True(deBdD.AbrirDataRow(cnn, Registro, "Monitor_Authenticate"))
            Dim Valores As String() = Array.ConvertAll(Registro.ItemArray, Function(Valor) Valor.ToString)
            Assert.Equal(12, Valores.Length)
            Assert.Equal("1", Valores(0))
            Assert.Subset(New HashSet(Of String)(Valores), New HashSet(Of String) From {"33600", "nobody@sunnyline.co.za"})
            cnn.Close()
        Next

        ' A missing file makes AbrirAccess return False after one "Error" message.
        deBdD.cRuta = Monitor : deBdD.cMiBase = "NoHay.mdb"
        Ventanas.CerrarMensaje()
        Assert.False(deBdD.AbrirAccess(cnn))
        Ventanas.Verificar()
        Assert.Equal({"Error"}, Ventanas.Titulos)
    End Sub
End Class
