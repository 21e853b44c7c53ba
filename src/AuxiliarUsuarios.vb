Imports System.IO
Imports System.Data.Odbc

Public Class AuxiliarUsuarios
    'Esta clase sirve para crear la tabla de usuarios

    'los desplazamientos para impedir que se lean fácilmente los datos
    '  en el archivo de configuraciones, aqui se almacena su valor, o sea,
    '  con este valor, al escribir la informacion cifrada, la desplazo y
    '  luego al leer la desplazo en el mismo valor agregado, para que me quede
    '  el dato original, y no se lea nada.
    Private mvCodecUsuario As String = "963"
    Private mvCodecNombre As String = "369"
    Private mvCodecPassword As String = "693"
    Private mvCodecModulos As String = "936"

    Private mvUsuario As String
    Private mvPassword As String
    Private mvModulos As String
    Private mvNombre As String
    Private mvMasDatos As String
    Private mvIdUsuario As Integer
    Private mvColorFondo As Integer
    Private mvFondoControles As Integer
    Private mvFormatoNormal As Boolean

    Private Sub CrearArchivo(ByVal fsArch As FileStream, ByVal Archivote As String)
        Dim Veces As Short
        Dim Aleatorio As New System.Random
        Dim Residuo As Integer

        fsArch = New FileStream(Archivote, FileMode.Create)
        For Veces = 0 To 1200 - 1
            Residuo = Aleatorio.Next(0, 255)
            fsArch.WriteByte(Veces Mod 256 Xor Residuo)
        Next Veces
        fsArch.Close()
    End Sub
    Private Function Encadenar(ByVal LosBytes() As Byte, ByVal byCuantos As Byte) As String
        'solo cuando tengo que extraer en numeros en serie una cadena de un
        '  archivo, para hacer un string continuo
        Dim i As Byte
        Dim strTemporal As String

        strTemporal = Nothing
        For i = 0 To byCuantos - 1
            strTemporal = strTemporal & Chr(LosBytes(i))
        Next i
        Encadenar = strTemporal.Trim()
    End Function
    Private Sub GrabaCadena(ByVal fsArch As FileStream, ByVal stCadena As String, ByVal LosBytes() As Byte, ByVal ElOffset As Short)
        'debo preparar una cadena para escribirla como logica o datos
        Dim i As Byte

        For i = 1 To CByte(Len(stCadena))
            LosBytes(i - 1) = Asc(Mid(stCadena, i, 1))
        Next i
        fsArch.Seek(ElOffset, SeekOrigin.Begin)
        fsArch.Write(LosBytes, 0, Len(stCadena))
    End Sub
    Private Sub LeerBytes(ByVal fsArch As FileStream, ByVal lnOffset As Integer, ByVal byCuantos As Byte, ByRef LosBytes() As Byte)
        Try
            fsArch.Read(LosBytes, lnOffset, byCuantos)
        Catch ex As System.Exception

        End Try
    End Sub
    Private Function RetornoEscribe(ByVal Valor As String, ByVal ElCodec As String) As String
        Valor = Replace(Replace(Valor, "\", "\\"), "'", "''")
        Return "ENCODE('" & Valor & "','" & ElCodec & "')"
    End Function
    Private Function RetornoLee(ByVal Campo As String, ByVal ElCodec As String, ByVal blComoAS As Boolean) As String
        Dim strCadena As String

        strCadena = "DECODE(" & Campo & ",'" & ElCodec & "')"

        If blComoAS Then
            strCadena = "CAST(" & strCadena & " AS CHAR)" & " AS " & Campo
        End If

        Return strCadena
    End Function

    Public WriteOnly Property CodecModulos() As String
        Set(ByVal Value As String)
            mvCodecModulos = Value
        End Set
    End Property
    Public WriteOnly Property CodecNombre() As String
        Set(ByVal Value As String)
            mvCodecNombre = Value
        End Set
    End Property
    Public WriteOnly Property CodecPassword() As String
        Set(ByVal Value As String)
            mvCodecPassword = Value
        End Set
    End Property
    Public WriteOnly Property CodecUsuario() As String
        Set(ByVal Value As String)
            mvCodecUsuario = Value
        End Set
    End Property

    Default Public ReadOnly Property EscribeMasDatos(ByVal ValorParaElCampo As String) As String
        'Esta función me retorna la expresion para escribir el campo
        'codificando el valor que pasé como argumento
        Get
            Return RetornoEscribe(ValorParaElCampo, mvCodecUsuario)
        End Get
    End Property
    Public ReadOnly Property EscribeModulos(ByVal ValorParaElCampo As String) As String
        'Esta función me retorna la expresion para escribir el campo
        'codificando el valor que pasé como argumento
        Get
            Return RetornoEscribe(ValorParaElCampo, mvCodecModulos)
        End Get
    End Property
    Public ReadOnly Property EscribeNombre(ByVal ValorParaElCampo As String) As String
        'Esta función me retorna la expresion para escribir el campo
        'codificando el valor que pasé como argumento
        Get
            Return RetornoEscribe(ValorParaElCampo, mvCodecNombre)
        End Get
    End Property
    Public ReadOnly Property EscribePassword(ByVal ValorParaElCampo As String) As String
        'Esta función me retorna la expresion para escribir el campo
        'codificando el valor que pasé como argumento
        Get
            Return RetornoEscribe(ValorParaElCampo, mvCodecPassword)
        End Get
    End Property
    Public ReadOnly Property EscribeUsuario(ByVal ValorParaElCampo As String) As String
        'Esta función me retorna la expresion para escribir el campo
        'codificando el valor que pasé como argumento
        Get
            Return RetornoEscribe(ValorParaElCampo, mvCodecUsuario)
        End Get
    End Property

    Public ReadOnly Property LeeMasDatos() As String
        Get
            Return RetornoLee("MasDatos", mvCodecUsuario, True)
        End Get
    End Property
    Public ReadOnly Property LeeModulos() As String
        Get
            Return RetornoLee("Modulos", mvCodecModulos, True)
        End Get
    End Property
    Public ReadOnly Property LeeNombre() As String
        Get
            Return RetornoLee("Nombre", mvCodecNombre, True)
        End Get
    End Property
    Public ReadOnly Property LeePassword() As String
        Get
            Return RetornoLee("Codigo", mvCodecPassword, True)
        End Get
    End Property
    Public ReadOnly Property LeeUsuario() As String
        Get
            Return RetornoLee("Usuario", mvCodecUsuario, True)
        End Get
    End Property

    Public Property objMasDatos() As String
        Get
            Return mvMasDatos
        End Get
        Set(ByVal Value As String)
            mvMasDatos = Value
        End Set
    End Property
    Public Property objUsuario() As String
        Get
            Return mvUsuario
        End Get
        Set(ByVal Value As String)
            mvUsuario = Value
        End Set
    End Property
    Public Property objPassword() As String
        Get
            Return mvPassword
        End Get
        Set(ByVal Value As String)
            mvPassword = Value
        End Set
    End Property
    Public Property objIdUsuario() As Integer
        Get
            Return mvIdUsuario
        End Get
        Set(ByVal Value As Integer)
            mvIdUsuario = Value
        End Set
    End Property
    Public Property objModulos() As String
        Get
            Return mvModulos
        End Get
        Set(ByVal Value As String)
            mvModulos = Value
        End Set
    End Property
    Public Property objNombre() As String
        Get
            Return mvNombre
        End Get
        Set(ByVal Value As String)
            mvNombre = Value
        End Set
    End Property
    Public Property objColorFondo() As Integer
        Get
            Return mvColorFondo
        End Get
        Set(ByVal Value As Integer)
            mvColorFondo = Value
        End Set
    End Property
    Public Property objFondoControles() As Integer
        Get
            Return mvFondoControles
        End Get
        Set(ByVal Value As Integer)
            mvFondoControles = Value
        End Set
    End Property
    Public Property objFormatoNormal() As Boolean
        Get
            Return mvFormatoNormal
        End Get
        Set(ByVal Value As Boolean)
            mvFormatoNormal = Value
        End Set
    End Property

    Public Function AccesoElectronico(ByVal Archivo As String, ByRef Usuario As String, ByRef Contraseña As String, ByRef Vencimiento As String, ByRef SerieUnidad As String) As Byte
        'esta función me sirve para verificar el archivo de configuracion
        'si existe, pruebo que no me lo hayan cambiado
        'me retorna si está ok = 0, o el suceso posterior.
        'En el archivo de acceso debe estar grabado:
        '   posicion 72-130       al archivo se le pone la fecha de vencimiento
        '   posicion 189-236    en grabado el nombre del archivo
        '   posicion 288-336    en grabado el usuario
        '   posicion 387-434    en grabado la contraseña
        '   posicion 486-533    en grabado el numero de serie de la unidad donde se grabo el archivo sugular
        Dim Suceso As Byte = 1
        Dim Unidades As DriveInfo()

        Unidades = DriveInfo.GetDrives()
        Dim Ayudante As New Equipo
        Usuario = Nothing : Contraseña = Nothing : SerieUnidad = Nothing : Vencimiento = Nothing

        Dim strArchivo As String, Unidad As String
        For Each LaUnidad As System.IO.DriveInfo In Unidades
            If LaUnidad.IsReady Then
                Unidad = Left(LaUnidad.Name, 1)
                strArchivo = Unidad
                strArchivo = strArchivo & ":\"
                If SuModulo.HayArchivo_(strArchivo & Archivo) Then
                    Dim ElSerie As String
                    ElSerie = Ayudante.SerieDD(Unidad)

                    Dim LeAccedo As New FileStream(strArchivo & Archivo, FileMode.Open)
                    Dim LosBytes(50) As Byte
                    LeAccedo.Seek(189, SeekOrigin.Begin)
                    LeerBytes(LeAccedo, 0, 50, LosBytes)
                    '*** si es un archivo de acceso electronico ***
                    If SuModulo.DEncriptar(Encadenar(LosBytes, 23), False, False) = "Archivo de acceso, LORVIREX" Then
                        LeAccedo.Seek(486, SeekOrigin.Begin)
                        LeerBytes(LeAccedo, 0, 50, LosBytes)
                        'busco el numero de serie de la unidade de disco
                        If SuModulo.DEncriptar(Encadenar(LosBytes, 8), False, False) = ElSerie Then
                            SerieUnidad = ElSerie
                            'extraigo la fecha de vencimiento
                            LeAccedo.Seek(72, SeekOrigin.Begin)
                            LeerBytes(LeAccedo, 0, 50, LosBytes)
                            Vencimiento = Trim(SuModulo.DEncriptar(Encadenar(LosBytes, 11), False, False))
                            If IsDate(Vencimiento) Then
                                If Now <= DateValue(Vencimiento) Then
                                    'por fin,puedo extraer los datos
                                    Suceso = 0
                                    ' lee usuario y contraseña
                                    LeAccedo.Seek(288, SeekOrigin.Begin)
                                    LeerBytes(LeAccedo, 0, 50, LosBytes)
                                    Usuario = Trim(SuModulo.DEncriptar(Encadenar(LosBytes, 20), False, False))
                                    LeAccedo.Seek(387, SeekOrigin.Begin)
                                    LeerBytes(LeAccedo, 0, 50, LosBytes)
                                    Contraseña = Trim(SuModulo.DEncriptar(Encadenar(LosBytes, 20), False, False))
                                Else
                                    'está vencido el archivo, ya no sirve!
                                    Suceso = 5
                                    'al comparar no debe ser mayor la fecha actual que la del archivo
                                End If
                            Else
                                'la fecha no tiene un formato de fecha válido
                                Suceso = 4
                            End If
                        Else
                            'No es la misma Unidad de disco, se grabó en una hoja de sustitución!
                            Suceso = 3
                        End If
                    Else
                        'no es un archivo de acceso!, alguien copió mal el archivo!!!!
                        Suceso = 2
                    End If
                    LeAccedo.Close()
                    Exit For
                End If
            End If
        Next

        Return Suceso

    End Function
    Public Function BusquedaUsuario(ByVal ClaveUsuario As String) As String
        'retorna la frase de "seek" a utilizar en la busqueda de la 
        '  clave del usuario
        ClaveUsuario = Replace(Replace(ClaveUsuario, "\", "\\"), "'", "''")
        Return Me.CampoUsuario & "='" & ClaveUsuario & "' LIMIT 1"
    End Function

    Public Function CampoMasDatos() As String
        ' nos retorna la
        ' expresion para el campo SELECT DECODE....
        Return RetornoLee("MasDatos", mvCodecUsuario, False)
    End Function
    Public Function CampoModulos() As String
        ' nos retorna la
        ' expresion para el campo SELECT DECODE....
        Return RetornoLee("Modulos", mvCodecModulos, False)
    End Function
    Public Function CampoNombre() As String
        ' nos retorna la
        ' expresion para el campo SELECT DECODE....
        Return RetornoLee("Nombre", mvCodecNombre, False)
    End Function
    Public Function CampoPassword() As String
        ' nos retorna la
        ' expresion para el campo SELECT DECODE....
        Return RetornoLee("Codigo", mvCodecPassword, False)
    End Function
    Public Function CampoUsuario() As String
        ' nos retorna la
        ' expresion para el campo SELECT DECODE....
        Return RetornoLee("Usuario", mvCodecUsuario, False)
    End Function

    Public Function CrearAccesoElectronico(ByVal Archivo As String, ByVal Unidad As String, ByVal Usuario As String, ByVal Contraseña As String, ByVal Vence As Date) As String
        '=========================================
        'Esta función me permite crear un archivo
        '  de control para verificar si es el usuario
        '  que va a utilizar el programa
        'esta función la voy a utilizar solo para hacer una copia
        '=========================================
        'retontamos el numero de serie, para poner a trabajar el login

        Dim strDDalternativo As String, NumeroSerie As String
        strDDalternativo = Left(Unidad, 1)
        Unidad = strDDalternativo & ":\"

        Dim CreaSerie As New Equipo
        Dim LeAccedo As FileStream = Nothing, Mensaje As String
        Dim LosBytes(50) As Byte

        CrearArchivo(LeAccedo, Unidad & Archivo)
        LeAccedo = New FileStream(Unidad & Archivo, FileMode.Open)

        Mensaje = SuModulo.DEncriptar("Archivo de acceso, LORVIREX", True, False)
        GrabaCadena(LeAccedo, Mensaje, LosBytes, 189)

        NumeroSerie = CreaSerie.SerieDD(strDDalternativo)
        Mensaje = SuModulo.DEncriptar(NumeroSerie, True, False)
        GrabaCadena(LeAccedo, Mensaje, LosBytes, 486)

        Mensaje = SuModulo.DEncriptar(Usuario.PadRight(50), True, False)
        GrabaCadena(LeAccedo, Mensaje, LosBytes, 288)

        Mensaje = SuModulo.DEncriptar(Contraseña.PadRight(50), True, False)
        GrabaCadena(LeAccedo, Mensaje, LosBytes, 387)

        Mensaje = SuModulo.DEncriptar(Format(Vence, "dd/MMM/yyyy"), True, False)
        GrabaCadena(LeAccedo, Mensaje, LosBytes, 72)
        LeAccedo.Close()

        Return NumeroSerie

    End Function
    Public Sub SiCreaUsuarioDefault(ByVal deBdD As BasesDD, Optional ByVal shNumeroModulos As Short = 500)
        Dim dbLocal As System.Data.Odbc.OdbcConnection = New OdbcConnection
        With deBdD
            If .AbrirBdD(dbLocal, deBdD) Then
                If .LastRec(dbLocal, "usuarios") = 0 Then
                    'crear usuario supervisor
                    'debe existir este usuario por default, que solo sirve para admin
                    .AgregaCampo("Usuario", EscribeUsuario("SUPERVISOR"), Nothing)
                    .AgregaCampo("Nombre", EscribeNombre("ADMINISTRADOR DEL SISTEMA"), Nothing)
                    .AgregaCampo("Codigo", EscribePassword("SUPERVISOR"), Nothing)
                    Dim stModulos As New String("S"c, shNumeroModulos)
                    .AgregaCampo("Modulos", EscribeModulos(stModulos), Nothing)
                    .AgregaCampo("MasDatos", EscribeUsuario(Nothing), Nothing)
                    .AgregarRegistro(dbLocal, "usuarios")
                End If
            End If
        End With
        deBdD.CerrarBdD(dbLocal)
    End Sub


End Class
