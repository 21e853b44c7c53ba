''' <summary>
''' Reads connection settings from an INI file, decrypts them and copies them into the current
''' user's ODBC registry key. It then alternates between a connection-data dialog and a connection
''' attempt behind a splash screen. This ends when the server opens and the target database exists
''' (it is created if missing) or when the user leaves the dialog. After a successful connection the
''' splash stays open until PedirUsuario or CerrarSplash closes it. PedirUsuario copies the login
''' result into a late-bound user object. RegistraIngreso and RegistraSalida stamp entry and exit on
''' the same usuariosconectados row, linked by the Id the first returns.
''' </summary>
Public Class Conexion

    Private frmInicio As frmSplash
    ''' <summary>
    ''' When True, Conectar opens the connection dialog before any attempt, even if the INI supplied
    ''' a path.
    ''' </summary>
    Private mvPedirForzoso As Boolean = False
    Private mvPrograma As String
    Private mvLogotipo As String
    Private mvEtiquetaSplash As Label

    Public ReadOnly Property EtiquetaSplash() As Label
        Get
            Return mvEtiquetaSplash
        End Get
    End Property

    ' The wide form keeps the attributes whole: an ANSI string ends at its first Chr(0) under Mono.
    Private Declare Function SQLConfigDataSource _
    Lib "ODBCCP32.DLL" Alias "SQLConfigDataSourceW" (ByVal hwndParent As Integer, _
                        ByVal fRequest As Integer, _
                        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal lpszDriver As String, _
                        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal lpszAttributes As String) As Integer


    Private Enum Direcs As Byte
        CLASSES_ROOT
        CURRENT_USER
        LOCAL_MACHINE
        USERS
        CURRENT_CONFIG
    End Enum

    Public WriteOnly Property Logotipo() As String
        Set(ByVal value As String)
            mvLogotipo = value
        End Set
    End Property
    Public WriteOnly Property NombrePrograma() As String
        Set(ByVal value As String)
            mvPrograma = value
        End Set
    End Property
    Public WriteOnly Property PedirForzosoDatosConex() As Boolean
        Set(ByVal value As Boolean)
            mvPedirForzoso = value
        End Set
    End Property
    ''' <summary>
    ''' Any exception is swallowed, so this can run when the splash was never created or is already
    ''' closed; Conectar calls it twice on a failed attempt.
    ''' </summary>
    Public Sub CerrarSplash()
        Try
            frmInicio.Close()
        Catch Exp As Exception
        End Try
    End Sub
    ''' <summary>
    ''' deBdD is filled in place. Returns True only after AbrirBdD succeeds on the selected
    ''' database, and False when the user leaves the dialog without continuing.
    ''' </summary>
    Public Function Conectar(ByRef deBdD As BasesDD, ByVal stElINI As String) As Boolean
        Dim result As Boolean = False
        Dim deIniSalidas As New DeINIs
        Dim Seccion As String = "Conexión"
        Dim stRecuperado As String
        Dim stRutaTodo As String
        Dim deCripto As New Criptografia

        With deBdD
            stRecuperado = deCripto.Desencripta(deIniSalidas.LeeIni(Seccion, "Base de datos a usar", stElINI))
            ' An empty decrypted name keeps whatever cMiBase the caller already set.
            If stRecuperado <> vbNullString Then .cMiBase = stRecuperado
            .cRuta = deCripto.Desencripta(deIniSalidas.LeeIni(Seccion, "Ruta", stElINI))
            ' Val yields 0 for an empty or non-numeric port.
            .cPuerto = Val(deCripto.Desencripta(deIniSalidas.LeeIni(Seccion, "Puerto", stElINI)))
            .cUsuario = deCripto.Desencripta(deIniSalidas.LeeIni(Seccion, "Usuario", stElINI))
            .cPassword = deCripto.Desencripta(deIniSalidas.LeeIni(Seccion, "Contraseña", stElINI))
            ' "DATO VACIO" is the stored marker for no password and becomes an empty one here.
            If .cPassword = "DATO VACIO" Then .cPassword = vbNullString

            ' The registry is written before any attempt, so it holds the INI values even if
            ' connecting fails.
            Call GuardaEnODBCs(deBdD)

            'Abre un ODBC que no va a ser manipulado para tener tan solo acceso a datos de la BBDD.
            'Y si la base de datos no existe (primera ejecución) la crea.
            stRutaTodo = .cRuta
            ' Clearing the path forces the dialog on the first pass; the line inside the dialog
            ' branch restores it so the dialog can show the stored path.
            If mvPedirForzoso Then .cRuta = Nothing
            Do
                ' An empty path opens the dialog, otherwise a connection is tried. A failed try
                ' clears cRuta, so the next pass reopens the dialog; the loop ends only on success
                ' or when the dialog reports blContinuar False.
                If .cRuta = Nothing Then
                    Dim frmDatosConex As New frmDatosDeConexion
                    If mvPedirForzoso Then .cRuta = stRutaTodo
                    With frmDatosConex
                        .lblPrograma.Text = mvPrograma
                        .deBdD = deBdD
                        .blEntrando = True
                        .stElIni = stElINI
                        .ShowDialog()
                        If .blContinuar = False Then Exit Do
                        .Close()
                    End With
                Else
                    Dim cnnConexServidor As New System.Data.Odbc.OdbcConnection
                    ' A new splash is made for every attempt, and EtiquetaSplash exposes its label
                    ' so callers can post progress on it.
                    frmInicio = New frmSplash
                    mvEtiquetaSplash = frmInicio.Label1
                    With frmInicio
                        .lblPrograma.Text = mvPrograma
                        .Label1.Text = "Intentando conectar al servidor..."
                        .Show()
                    End With
                    With deBdD
                        If .AbrirConexion(cnnConexServidor, deBdD, True) Then
                            Dim cont As Integer = 1
                            ' At most two checks run. A missing database triggers CREATE DATABASE
                            ' and the check repeats once; if it is still missing after the second
                            ' pass, result stays False.
                            Do
                                If .HayBaseDD(cnnConexServidor, deBdD.cMiBase) Then
                                    'Abre el ODBC de acceso a la BBDD.
                                    result = .AbrirBdD(cnnConexServidor, deBdD, Nothing, False)
                                    Exit Do
                                Else
                                    ' Backticks in the name are doubled so it stays one quoted
                                    ' MySQL identifier, e.g. a`b becomes `a``b`.
                                    If Not .EjecutarSQL(deBdD, "CREATE DATABASE `" & Replace(.cMiBase, "`", "``") & "`", False) Then MsgBox("No se puede crear la base de datos " & .cMiBase, MsgBoxStyle.Critical, "Alerta")
                                End If
                                cont += 1
                            Loop While cont <= 2
                        Else
                            Call CerrarSplash()
                        End If
                    End With
                    ' The server connection is closed whether or not the database could be opened.
                    Call deBdD.CerrarBdD(cnnConexServidor)
                    ' On success the splash is left open with the verification message for the
                    ' caller's next steps.
                    If result Then
                        'Comprobamos la base de datos y las tablas.
                        frmInicio.Label1.Text = "Verificando base de datos y tablas..."
                        frmInicio.Refresh()
                        Exit Do
                    Else
                        Call CerrarSplash()
                        .cRuta = Nothing
                    End If
                End If
            Loop
        End With

        deIniSalidas = Nothing
        deCripto = Nothing

        Return result
    End Function

    ''' <summary>
    ''' Request code 3 is ODBC_REMOVE_DSN and 1 is ODBC_ADD_DSN. The first call therefore deletes
    ''' any user DSN of this name, and the second adds it again with the full attribute list. The
    ''' database attribute is the fixed datos1, not cMiBase.
    ''' </summary>
    Public Sub CrearODBCparaPZ(ByVal sDsnName As String, ByVal deBdD As BasesDD)
        Dim sDescripcion As String
        Dim sAttributes As String
        Dim sDriver As String

        sDescripcion = "MySQL ODBC 3.51 TEST DSN"
        sDriver = "MySQL ODBC 3.51 Driver"

        'primera vez, creando el DSN:
        sAttributes = "DSN=" & sDsnName & Chr(0)
        ' Each key=value pair ends with Chr(0); the marshaller's own terminator then gives the
        ' double null that ends the list.
        sAttributes = sAttributes & "Server=" & deBdD.cRuta & Chr(0)
        sAttributes = sAttributes & "Description=" & sDescripcion & Chr(0)
        Call SQLConfigDataSource(0, 3, sDriver, sAttributes)

        'segunda vez. Aquí grabamos las credenciales del DSN:
        sAttributes = "DSN=" & sDsnName & Chr(0)
        sAttributes = sAttributes & "Server=" & deBdD.cRuta & Chr(0)
        sAttributes = sAttributes & "Description=" & sDescripcion & Chr(0)
        sAttributes = sAttributes & "Database=datos1" & Chr(0)
        sAttributes = sAttributes & "User=" & deBdD.cUsuario & Chr(0)
        sAttributes = sAttributes & "Port=" & deBdD.cPuerto & Chr(0)
        sAttributes = sAttributes & "Password=" & deBdD.cPassword & Chr(0)
        sAttributes = sAttributes & "Trusted_Connection=True" & Chr(0)
        Call SQLConfigDataSource(0, 1, sDriver, sAttributes)
    End Sub

    ''' <summary>
    ''' Values go under HKEY_CURRENT_USER. A bare DSN name gets the ODBC.INI prefix, e.g. "midsn"
    ''' becomes "Software\ODBC\ODBC.INI\midsn"; a path that already contains the prefix anywhere is
    ''' kept as given.
    ''' </summary>
    Public Sub GuardaEnODBCs(ByVal deBdD As BasesDD, Optional ByVal stRuta As String = "Software\ODBC\ODBC.INI\myodbc3-test")
        Dim deRegistro As New DelRegistro

        If InStr(stRuta, "Software\ODBC\ODBC.INI\") = 0 Then stRuta = "Software\ODBC\ODBC.INI\" & stRuta

        deRegistro.GrabarCadena(stRuta, "SERVER", deBdD.cRuta, DelRegistro.Direcs.CURRENT_USER)
        deRegistro.GrabarCadena(stRuta, "DATABASE", deBdD.cMiBase, DelRegistro.Direcs.CURRENT_USER)
        deRegistro.GrabarCadena(stRuta, "UID", deBdD.cUsuario, DelRegistro.Direcs.CURRENT_USER)
        deRegistro.GrabarCadena(stRuta, "PWD", deBdD.cPassword, DelRegistro.Direcs.CURRENT_USER)
        deRegistro.GrabarCadena(stRuta, "PORT", deBdD.cPuerto, DelRegistro.Direcs.CURRENT_USER)
    End Sub

    ''' <summary>
    ''' Both user holders are cleared first, so a cancelled login cannot leave an earlier user in
    ''' place. objUsers is typed Object, so its members are resolved at run time.
    ''' </summary>
    Public Function PedirUsuario(ByVal deBdD As BasesDD, _
                         ByRef deAux As AuxiliarUsuarios, _
                         ByRef objUsers As Object, _
                         Optional ByVal stUsuario As String = vbNullString, _
                         Optional ByVal stPassword As String = vbNullString) As Boolean

        PedirUsuario = False

        With objUsers
            .Usuario = vbNullString
            deAux.objUsuario = vbNullString
        End With

        Dim frmLogin As New frmLoginFlat
        ' The splash is closed before the modal login appears.
        Call CerrarSplash()
        If stUsuario <> vbNullString Then
            frmLogin.UsernameTextBox.Text = stUsuario
            frmLogin.PasswordTextBox.Text = stPassword
        End If
        frmLogin.lblPrograma.Text = mvPrograma
        frmLogin.pbLogotipo = mvLogotipo
        frmLogin.deBdD = deBdD
        frmLogin.deAU = deAux
        frmLogin.ShowDialog()
        ' In VB string comparison an empty string equals Nothing, so an empty user name counts as
        ' no login.
        If deAux.objUsuario <> Nothing Then
            PedirUsuario = True
            With objUsers
                .Usuario = deAux.objUsuario
                .Nombre = deAux.objNombre
                .Password = deAux.objPassword
                .Modulos = deAux.objModulos
                .IdUsuario = deAux.objIdUsuario
                .ColorFondo = deAux.objColorFondo
                .FondoControles = deAux.objFondoControles
                .FormatoNormal = deAux.objFormatoNormal
                .MasDatos = deAux.objMasDatos
            End With
        End If
    End Function

    ''' <summary>
    ''' Finds or creates the row for this user, then marks it connected with date, time, machine
    ''' name and public IP. Returns the row's Id, or 0 when the database cannot be opened or the row
    ''' cannot be added.
    ''' </summary>
    Public Function RegistraIngreso(ByVal deBdD As BasesDD, ByVal cnn As System.Data.Odbc.OdbcConnection, ByVal Usuario As String, ByVal PlantillaFecha As String) As Int16
        With deBdD
            If .AbrirBdD(cnn, deBdD, Nothing, True) Then
                Dim rc As System.Data.Odbc.OdbcDataReader = Nothing
                Do
                    ' Backslashes are doubled before quotes because MySQL treats a backslash as an
                    ' escape, e.g. O'Brien becomes 'O''Brien'.
                    If .AbrirConsulta(rc, cnn, "usuariosconectados WHERE Usuario = '" & Replace(Replace(Usuario, "\", "\\"), "'", "''") & "' LIMIT 1", "Id") Then
                        RegistraIngreso = rc.Item("Id")
                        Exit Do
                    Else
                        .AgregaCampo("Usuario", Usuario, "'")
                        ' A row that cannot be added ends the search: without it there is no Id.
                        If Not .AgregarRegistro(cnn, "usuariosconectados", True) Then Exit Function 'Lo crea
                    End If
                Loop
                If .AbrirBdD(cnn, deBdD, Nothing, True) Then 'Actualiza
                    Dim deEquipo As New Equipo
                    ' These AgregaCampo calls set the columns that the following
                    ' ActualizarRegistro writes to the row with this Id.
                    .AgregaCampo("Conectado", "1", Nothing)
                    .AgregaCampo("FechaIngreso", Format(Now, PlantillaFecha), "'")
                    ' Time is stored as 24-hour HH:mm, e.g. 14:05; the date follows the caller's
                    ' template.
                    .AgregaCampo("HoraIngreso", Format(Now, "HH:mm"), "'")
                    .AgregaCampo("Equipo", My.Computer.Name.ToString, "'")
                    .AgregaCampo("IP", deEquipo.IPpublica, "'")
                    Call .ActualizarRegistro(cnn, "usuariosconectados", "Id = " & RegistraIngreso.ToString)
                    deEquipo = Nothing
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' shId is the value RegistraIngreso returned. The row is marked disconnected with exit date
    ''' and time, and nothing happens when the database cannot be opened.
    ''' </summary>
    Public Sub RegistraSalida(ByVal deBdD As BasesDD, ByVal cnn As System.Data.Odbc.OdbcConnection, ByVal shId As Int16, ByVal PlantillaFecha As String)
        With deBdD
            If .AbrirBdD(cnn, deBdD, Nothing, True) Then 'Actualiza
                .AgregaCampo("Conectado", "0", Nothing)
                .AgregaCampo("FechaSalida", Format(Now, PlantillaFecha), "'")
                .AgregaCampo("HoraSalida", Format(Now, "HH:mm"), "'")
                Call .ActualizarRegistro(cnn, "usuariosconectados", "Id = " & shId.ToString)
            End If
        End With
    End Sub
End Class
