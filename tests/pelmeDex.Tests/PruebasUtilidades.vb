''' <summary>Text helpers, encryption, the users table expressions and the registry.</summary>
Public Class PruebasUtilidades
    <Fact>
    Public Sub Cadenas_CambiaConvierteYEscribeCantidades()
        Dim Cad As New Cadenas
        ' CambXXX replaces every XXX placeholder regardless of case.
        Assert.Equal("Hola Ana, adiós Ana", Cad.CambXXX("Hola XXX, adiós xxx", "Ana"))
        ' jlVal ignores the currency sign and group separators, and returns 0 for text with no
        ' number.
        Assert.Equal(-1234.5, Cad.jlVal("$ -1,234.50"))
        Assert.Equal(0.0, Cad.jlVal("abc"))
        ' NumeroAletras spells the whole part in Spanish capitals. 1.9 truncates to UN, and 100
        ' alone is CIEN but CIENTO before more digits. Negatives start with MENOS.
        Dim Numeros As New Dictionary(Of Double, String) From {
            {0, "CERO"}, {1.9, "UN"}, {16, "DIECISEIS"}, {21, "VEINTIUN"}, {45, "CUARENTA Y CINCO"}, {100, "CIEN"},
            {101, "CIENTO UN"}, {300, "TRESCIENTOS"}, {500, "QUINIENTOS"}, {999, "NOVECIENTOS NOVENTA Y NUEVE"},
            {1000, "MIL"}, {1515, "MIL QUINIENTOS QUINCE"}, {2000, "DOS MIL"}, {32700, "TREINTA Y DOS MIL SETECIENTOS"},
            {1000000, "UN MILLON"}, {1200000, "UN MILLON DOSCIENTOS MIL"}, {2000000, "DOS MILLONES"}, {2500000, "DOS MILLONES QUINIENTOS MIL"},
            {1000000000000.0, "UN BILLON"}, {3000000000000.0, "TRES BILLONES"}, {-5, "MENOS CINCO"}}
        For Each Par As KeyValuePair(Of Double, String) In Numeros
            Assert.Equal(Par.Value, Cad.NumeroAletras(Par.Key))
        Next
        ' CantidadEnMoneda rounds to cents first, so 5.996 becomes SEIS with 00/100. The words,
        ' two-digit cents over 100, currency name and code go inside parentheses. The name and
        ' code default to PESOS MEXICANOS and MXN.
        Assert.Equal("(MIL DOSCIENTOS TREINTA Y CUATRO PESOS MEXICANOS 56/100 MXN)", Cad.CantidadEnMoneda(1234.56))
        Assert.Equal("(UN DOLARES 05/100 USD)", Cad.CantidadEnMoneda(1.05, "DOLARES", "USD"))
        Assert.Equal("(DOS MILLONES PESOS MEXICANOS 00/100 MXN)", Cad.CantidadEnMoneda(2000000))
        Assert.Equal("(SEIS PESOS MEXICANOS 00/100 MXN)", Cad.CantidadEnMoneda(5.996))
        Assert.Equal("(MENOS CINCO PESOS MEXICANOS 25/100 MXN)", Cad.CantidadEnMoneda(-5.25))

        Dim Filtro As String = "SELECT * FROM t"
        ' The first call leaves only " WHERE" plus the condition. Later calls add " AND" plus the
        ' condition, and a call without one still appends a trailing AND.
        Cad.SumaWhereAnd(Filtro, "a=1")
        Assert.Equal(" WHERE a=1", Filtro)
        Cad.SumaWhereAnd(Filtro, "b=2")
        Assert.Equal(" WHERE a=1 AND b=2", Filtro)
        Cad.SumaWhereAnd(Filtro)
        Assert.Equal(" WHERE a=1 AND b=2 AND ", Filtro)
    End Sub

    <Fact>
    Public Sub Sleep_EsperaLosMilisegundos()
        Dim Reloj As Stopwatch = Stopwatch.StartNew
        ' Sleep waits at least about the asked time; the lower bound allows 10 ms of timer slack.
        Call New Utilerias().Sleep(120)
        Assert.InRange(Reloj.ElapsedMilliseconds, 110, 5000)
    End Sub

    <Fact>
    Public Sub Criptografia_PZYCodecsDeUsuarios()
        Dim Cripto As New Criptografia, AU As New AuxiliarUsuarios
        ' EncriptaPZ output contains no backslash, and DesEncriptaPZ with the same number gives
        ' back the original path.
        Dim Cifrado As String = Cripto.EncriptaPZ("C:\datos\uno", 3)
        Assert.DoesNotContain("\", Cifrado)
        Assert.Equal("C:\datos\uno", Cripto.DesEncriptaPZ(Cifrado, 3))

        ' Written values become SQL literals with single quotes and backslashes doubled, wrapped
        ' in ENCODE with the user key.
        Assert.Equal("ENCODE('O''Brien \\ 1','963')", AU.EscribeUsuario("O'Brien \ 1"))
        Assert.Equal("ENCODE('x','963')", AU("x"))
        Assert.Equal("CAST(DECODE(Nombre,'369') AS CHAR) AS Nombre", AU.LeeNombre)
        Assert.Equal("DECODE(Codigo,'693')", AU.CampoPassword)
        Assert.Equal("DECODE(Usuario,'963')='a''b' LIMIT 1", AU.BusquedaUsuario("a'b"))
        ' AsignarCodecs sets the keys in the order user, name, password, modules. CampoMasDatos
        ' then uses the first key.
        Cripto.AsignarCodecs(AU, "1", "2", "3", "4")
        Assert.Equal({"ENCODE('u','1')", "ENCODE('n','2')", "ENCODE('p','3')", "ENCODE('m','4')", "DECODE(MasDatos,'1')"},
                     {AU.EscribeUsuario("u"), AU.EscribeNombre("n"), AU.EscribePassword("p"), AU.EscribeModulos("m"), AU.CampoMasDatos})
        Assert.Equal("CAST(DECODE(Modulos,'4') AS CHAR) AS Modulos", AU.LeeModulos)
    End Sub

    <Fact>
    Public Sub Registro_GrabaBuscaYLeeDatosP0W()
        Dim Reg As New DelRegistro
        ' GrabarCadena writes under the current user unless a hive is given, and it stores Nothing
        ' as an empty string.
        Reg.GrabarCadena("Software\pelmeDex\Prueba", "Valor", "uno")
        Assert.Equal("uno", Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\pelmeDex\Prueba").GetValue("Valor"))
        Reg.GrabarCadena("Software\pelmeDex\Prueba", "Valor", Nothing)
        Assert.Equal("", Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\pelmeDex\Prueba").GetValue("Valor"))
        Reg.GrabarCadena("SOFTWARE\Dicom\Programa1", "Ruta", "/opt/uno", DelRegistro.Direcs.LOCAL_MACHINE)
        Reg.GrabarCadena("SOFTWARE\Dicom\Programa2", "Ruta", "/opt/Dos", DelRegistro.Direcs.LOCAL_MACHINE)
        Reg.GrabarCadena("SOFTWARE\Dicom\SinRuta", "Otro", "x", DelRegistro.Direcs.LOCAL_MACHINE)

        ' BuscarRegistroP0W returns the key whose Ruta matches the path ignoring case. DatosP0W
        ' and GuardaDatosP0W then work on that key, and a missing value reads as Nothing.
        Assert.Equal("SOFTWARE\Dicom\Programa2", Reg.BuscarRegistroP0W("/OPT/dos"), ignoreCase:=True)
        Assert.Equal("/opt/Dos", Reg.DatosP0W("Ruta"))
        Assert.Null(Reg.DatosP0W("Falta"))
        Reg.GuardaDatosP0W("Version", "3")
        Assert.Equal("3", Reg.DatosP0W("Version"))
        ' A failed search returns Nothing, and DatosP0W then returns Nothing too.
        Assert.Null(Reg.BuscarRegistroP0W("/opt/nada"))
        Assert.Null(Reg.DatosP0W("Ruta"))
    End Sub
End Class
