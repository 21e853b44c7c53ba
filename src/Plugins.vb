Imports System.Data.Odbc
Public Class Plugins
    ''' <summary>
    ''' Licence number held by the instance: PluginsComprados builds its decode key from it and
    ''' checks it against the stored record. It is set through Licencia, by HayRegistro from
    ''' LicenciaDePlugins, and swapped for a moment by PluginComprado.
    ''' </summary>
    Private mvLicencia As Integer = 0
    ''' <summary>
    ''' Length of the default flag list in PluginsComprados, one N per plugin position, returned
    ''' whenever the purchased list cannot be read or belongs to another licence.
    ''' </summary>
    Const LOSPLUGINS As Short = 1000
    ''' <summary>
    ''' Path passed to SuModulo.HayArchivo_ in PluginsComprados; when that reports true, message
    ''' boxes show the connection outcome and the flag list read.
    ''' </summary>
    Dim mvArchivoBandera As String = Nothing
    ''' <summary>
    ''' Loads connection settings from the INI file into deBaseDD, tests the connection, reads the
    ''' licence and, unless inPlugin is -9, checks the plugin. Returns 0 or 2; when the plugin check
    ''' runs it decides the final code, otherwise the connection result stands. With a form
    ''' supplied, a failure shows that form and repeats the step instead of returning, so the loop
    ''' only ends once that step succeeds.
    ''' </summary>
    Private Function HayRegistro(ByRef deBaseDD As BasesDD, _
                                 ByVal inPlugin As Integer, _
                                 ByVal cElINI As String, _
                                 Optional frmConex As Object = Nothing) As Byte

        Dim cTitulo As String = "Conexión"
        Dim bytRetCode As Byte = 0
        Dim losINIs As New DeINIs
        Dim elODBC As New Odbc.OdbcConnection

ARepetir:
        bytRetCode = 1

        ' Each setting is read from the Conexión section of cElINI; the default for a missing key
        ' is the plain value passed through DEncriptar with True as first flag, and whatever comes
        ' back is passed through DEncriptar with False.
        deBaseDD.cPuerto = CInt(SuModulo.DEncriptar(losINIs.LeerInicialesDelIni(cTitulo, "Puerto", SuModulo.DEncriptar(3306.ToString, True, True), cElINI), False, True))
        deBaseDD.cPassword = SuModulo.DEncriptar(losINIs.LeerInicialesDelIni(cTitulo, _
                                                                             "Contraseña", _
                                                                             SuModulo.DEncriptar("DATO VACIO", True, True), _
                                                                               cElINI), False, True)
        ' DATO VACIO is the default marker for the password; when it comes back, no password is
        ' kept.
        If deBaseDD.cPassword = "DATO VACIO" Then
            deBaseDD.cPassword = Nothing
        End If
        deBaseDD.cUsuario = SuModulo.DEncriptar(losINIs.LeerInicialesDelIni(cTitulo, _
                                                                            "Usuario", _
                                                                            SuModulo.DEncriptar("root", True, True), _
                                                                            cElINI), False, True)
        deBaseDD.cRuta = SuModulo.DEncriptar(losINIs.LeerInicialesDelIni(cTitulo, _
                                                                         "Ruta", _
                                                                         SuModulo.DEncriptar("localhost", True, True), _
                                                                         cElINI), False, True)


        ' The database name defaults to whatever cMiBase already holds, which is why
        ' LeerDeConexion does not clear it.
        deBaseDD.cMiBase = SuModulo.DEncriptar(losINIs.LeerInicialesDelIni(cTitulo, "Base de datos a usar", SuModulo.DEncriptar(deBaseDD.cMiBase, True, True), cElINI), False, True)


        ' The test connection is closed at once; only its outcome is used here.
        If deBaseDD.AbrirBdD(elODBC, deBaseDD, deBaseDD.cMiBase, False) Then
            bytRetCode = 0
            elODBC.Close()
        Else
            ' Without a form the code stays 2, but the licence and plugin steps still run.
            If IsNothing(frmConex) Then
                bytRetCode = 2 'Sin conexión
            Else
                ' blEntrando is set on the form before it is shown modally; after it closes, every
                ' setting is read again from the INI file.
                frmConex.blEntrando = True
                frmConex.ShowDialog()
                GoTo ARepetir
            End If
        End If
        ' Runs even after a failed connection; if LicenciaDePlugins cannot open its own connection
        ' it yields 0.
        mvLicencia = LicenciaDePlugins(deBaseDD)
        If inPlugin <> -9 Then 'Para el caso de firma, no tiene plugin
PasswordNoES:
            bytRetCode = 2
            ' With blAvisar True, PluginComprado shows its alert on every failed attempt; with a
            ' form the dialog is shown and the check repeated, otherwise the code stays 2.
            If PluginComprado(inPlugin, _
                              mvLicencia, _
                              deBaseDD, True) Then
                bytRetCode = 0
            Else
                If IsNothing(frmConex) Then
                    GoTo andale
                Else
                    frmConex.blEntrando = True
                    frmConex.ShowDialog()
                End If
                GoTo PasswordNoES
            End If
        End If

