''' <summary>Backup and restore through mysqldump and mysql.</summary>
Public Class PruebasRespaldo
    ''' <summary>
    ''' Builds a job on the default connection with file type sql. Ejecutable names the mysqldump or
    ''' mysql program to run.
    ''' </summary>
    Private Function Respaldo(ByVal Base As String, ByVal Carpeta As String, ByVal Archivo As String, ByVal Ejecutable As String) As RespaldoRestauracion
        Return New RespaldoRestauracion With {.objBdD = Conexion(), .BaseDeDatos = Base, .RutaRespaldo = Carpeta,
                                               .ArchivoRespaldo = Archivo, .TipoDeArchivo = "sql", .Ejecutable = Ejecutable}
    End Function

    <Fact>
    Public Sub RespaldarYRestaurar_LlevanLasTablasYSusFilas()
        Dim deBdD As BasesDD = BaseNueva("pelmedex_resp")
        ' The insert shows that the database from BaseNueva already has a four-column modulos
        ' table.
        deBdD.EjecutarSQL(deBdD, "INSERT INTO modulos VALUES (1,1,1,'Ventas'),(2,2,2,'Facturas')")
        Dim Carpeta As String = ArchivoTemporal("")
        IO.Directory.CreateDirectory(Carpeta)

        Dim Resp As RespaldoRestauracion = Respaldo("pelmedex_resp", Carpeta, "copia", "mysqldump")
        ' Respaldar returns 0 on success, sets HoraFinal and writes ArchivoRespaldo plus the sql
        ' extension in RutaRespaldo, so copia becomes copia.sql.
        Assert.Equal(0, Resp.Respaldar())
        Assert.NotNull(Resp.HoraFinal)
        Dim Copia As String = IO.File.ReadAllText(IO.Path.Combine(Carpeta, "copia.sql"))
        Assert.Contains("CREATE TABLE `modulos`", Copia)
        Assert.Contains("'Facturas'", Copia)

        ' A missing program and a missing folder both return 3, with TextoError starting with
        ' Error:.
        Dim Falla As RespaldoRestauracion = Respaldo("pelmedex_resp", Carpeta, "otra", "/no/existe/mysqldump")
        Assert.Equal(3, Falla.Respaldar())
        Assert.StartsWith("Error:", Falla.TextoError)
        Dim SinCarpeta As RespaldoRestauracion = Respaldo("pelmedex_resp", Carpeta & "/no/existe", "copia", "mysqldump")
        Assert.Equal(3, SinCarpeta.Respaldar())
        Assert.StartsWith("Error:", SinCarpeta.TextoError)

        ' The target is dropped first, so the restore must build the database itself. For
        ' Restaurar the file name already includes .sql.
        Conexion().EjecutarSQL(Conexion(), "DROP DATABASE IF EXISTS pelmedex_rest", False)
        Assert.Equal(0, Respaldo("pelmedex_rest", Carpeta, "copia.sql", "mysql").Restaurar())
        Assert.Equal("Facturas", Escalar(Conexion("pelmedex_rest"), "SELECT Nombre FROM modulos WHERE Modulo = 2"))
        ' Four tables come back, the same set BaseNueva creates.
        Assert.Equal(4L, CLng(Escalar(Conexion("pelmedex_rest"), "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = 'pelmedex_rest'")))

        ' A restore that cannot run leaves the database as it was; a damaged dump is a failure
        For Each Caso As String() In {({"no-hay.sql", "mysql"}), ({"copia.sql", "/no/existe/mysql"})}
            Dim Mala As RespaldoRestauracion = Respaldo("pelmedex_rest", Carpeta, Caso(0), Caso(1))
            Assert.Equal(3, Mala.Restaurar())
            Assert.StartsWith("Error:", Mala.TextoError)
            Assert.Equal("Facturas", Escalar(Conexion("pelmedex_rest"), "SELECT Nombre FROM modulos WHERE Modulo = 2"))
        Next
        ' Content that mysql cannot run is expected to make Restaurar return 3.
        IO.File.WriteAllText(IO.Path.Combine(Carpeta, "dañada.sql"), "SELECT 1;" & vbNullChar)
        Assert.Equal(3, Respaldo("pelmedex_rest", Carpeta, "dañada.sql", "mysql").Restaurar())
    End Sub

    <Fact>
    Public Sub ActualizaRestauradas_CopiaLasColumnasComunesYBorraLaRestaurada()
        Dim Actual As BasesDD = BaseNueva("pelmedex_actual"), Otra As BasesDD = BaseNueva("pelmedex_otra")
        ' articulos has Precio and `Precio Final` here, while the other copy has NOMBRE, Extra and
        ' `precio final`. So the columns both share, matched without case, are Id, Nombre and
        ' Precio Final.
        Actual.EjecutarSQL(Actual, "CREATE TABLE articulos (Id INT PRIMARY KEY, Nombre VARCHAR(50), Precio DOUBLE, `Precio Final` INT)")
        Actual.EjecutarSQL(Actual, "INSERT INTO articulos VALUES (9,'Vieja',1)")
        Actual.EjecutarSQL(Actual, "INSERT INTO modulos VALUES (1,1,1,'Ventas')")
        Actual.EjecutarSQL(Actual, "CREATE TABLE solo_actual (Id INT)")
        Actual.EjecutarSQL(Actual, "INSERT INTO solo_actual VALUES (1)")
        Otra.EjecutarSQL(Otra, "CREATE TABLE articulos (Id INT PRIMARY KEY, NOMBRE VARCHAR(50), Extra INT, `precio final` INT)")
        Otra.EjecutarSQL(Otra, "INSERT INTO articulos VALUES (1,'Sal',5,7),(2,'Café',6,8)")
        Otra.EjecutarSQL(Otra, "CREATE TABLE solo_otra (Id INT)")

        Dim Resp As New RespaldoRestauracion With {.objBdD = Conexion("pelmedex")}
        ' With False, each table in both databases takes the other's rows in the shared columns.
        ' That gives 2 articles, Sal then Café, with Precio null (COUNT 0) and Precio Final 7 + 8
        ' = 15. modulos is emptied because the other copy had no rows. solo_actual is untouched,
        ' solo_otra is not copied, and pelmedex_otra is dropped.
        Assert.Equal(0, Resp.ActualizaRestauradas("pelmedex_actual", "pelmedex_otra", False))
        Dim Registro As DataRow = Fila(Actual, "SELECT COUNT(*), GROUP_CONCAT(Nombre ORDER BY Id), COUNT(Precio), SUM(`Precio Final`) FROM articulos")
        Assert.Equal({"2", "Sal,Café", "0", "15"}, {Registro(0).ToString, Registro(1), Registro(2).ToString, Registro(3).ToString})
        Assert.Equal(0L, CLng(Escalar(Actual, "SELECT COUNT(*) FROM modulos")))
        Assert.Equal(1L, CLng(Escalar(Actual, "SELECT COUNT(*) FROM solo_actual")))
        Assert.Equal(0L, CLng(Escalar(Actual, "SELECT COUNT(*) FROM information_schema.tables WHERE table_name = 'solo_otra'")))
        Assert.Equal(0L, CLng(Escalar(Actual, "SELECT COUNT(*) FROM information_schema.schemata WHERE schema_name = 'pelmedex_otra'")))

        Ventanas.CerrarMensaje()
        ' A source database that does not exist returns 2 and shows a message. The current rows
        ' stay as they were.
        Assert.Equal(2, Resp.ActualizaRestauradas("pelmedex_actual", "pelmedex_no_existe", False))
        Ventanas.Verificar()
        Assert.Equal(2L, CLng(Escalar(Actual, "SELECT COUNT(*) FROM articulos")))

        ' Overwriting makes the current database again with the other one's tables
        Otra = BaseNueva("pelmedex_otra")
        Otra.EjecutarSQL(Otra, "INSERT INTO modulos VALUES (7,1,7,'Nuevo')")
        ' With True the current database is rebuilt from the other one. Its modulos row arrives,
        ' and only the four base tables remain, so articulos and solo_actual are gone.
        Assert.Equal(0, Resp.ActualizaRestauradas("pelmedex_actual", "pelmedex_otra", True))
        Assert.Equal("Nuevo", Escalar(Actual, "SELECT GROUP_CONCAT(Nombre) FROM modulos"))
        Assert.Equal("configuracion,modulos,usuarios,usuariosconectados", Escalar(Actual, "SELECT GROUP_CONCAT(table_name ORDER BY table_name) FROM information_schema.tables WHERE table_schema = 'pelmedex_actual'"))
    End Sub
End Class