andale:

        Return bytRetCode

    End Function

    Public WriteOnly Property ArchivoBandera() As String
        Set(ByVal value As String)
            mvArchivoBandera = value
        End Set
    End Property

    Public WriteOnly Property Licencia() As Integer
        Set(ByVal Value As Integer)
            mvLicencia = Value
        End Set
    End Property
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Clears port, password, user and host but keeps cMiBase, then runs HayRegistro. Returns True
    ''' only when HayRegistro gives 0, since any nonzero Byte converts to True in the If and turns
    ''' the result to False.
    ''' </summary>
    Public Function LeerDeConexion(ByRef deBaseDD As BasesDD, _
                                   ByVal stArchivoIni As String, _
                                   Optional ByVal frmConex As Object = Nothing, _
                                   Optional ByVal inPlugin As Integer = -9 _
                                   ) As Object

        Dim blRegresar As Object = True

        deBaseDD.cPuerto = 0
        deBaseDD.cPassword = Nothing
        deBaseDD.cUsuario = Nothing
        deBaseDD.cRuta = Nothing

        If HayRegistro(deBaseDD, inPlugin, stArchivoIni, frmConex) Then
            blRegresar = False
        End If

        Return blRegresar

    End Function
    ''' <summary>
    ''' Reads the REGISTRO row of paneldecontrol from generalpuntozero, decoded in SQL, and returns
    ''' 0 when the connection or the row read fails.
    ''' </summary>
    Public Function LicenciaDePlugins(ByVal deBaseDD As BasesDD) As Long

        Dim Licencia As Long
        Dim elODBC As New Odbc.OdbcConnection

        If deBaseDD.AbrirBdD(elODBC, deBaseDD, "generalpuntozero", False) Then
            Dim dataAdap As New Odbc.OdbcDataAdapter, datas As New DataSet
            Dim registro As DataRow = Nothing
            If deBaseDD.AbrirTabla(dataAdap, datas, _
                                    elODBC, _
                                    "paneldecontrol where Dato='REGISTRO'", _
                                    "Cast(DeCode(Agregado,'333') as char) as Licencia", _
                                    registro) Then

                ' The licence is the six characters starting at position 31 of the decoded value,
                ' converted through jlVal_ and CLng; Mid returns fewer characters, or none, when
                ' the value is shorter.
                Licencia = CLng(jlVal_(Mid(registro.Item(0).ToString, 31, 6)))
            End If

            elODBC.Close()
        End If

        Return Licencia

    End Function


    ''' <summary>
    ''' Stores the connection details for one plugin and licence in plugins_conexiones on the server
    ''' set below, inserting a row when none matches and updating it only when at least one of the
    ''' five stored values differs.
    ''' </summary>
    Public Sub PluginConexiones(ByVal shPlugin As Short, _
                                ByVal inLicencia As Integer, _
                                ByVal stRuta As String, _
                                ByVal stBaseDeDatos As String, _
                                ByVal stUsuario As String, _
                                ByVal stPassword As String, _
                                ByVal shPuerto As Short)
        Dim cnnODBC As Odbc.OdbcConnection = Nothing
        Dim deTrabajo As New BasesDD
        Dim elREG As DataRow = Nothing
        Dim shRes As Boolean

        With deTrabajo

            .cMiBase = "puntodev_dinamica"
            .cRuta = "servidor-central.example"
            .cUsuario = "<DB_USER>"
            .cPassword = "<DB_PASSWORD>"
            .cPuerto = 3306

            If (.AbrirBdD(cnnODBC, deTrabajo, .cMiBase, True)) Then
                Dim blUpdate As Boolean = False
                ' shRes is True when a matching row was read into elREG; LIMIT 1 keeps a single
                ' row even if duplicates exist.
                shRes = .AbrirDataRow(cnnODBC, elREG, "plugins_conexiones WHERE Plugin = " + shPlugin.ToString + _
                                                                          " AND Licencia = " + inLicencia.ToString + " LIMIT 1", "*")

                If shRes Then
                    ' Comparisons stop at the first difference. Example: a stored row equal in all
                    ' but Puerto 3307, against shPuerto 3306, leaves blUpdate True and leads to an
                    ' update.
                    blUpdate = (elREG("Ruta") <> stRuta)
                    If blUpdate = False Then blUpdate = (elREG("BaseDeDatos") <> stBaseDeDatos)
                    If blUpdate = False Then blUpdate = (elREG("Usuario") <> stUsuario)
                    If blUpdate = False Then blUpdate = (elREG("Password") <> stPassword)
                    If blUpdate = False Then blUpdate = (elREG("Puerto") <> shPuerto)
                End If

                If shRes = False Or blUpdate Then

                    ' Plugin and Licencia are only added for an insert; an update finds the row by
                    ' them in its WHERE clause instead.
                    If shRes = False Then
                        .AgregaCampo("Plugin", shPlugin, "'")
                        .AgregaCampo("Licencia", inLicencia, "'")
                    End If
                    .AgregaCampo("Ruta", stRuta, "'")
                    .AgregaCampo("BaseDeDatos", stBaseDeDatos, "'")
                    .AgregaCampo("Usuario", stUsuario, "'")
                    .AgregaCampo("Password", stPassword, "'")
                    .AgregaCampo("Puerto", shPuerto, "'")

                    If shRes = False Then
                        .AgregarRegistro(cnnODBC, "plugins_conexiones", True)
                    Else
                        .ActualizarRegistro(cnnODBC, "plugins_conexiones", "Plugin = " + shPlugin.ToString + " AND Licencia = " + inLicencia.ToString)
                    End If

                End If
                cnnODBC.Close()
            End If

        End With
        deTrabajo = Nothing

    End Sub

    ''' <summary>
    ''' Checks inPlugin against the flag list for lnLicencia. mvLicencia is swapped to lnLicencia
    ''' only for the PluginsComprados call, which reads it, and restored afterwards so the instance
    ''' keeps its own licence.
    ''' </summary>
    Public Function PluginComprado(ByVal inPlugin As Integer, _
                                   ByVal lnLicencia As Long, _
                                   ByVal deBaseDD As BasesDD, _
                                   Optional ByVal blAvisar As Boolean = True) As Boolean

        Dim lnLicenciaOri As Integer = mvLicencia
        Dim masDDelMismo As New Plugins
        Dim blRegresar As Boolean = False

        ' CInt raises an overflow error for a licence beyond Integer range; the helper instance
        ' gets the licence too, though its PluginCorrecto only uses the list and position passed
        ' in.
        masDDelMismo.Licencia = CInt(lnLicencia)
        mvLicencia = CInt(lnLicencia)

        blRegresar = masDDelMismo.PluginCorrecto(PluginsComprados(deBaseDD), inPlugin)

        mvLicencia = lnLicenciaOri

        If blRegresar = False And blAvisar Then
            MsgBox("Este programa no fue adquirido para la licencia " + CStr(lnLicencia) + " de PuntoZero Premium", _
                   MsgBoxStyle.Critical, _
                   "Alerta")
        End If

        Return blRegresar

    End Function

    ''' <summary>
    ''' Returns one character per plugin position. It starts as LOSPLUGINS N characters and is
    ''' replaced only when the LDPIC row of configuracion, decoded with a key built from mvLicencia,
    ''' starts with that same licence.
    ''' </summary>
    Public Function PluginsComprados(ByVal deBdD As BasesDD) As String

        Dim payPlugins As String, stRegistro As String
        Dim soloDataAdapter As New Odbc.OdbcDataAdapter
        Dim soloDataset As New DataSet
        Dim reg As DataRow = Nothing
        Dim elODBC As New Odbc.OdbcConnection
        Dim lpNoTiene As String = New String("N"c, LOSPLUGINS)

        payPlugins = lpNoTiene

        If deBdD.AbrirBdD(elODBC, _
                          deBdD, _
                          "generalpuntozero", True) Then

            ' Diagnostic messages appear only when the file named through ArchivoBandera is
            ' reported present.
            If SuModulo.HayArchivo_(mvArchivoBandera) Then
                MsgBox("Sí conectó a la base de datos")
            End If

            If deBdD.AbrirTabla(soloDataAdapter, _
                                soloDataset, _
                                elODBC, _
                                "configuracion WHERE " + _
                                "Dato = 'LDPIC'", _
                                "CAST(DECODE(Agregado, " + _
                                "'P" + CStr(mvLicencia) + "ZP')" + _
                                " AS CHAR) AS Plugins", _
                                reg) Then

                stRegistro = reg(0).ToString
                ' Val of the first six characters must equal the licence; with mvLicencia 123, a
                ' value starting 000123 passes and its flags begin at character 7, while any other
                ' number gives the all-N list.
                If Val(Left(stRegistro, 6)) = mvLicencia Then
                    payPlugins = Mid(stRegistro, 7)
                Else
                    payPlugins = lpNoTiene
                End If
            End If

            If SuModulo.HayArchivo_(mvArchivoBandera) Then
                MsgBox(payPlugins)
            End If

            elODBC.Close()

        Else
            If SuModulo.HayArchivo_(mvArchivoBandera) Then
                MsgBox("No conectó a la base de datos")
            End If
        End If

        Return payPlugins

    End Function

    ''' <summary>
    ''' Position inPlugIn is 1-based and case does not matter; a position past the end gives an
    ''' empty string and so False, and a position below 1 makes Mid raise an error.
    ''' </summary>
    Public Function PluginCorrecto(ByRef stListaPlugIns As String, _
                                   ByRef inPlugIn As Short) As Boolean

        ' Devuelve True si el plugin fue comprado
        ' Esto se basa en la cadena:
        '	S = Sí	N = No
        ' Ej.: SSNN
        ' Indica que en posiciones 1 y 2 está comprado pero no en la 3 y 4
        Return Mid(stListaPlugIns.ToUpper, inPlugIn, 1) = "S"

    End Function
End Class
