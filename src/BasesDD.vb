Imports System.IO


#Region " BasesDD "
Public Class BasesDD
	Public Structure Campos
		Dim Campo As String
		Dim Valor As String
		Dim Parametro As String
	End Structure
	Private clnCampos As Collection
	Private mvarcRuta As String 'Para Access es la ruta, para MySQL el servidor
	Private mvarcPuerto As Integer 'Para Access es no_aplica, para MySQL el puerto por el que responde
	Private mvarcUsuario As String
	Private mvarcPassword As String
	Private mvarcMiBase As String
	Private mvArchivoBandera As String = Nothing
	Private mvSentenciaSQL As String
#Region " Propiedades "
	Public WriteOnly Property ArchivoBandera() As String
		Set(ByVal value As String)
			mvArchivoBandera = value
		End Set
	End Property
	Public Property cMiBase() As String
		Get
			cMiBase = mvarcMiBase
		End Get
		Set(ByVal Value As String)
			mvarcMiBase = Value
		End Set
	End Property
	Public Property cPassword() As String
		Get
			cPassword = mvarcPassword
		End Get
		Set(ByVal Value As String)
			mvarcPassword = Value
		End Set
	End Property
	Public Property cUsuario() As String
		Get
			cUsuario = mvarcUsuario
		End Get
		Set(ByVal Value As String)
			mvarcUsuario = Value
		End Set
	End Property
	Public Property cPuerto() As Integer
		Get
			cPuerto = mvarcPuerto
		End Get
		Set(ByVal Value As Integer)
			mvarcPuerto = Value
		End Set
	End Property
	Public Property cRuta() As String
		Get
			cRuta = mvarcRuta
		End Get
		Set(ByVal Value As String)
			mvarcRuta = Value
		End Set
	End Property
	''' <summary>
	''' Devuelve la última sentencia SQL ejecutada
	''' </summary>
	Public ReadOnly Property SentenciaSQL As String
		Get
			SentenciaSQL = mvSentenciaSQL
		End Get
	End Property
#End Region
#Region " Funciones y Subs "
	Private Function AbrirBdD_(ByRef BD As Object, ByVal stBdD As String, ByVal deConex As BasesDD,
							   Optional ByVal blAvisarSiError As Boolean = True) As Boolean
		'Esta función subsume a su "gemela"
		Dim Abierta As Boolean = True
		BD = New Odbc.OdbcConnection
		If stBdD = vbNullString Then stBdD = "mysql"
		BD.ConnectionString = "Dsn=myodbc3-test;description=Driver 3.51.27;" &
							  "SERVER=" & deConex.cRuta & ";" &
							  "PORT=" & deConex.cPuerto.ToString & ";" &
							  IIf(stBdD = vbNullString, Nothing, "DATABASE=" & stBdD & ";") &
							  "UID=" & deConex.cUsuario & ";" &
							  "PWD=" & deConex.cPassword & ";" &
							  "OPTION=" & 18475

		mvSentenciaSQL = BD.ConnectionString
		If HayArchivo_(mvArchivoBandera) Then MsgBox("Cadena de conexión" & vbCrLf + BD.ConnectionString)
		Try
			BD.Open()
		Catch er As Exception
			Abierta = False
			If blAvisarSiError Then
				MsgBox("Ocurrió un error al tratar de conectar al servidor '" & deConex.cRuta & "'" &
					   IIf(stBdD = vbNullString, Nothing, " o a la base de datos '" & stBdD & "'") &
					   vbCrLf & "Error: " & er.Message, MsgBoxStyle.Critical, "Error")
			End If
		End Try
		Return Abierta
	End Function
	Private Function AbrirTablaDataRow_(ByRef dtAdapter As Object, ByRef dtSet As DataSet, ByRef cnn As Object,
										ByVal stConsulta As String, Optional ByVal stCampos As String = "*",
										Optional ByRef dtRow As DataRow = Nothing,
										Optional ByVal blEnDataRow As Boolean = False) As Boolean
		Dim cmdos As Object = New Odbc.OdbcCommand
		dtAdapter = New Odbc.OdbcDataAdapter
		Dim s As Short, stCommand As String, stTabla As String
		Dim blHayRegistros As Boolean

		'stconsulta debirá tener dentro la primer palabra con FROM y debemos quitarle el prim item que sería a tabla
		'algoasi como SELECT campos FROM tabla WHERE condición
		If InStr(LCase(stConsulta), "SELECT ".ToLower) = Nothing Then
			s = InStr(stConsulta, Space(1))
			If s = Nothing Then
				stConsulta = LCase(stConsulta)
			Else
				stConsulta = LCase(Left(stConsulta, s - 1)) &
							 Mid(stConsulta, s)
			End If
			stCommand = "SELECT" & Space(1) & stCampos & Space(1) & "FROM" & Space(1) & stConsulta
		Else
			stCommand = stConsulta
		End If

		If blEnDataRow Then
			If InStr(LCase(stCommand), " LIMIT".ToLower) = Nothing Then
				stCommand = stCommand + " LIMIT 1"
			End If
		End If

		s = InStr(LCase(stCommand), "FROM ".ToLower)
		stTabla = Mid(stCommand, s + 5)
		s = InStr(stTabla, Space(1))
		If s > 0 Then
			stTabla = Left(stTabla, s - 1)
		End If

		dtSet.Clear()
		mvSentenciaSQL = stCommand
		cmdos.CommandText = stCommand
		cmdos.Connection = cnn
		dtAdapter.SelectCommand = cmdos
		dtAdapter.Fill(dtSet, stTabla)
		blHayRegistros = dtSet.Tables(stTabla).Rows.Count > 0
		If blHayRegistros Then
			Try
				dtRow = dtSet.Tables(stTabla).Rows(0)
			Catch ex As Exception
			End Try
		End If

		Return blHayRegistros
	End Function
	''' <summary>
	''' Aquí se concentra la ejecución de todas las sentencias SQL, para prevenir errores
	''' </summary>
	''' <param name="deBdD">La proviene de BasesDD</param>
	''' <param name="stSQL">La sentencia SQL en sí</param>
	''' <param name="blEnBaseDeDatos">
	''' Verdadero si se debe considerar a la sentencia diferente de la que abre/crea
	''' la base de datos que se usará. Falso si así es la creación o conexión de esa base. </param>
	''' <returns>Verdadero si no hubo error innato, Falso si sí.</returns>
	Private Function EjecutarSQL_(ByVal deBdD As BasesDD, ByVal stSQL As String, Optional ByVal blEnBaseDeDatos As Boolean = True) As Boolean
		Dim cmdos As Object
		Dim cnn As Object
		Dim sí As Boolean = False
		mvSentenciaSQL = stSQL
		cmdos = New Odbc.OdbcCommand
		cnn = New Odbc.OdbcConnection
		If blEnBaseDeDatos Then
			sí = deBdD.AbrirBdD(cnn, deBdD, deBdD.cMiBase, False)
		Else
			sí = deBdD.AbrirConexion(cnn, deBdD)
		End If
		If HayArchivo_(mvArchivoBandera) Then MsgBox("Resultado " & sí & " de" & vbCrLf + stSQL)
		If sí Then
			EjecutarSQL_ = True
			cmdos.Connection = cnn
			cmdos.CommandText = stSQL
			Try
				cmdos.ExecuteNonQuery()
			Catch eerre As Exception
				EjecutarSQL_ = False
			End Try
			cnn.Close()
		End If
	End Function
#End Region
	Public Sub New()
		Me.AddNewEdit()
	End Sub
	''' <summary>
	''' Lee la información de conexión del objeto de este tipo y apunta a la DB a la que se quiere conectar
	''' </summary>
	''' <param name="BD">Identificador de la conexión</param>
	Public Function AbrirAccess(ByRef BD As Odbc.OdbcConnection) As Object
		Dim constr As String
		If Right(mvarcRuta, 1) <> "\" Then mvarcRuta += "\"
		constr = "Driver={Microsoft Access Driver (*.mdb, *.accdb)};" &
				 "Dbq=" & mvarcRuta & mvarcMiBase
		If mvarcUsuario <> vbNullString Then constr = constr + ";Uid=" & mvarcUsuario
		If mvarcPassword <> vbNullString Then constr = constr + ";Pwd=" & mvarcPassword
		constr = constr + ";"

		AbrirAccess = True
		BD = New Odbc.OdbcConnection
		BD.ConnectionString = constr
		mvSentenciaSQL = BD.ConnectionString
		If HayArchivo_(mvArchivoBandera) Then MsgBox("Cadena de conexión" & vbCrLf & BD.ConnectionString)
		Try
			If BD.State = ConnectionState.Closed Then BD.Open()
		Catch ex As Exception
			AbrirAccess = False
			MsgBox("Ocurrió un error al tratar de conectar a la base de datos '" & mvarcMiBase & "'" & vbCrLf &
				   "Error: " & ex.Message, MsgBoxStyle.Critical, "Error")
		End Try
	End Function
	''' <summary>
	''' Lee la información de conexión del objeto de este tipo y apunta a la DB que se quiere abrir
	''' </summary>
	''' <param name="BD">Identificador de la conexión</param>
	''' <param name="deConex">BasesDD proveedor de información de la conexión</param>
	''' <param name="stBdD">Base de datos a que se quiere conectar</param>
	''' <param name="blAvisarSiError">Verdadero para que se presente la ventana con el error. Falso para que no ocurra</param>
	''' <returns>Verdadero si pudo conectarse a la base solicitada, Falso en caso contrario</returns>
	Public Function AbrirBdD(ByRef BD As Object, ByVal deConex As BasesDD, Optional ByVal stBdD As String = Nothing,
							 Optional ByVal blAvisarSiError As Boolean = True) As Boolean
		If stBdD = vbNullString Then stBdD = deConex.cMiBase
		AbrirBdD = AbrirBdD_(BD, stBdD, deConex, blAvisarSiError)
	End Function
	''' <summary>
	''' Lee la información de conexión del objeto de este tipo y conecta con el servidor
	''' </summary>
	''' <param name="BD">Identificador de la conexión</param>
	''' <param name="deConex">BasesDD proveedor de información de la conexión</param>
	''' <param name="blAvisarSiError">Verdadero para que se presente la ventana con el error. Falso para que no ocurra</param>
	''' <returns>Verdadero si pudo conectarse a la base solicitada, Falso en caso contrario</returns>
	Public Function AbrirConexion(ByRef BD As Object, ByVal deConex As BasesDD, Optional ByVal blAvisarSiError As Boolean = True) As Boolean
		AbrirConexion = AbrirBdD_(BD, vbNullString, deConex, blAvisarSiError)
	End Function
	''' <summary>
	''' Abre una consulta y devuelve el objeto consulta
	''' </summary>
	''' <param name="drRegis">Datareader que se empleará</param>
	''' <param name="cnn">Identificador de la conexión a la base</param>
	''' <param name="stConsulta">La consulta que se abrirá</param>
	''' <param name="stCampos">Identificadores de los campos que se incluirán</param>
	''' <returns>Verdadero si existe, Falso si no hay la consulta solicitada</returns>
	Public Function AbrirConsulta(ByRef drRegis As Object, ByRef cnn As Object, ByVal stConsulta As String,
								  Optional ByVal stCampos As String = "*") As Boolean
		Dim s As Short
		Dim stCommand As String
		Dim cmDos As Object
		If InStr(LCase(stConsulta), "SELECT ".ToLower) = Nothing Then
			'stconsulta debirá tener dentro la primer palabra con FROM y debemos quitarle el prim item que sería a tabla
			'algoasi como SELECT campos FROM tabla WHERE condición
			s = InStr(stConsulta, Space(1))
			If s = Nothing Then
				stConsulta = LCase(stConsulta)
			Else
				stConsulta = LCase(Left(stConsulta, s - 1)) &
							 Mid(stConsulta, s)
			End If
			stCommand = "SELECT" & Space(1) & stCampos & Space(1) & "FROM" & Space(1) & stConsulta
		Else
			stCommand = stConsulta
		End If
		mvSentenciaSQL = stCommand
		cmDos = New Odbc.OdbcCommand(stCommand, cnn)
		drRegis = cmDos.ExecuteReader
		AbrirConsulta = drRegis.HasRows

	End Function
	''' <summary>
	''' Esta rutina está pensada para abrir tablas completas
	''' </summary>
	''' <param name="dtAdapter">Objeto que gestiona la tabla a abrir</param>
	''' <param name="dtSet">Objeto donde cargaremos la tabla</param>
	''' <param name="cnn">Identificador de la conexión</param>
	''' <param name="stConsulta">Debe venir la tabla</param>
	''' <param name="stCampos">Identificadores de los campos a incluirse. Si no se manda se tomará * </param>
	''' <param name="dtRow">Este parámetro no se emplea</param>
	''' <returns>Verdadero si se pudo abrir la consulta, Falso si no</returns>
	Public Function AbrirTabla(ByRef dtAdapter As Object, ByRef dtSet As DataSet, ByRef cnn As Object, ByVal stConsulta As String,
							   Optional ByVal stCampos As String = "*", Optional ByRef dtRow As DataRow = Nothing) As Boolean
		mvSentenciaSQL = stConsulta
		AbrirTabla = AbrirTablaDataRow_(dtAdapter, dtSet, cnn, stConsulta, stCampos, dtRow)
	End Function
	''' <summary>
	''' A través de un objeto y de una consulta, devuelve un DataRow sobre el que se podrán hacer intervenciones
	''' </summary>
	''' <param name="cnn">Conexión que se empleará para la lectura del registro</param>
	''' <param name="dtRow">Registro que se estará rellenando. Es Nothing a menos que se especifique con anterioridad</param>
	''' <param name="stConsulta">Consulta que se va a ejecutar. Es obligatorio</param>
	''' <param name="stCampos">Campos para leer. Por omisión se considerará *</param>
	''' <returns>Verdadero si se pudo leer la tabla, Falso si algo no estaba bien</returns>
	Public Function AbrirDataRow(ByVal cnn As Object, ByRef dtRow As DataRow, ByVal stConsulta As String,
								 Optional ByVal stCampos As String = "*") As Boolean
		Dim dtAdapter As Object = Nothing
		Dim dtSet As DataSet = New DataSet
		mvSentenciaSQL = stConsulta
		AbrirDataRow = AbrirTablaDataRow_(dtAdapter, dtSet, cnn, stConsulta, stCampos, dtRow, True)
		dtSet = Nothing
		dtAdapter = Nothing
	End Function
	''' <summary>
	''' Actualiza un registro de BLOB para poder guardarse dentro de MySQL
	''' </summary>
	''' <param name="cnn">Identificador de la conexión</param>
	''' <param name="Tabla">Tabla que se intervendrá</param>
	''' <param name="Campo">Identificador del campo que contendrá el archivo</param>
	''' <param name="Condicion">Condición que debe tener la tabla para poderse actualizar</param>
	''' <param name="Archivo">Ruta y nombre del archivo que se buscará que se guarde en el campo</param>
	Public Sub ActualizarBLOB(ByRef cnn As Odbc.OdbcConnection, ByVal Tabla As String, ByVal Campo As String,
							  ByVal Condicion As String, ByVal Archivo As String)
		Dim MyData As Byte()
		Dim stream As MemoryStream
		Dim filestream As FileStream
		Dim cmdos As Odbc.OdbcCommand
		Dim largo As Long

		If InStr(1, Condicion, "WHERE", CompareMethod.Text) = Nothing Then Condicion = " WHERE " & Condicion
		Try
			stream = New MemoryStream
			filestream = New FileStream(Archivo, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
			largo = filestream.Length
			stream.SetLength(largo)
			filestream.Read(stream.GetBuffer, 0, largo)
			MyData = stream.ToArray

			stream.Flush()
			filestream.Close()

			cmdos = cnn.CreateCommand
			cmdos.CommandText = "UPDATE " & Tabla & " SET " & Campo & "=? " & Condicion
			cmdos.Parameters.Add(New Odbc.OdbcParameter("@imagen", MyData))
			cmdos.ExecuteNonQuery()
			stream.Close()
		Catch eerre As Exception
			MsgBox(eerre.Message, MsgBoxStyle.Critical, "Error")
		End Try

	End Sub
	''' <summary>
	''' Provee de un archivo y actualiza el registro correspondiente
	''' </summary>
	''' <param name="cnn">Identificador de la conexión</param>
	''' <param name="stTabla">Tabla que se intervendrá</param>
	''' <param name="Campo">Identificador del campo que contendrá el archivo</param>
	''' <param name="Condicion">Condición que debe tener la tabla para poderse actualizar</param>
	''' <param name="stArchivo">Ruta y nombre del archivo que se buscará que se guarde en el campo</param>
	Public Function ActualizarDocumento(ByRef cnn As Object, ByVal stTabla As String, ByVal Campo As String, ByVal Condicion As String,
										ByVal stArchivo As String) As Boolean
		ActualizarDocumento = True
		If InStr(1, Condicion, "WHERE", CompareMethod.Text) = Nothing Then Condicion = " WHERE " & Condicion
		Try
			'Primero abrimos la tabla correspondiente
			Dim Ds As New DataSet
			Dim Da As Object
			Dim Dr As Object
			Da = New Odbc.OdbcDataAdapter
			Dim cmdbldr As Odbc.OdbcCommandBuilder
			Dim fs As FileStream
			Dim archUpd() As Byte

			AbrirTabla(Da, Ds, cnn, stTabla & " " & Condicion)
			cmdbldr = New Odbc.OdbcCommandBuilder(Da)
			fs = New FileStream(stArchivo, FileMode.OpenOrCreate, FileAccess.Read)
			ReDim archUpd(fs.Length - 1)
			fs.Read(archUpd, 0, fs.Length)
			fs.Close()

			Da.Fill(Ds, stTabla)
			Dr = Ds.Tables(stTabla).Rows(0)
			Dr.BeginEdit()
			Dr(Campo) = archUpd
			Dr.EndEdit()
			Da.Update(Ds, stTabla)
			fs = Nothing
			Ds = Nothing
			Da = Nothing
		Catch ex As Exception
			ActualizarDocumento = False
			Dim Cad As New Cadenas
			MsgBox("Error " & ex.Message & vbCrLf &
				   "intentando guardar el archivo" & vbCrLf &
				   Cad.CambXXX("«XXX»", stArchivo) & vbCrLf &
				   "en la tabla " & Chr(34) & stTabla & Chr(34), MsgBoxStyle.Critical, "Error")
			Cad = Nothing
		End Try
	End Function
	''' <summary>
	''' Guarda el contenido del Collection con los Campos
	''' Exige que se identifique el Collection con la subrutina AddNewEdit
	''' </summary>
	''' <param name="cnn">Identificador de la conexión a la base</param>
	''' <param name="stTabla">Tabla del registro a actualizar</param>
	''' <param name="stCondicion">Condición que se tomará para localizar el registro</param>
	Public Sub ActualizarRegistro(ByRef cnn As Object, ByVal stTabla As String, Optional ByVal stCondicion As String = Nothing)
		Dim cmdos As Object
		Dim cbCampo As Campos
		Dim stSQL As String
		Dim i As Short = 1

		cmdos = New Odbc.OdbcCommand
		cmdos.Connection = cnn
		stSQL = "UPDATE " & stTabla & " SET "

		For Each cbCampo In clnCampos
			stSQL = stSQL & cbCampo.Campo & "=" & cbCampo.Valor
			If cbCampo.Parametro IsNot Nothing Then cmdos.Parameters.AddWithValue("@" & cbCampo.Campo, cbCampo.Parametro)
			If i < clnCampos.Count Then stSQL = stSQL & ","
			i = i + 1
		Next

		If Trim(stCondicion) <> vbNullString Then
			If InStr(stCondicion, "WHERE", CompareMethod.Text) = Nothing Then stCondicion = " WHERE " & stCondicion
		End If
		stSQL = stSQL & " " & stCondicion
		mvSentenciaSQL = stSQL
		cmdos.CommandText = stSQL
		cmdos.ExecuteNonQuery()
		Me.AddNewEdit()
	End Sub
	''' <summary>
	''' Crea un objeto collection para que a su vez reciba los Campos a incluirse
	''' en un registro para que se guarde en una tabla
	''' </summary>
	''' <remarks>Actualizado el 12-IV-10</remarks>
	Public Sub AddNewEdit()
		clnCampos = New Collection
	End Sub
	''' <summary>
	''' Ayuda a crear un collection de campos para update o insert
	''' Es importante señalar para cada campo si es alfanumérico o no. Los números no requieren del delimitador
	''' </summary>
	''' <param name="Campo">Nombre del campo que se actualizará</param>
	''' <param name="Valor">Valor que se actualizará</param>
	''' <param name="stDelimitador">Por omisión Chr(39). Se puede pedir incluso Zero</param>
	Public Sub AgregaCampo(ByVal Campo As String, ByVal Valor As String, Optional ByVal stDelimitador As String = "'")
		Dim cbCampo As Campos
		cbCampo.Campo = Campo
		' A delimited value goes to the statement as a parameter, exactly as given; without a
		' delimiter the value is an SQL expression (a number, ENCODE(...)) and goes as it is.
		If stDelimitador = vbNullString Then
			cbCampo.Valor = Valor
		Else
			cbCampo.Valor = "?"
			cbCampo.Parametro = Valor & ""
		End If
		clnCampos.Add(cbCampo)
	End Sub
	''' <summary>
	''' Este Sub permite agregar a las tablas de la base un registro con los campos
	''' reunidos en el Collection mediante AgregaCampo
	''' </summary>
	''' <param name="cnn">Conexión que usará la rutina. Es obligatorio</param>
	''' <param name="stTabla">Tabla donde se realizará la inserción del registro</param>
	''' <param name="AvisarSiHayError">Verdadero Si se quiere que se presente el error. False para que no</param>
	Public Function AgregarRegistro(ByRef cnn As Object, ByVal stTabla As String, Optional ByVal AvisarSiHayError As Boolean = True) As Boolean
		AgregarRegistro = True
		Dim cmdos As Object
		Dim cbCampo As Campos
		Dim stSQL As String
		Dim stCampos, stValores As String
		Dim i As Short = 1
		stCampos = Nothing : stValores = Nothing
		cmdos = New Odbc.OdbcCommand
		cmdos.Connection = cnn
		stSQL = "INSERT INTO " & stTabla
		For Each cbCampo In clnCampos
			stCampos += cbCampo.Campo
			stValores += cbCampo.Valor
			If cbCampo.Parametro IsNot Nothing Then cmdos.Parameters.AddWithValue("@" & cbCampo.Campo, cbCampo.Parametro)
			If i < clnCampos.Count Then
				stCampos += ","
				stValores += ","
			End If
			i = i + 1
		Next
		stSQL = stSQL & " (" & stCampos & ") VALUES(" & stValores & ")"
		mvSentenciaSQL = stSQL
		Try
			cmdos.CommandText = stSQL
			cmdos.ExecuteNonQuery()
		Catch eerre As Exception
			AgregarRegistro = False
			If AvisarSiHayError Then MsgBox("Error al agregar registro: " & eerre.Message, MsgBoxStyle.Critical, "ERROR")
		End Try
		Me.AddNewEdit()
	End Function
	''' <summary>
	''' Cierra la conexión enviada
	''' </summary>
	''' <param name="objConexion">Identificador de la conexión</param>
	''' <remarks>Hecho 15.VII.2010</remarks>
	Public Sub CerrarBdD(ByVal objConexion As Object)
		Try
			objConexion.Close()
		Catch eerre As Exception
			'Desatrapadas
		End Try

	End Sub
	''' <summary>
	''' Abre una consulta
	''' </summary>
	''' <param name="drRegis">Datareader </param>
	''' <param name="cnn">Identificador de la conexión</param>
	''' <param name="stConsulta">Sentencia que se empleará para la consulta. Debe venir el SELECT</param>
	''' <returns>Verdadero si se ejecutó bién, falso si no tuvo éxito o no había registros o cualquier otra casusa</returns>
	Public Function EjecutarConsulta(ByRef drRegis As Object, ByRef cnn As Object, ByVal stConsulta As String) As Boolean
		Dim cmDos As Object
		mvSentenciaSQL = stConsulta
		cmDos = New Odbc.OdbcCommand(stConsulta, cnn)
		drRegis = cmDos.ExecuteReader
		EjecutarConsulta = drRegis.HasRows
	End Function
	''' <summary>
	''' Ejecuta una sentencia SQL considerando si la misma es SQL:CREATE
	''' </summary>
	''' <param name="deBdD">BasesDD con la información de la conexión a MySQL</param>
	''' <param name="stSQL">La sentencia SQL sin considerar aún sus opciones o la base de datos donde se ejecuta</param>
	''' <param name="blEnBaseDeDatos">Verdadero si la sentencia se ejecuta dentro de la base de datos en la sentencia de creación o conexión</param>
	''' <returns>Verdadero si se pudo ejecutar con éxito la sentencia SQL. Falso en caso contrario</returns>
	''' <remarks>Desarrollada el 19.VII.2010</remarks>
	Public Function EjecutarSQL(ByVal deBdD As BasesDD, ByVal stSQL As String, Optional ByVal blEnBaseDeDatos As Boolean = True) As Boolean
		Return EjecutarSQL_(deBdD, stSQL, blEnBaseDeDatos)
	End Function
	Public Sub ExtraerArchivoBLOB(ByVal MyData As Byte(), ByVal stArchivo As String)
		Try
			Dim ArraySize As Long = MyData.Length
			Dim fs As New FileStream(stArchivo, FileMode.Create, FileAccess.Write)
			fs.Write(MyData, 0, ArraySize)
			fs.Close()
		Catch eerre As Exception
			MsgBox(eerre.Message, MsgBoxStyle.Critical, "Error")
		End Try

	End Sub
	''' <summary>
	''' Devuelve el resultado del tipo de Función SQL enviada
	''' </summary>
	''' <param name="cnn">Canal de conexión</param>
	''' <param name="stConsulta">Tabla o consulta que se investigará</param>
	''' <param name="stFuncionYcampos">Función que se quiere emplear (sin paréntesis) y Campos que se tomarán en cuenta</param>
	''' <returns>Valor del resultado</returns>
	Public Function FuncionSQL(ByRef cnn As Object, ByVal stConsulta As String, ByVal stFuncionYcampos As String) As Object
		FuncionSQL = New Odbc.OdbcCommand("SELECT " & stFuncionYcampos & " FROM " & stConsulta, cnn).ExecuteScalar & Nothing
	End Function
	''' <summary>
	''' Graba o actualiza un dato en la tabla configuracion.
	''' Pensada Sólo para MySQL 
	''' </summary>
	''' <param name="sDato">Dato que se buscará en la base</param>
	''' <param name="vValor">Valor que se guardará en la tabla</param>
	''' <param name="BdD">Canal que se empleará para la grabación de los datos</param>
	''' <param name="stTabla">Tabla que se abrirá. Por omisión configuración</param>
	''' <returns>Devuelve la sentencia de actualización ejecutada</returns>
	''' <remarks>Arreglado el 9.V.2010</remarks>
	Public Function GrabaDato(ByVal sDato As String, ByVal vValor As Object,
							  ByRef BdD As Object, Optional ByVal stTabla As String = "configuracion") As String
		Dim cmRegPrs As Object
		Dim cmdos As Object = New Odbc.OdbcCommand
		Dim Tipo As String, stSTR As String = Nothing
		Dim stContenido As String = Nothing
		cmdos.Connection = BdD
		cmdos.CommandText = "SELECT * FROM " & stTabla & " WHERE Dato=?"
		cmdos.Parameters.AddWithValue("@Dato", sDato & "")
		cmRegPrs = cmdos.ExecuteReader
		If cmRegPrs.Read Then
			stSTR = "UPDATE " & stTabla & " SET Contenido=?"
			Tipo = UCase(cmRegPrs.Item("Tipo").ToString)
			If Tipo = "C" Or Tipo = "R" Then
				stContenido = vValor & ""
			ElseIf Tipo = "N" Then
				stContenido = vValor & ""
			ElseIf Tipo = "F" Or Tipo = "D" Then
				If IsDate(vValor) Then
					stContenido = Format(CDate(vValor), "yyyy-MM-dd")
				Else
					stContenido = "0000-00-00"
				End If
			ElseIf Tipo = "L" Or Tipo = "B" Then
				stContenido = IIf(vValor, "1", "0")
			End If
			stSTR = stSTR + " WHERE DATO=?"
			mvSentenciaSQL = stSTR
			cmRegPrs.Close()
			cmdos.Parameters.Clear()
			cmdos.CommandText = stSTR
			cmdos.Parameters.AddWithValue("@Contenido", stContenido)
			cmdos.Parameters.AddWithValue("@Dato", sDato & "")
			cmdos.ExecuteNonQuery()
		Else
			cmRegPrs.Close()
		End If
		cmdos = Nothing
		GrabaDato = stSTR
	End Function
	Public Function HayBaseDD(ByRef BD As Odbc.OdbcConnection, ByVal stBaseDD As String) As Boolean
		Dim drRegis As Odbc.OdbcDataReader = Nothing
		HayBaseDD = False
		mvSentenciaSQL = "SHOW DATABASES LIKE '" + stBaseDD + "'"
		If EjecutarConsulta(drRegis, BD, mvSentenciaSQL) Then HayBaseDD = True
		drRegis.Close()
	End Function
	Public Function HayTabla(ByRef BD As Odbc.OdbcConnection, ByVal stTabla As String) As Boolean
		Dim cmdos As Odbc.OdbcCommand
		Dim drRegis As Odbc.OdbcDataReader
		HayTabla = False
		mvSentenciaSQL = "SHOW TABLES"
		cmdos = New Odbc.OdbcCommand(mvSentenciaSQL, BD)
		drRegis = cmdos.ExecuteReader
		While drRegis.Read
			If LCase(drRegis(0).ToString) = LCase(stTabla) Then
				HayTabla = True
				Exit While
			End If
		End While
		drRegis.Close()
	End Function
	''' <summary>
	''' Rutina para inicializar valores en la tabla configuracion
	''' </summary>
	''' <param name="sDato">Dato que se buscará en la base</param>
	''' <param name="vValor">Valor que se guardará en la tabla</param>
	''' <param name="BdD">Canal que se empleará para la grabación de los datos</param>
	''' <param name="stTabla">Tabla que se abrirá. Por omisión configuración</param>
	Public Sub IniciaDato(ByVal sDato As String, ByVal vValor As Object, ByVal stTipo As String, ByVal stComentario As String,
						  ByRef BdD As Object, Optional ByVal stTabla As String = "configuracion")
		Dim cmdos As Object
		Dim cmRegPrs As Object
		Dim stSTR As String = Nothing
		Dim stContenido As String = Nothing
		cmdos = New Odbc.OdbcCommand
		cmdos.Connection = BdD
		cmdos.CommandText = "SELECT * FROM " & stTabla & " WHERE Dato=?"
		cmdos.Parameters.AddWithValue("@Dato", sDato & "")
		cmRegPrs = cmdos.ExecuteReader
		If Not cmRegPrs.Read Then
			stSTR = "INSERT INTO " & stTabla & " (Dato, Contenido, Tipo, Comentario) VALUES(?,?,?,?)"
			If stTipo.ToUpper = "C" Or stTipo.ToUpper = "R" Then
				stContenido = vValor & ""
			ElseIf stTipo.ToUpper = "N" Then
				stContenido = vValor & ""
			ElseIf stTipo.ToUpper = "F" Or stTipo.ToUpper = "D" Then
				If IsDate(vValor) Then
					stContenido = Format(CDate(vValor), "yyyy-MM-dd")
				Else
					stContenido = "0000-00-00"
				End If
			ElseIf stTipo.ToUpper = "L" Or stTipo.ToUpper = "B" Then
				stContenido = IIf(vValor, "1", "0")
			End If
			cmRegPrs.Close()
			mvSentenciaSQL = stSTR
			cmdos.Parameters.Clear()
			cmdos.CommandText = stSTR
			cmdos.Parameters.AddWithValue("@Dato", sDato.ToUpper)
			cmdos.Parameters.AddWithValue("@Contenido", stContenido)
			cmdos.Parameters.AddWithValue("@Tipo", stTipo.ToUpper)
			cmdos.Parameters.AddWithValue("@Comentario", stComentario & "")
			cmdos.ExecuteNonQuery()
		Else
			cmRegPrs.Close()
		End If
		cmdos = Nothing
	End Sub
	Public Function LastId(ByRef cnn As Odbc.OdbcConnection, ByVal stTabla As String, Optional ByVal stCampo As String = "Id") As Long
		Dim drRegis As Odbc.OdbcDataReader = Nothing
		LastId = 0 'para que compile la primer línea
		mvSentenciaSQL = "SELECT " + stCampo + " FROM " + stTabla + " WHERE " + stCampo + "=LAST_INSERT_ID()"
		If AbrirConsulta(drRegis, cnn, mvSentenciaSQL) Then LastId = drRegis.Item(0)
		drRegis.Close()
	End Function
	''' <summary>
	''' Devuelve el número de registros en total que hay en una consulta
	''' </summary>
	''' <param name="cnn">Conexión con la que se hará la consulta</param>
	''' <param name="stConsulta">La tabla o consulta que se usarán. debe ser de las llamadas QueryDef</param>
	Public Function LastRec(ByRef cnn As Object, ByVal stConsulta As String) As Integer
		Dim drRegis As Object = Nothing
		mvSentenciaSQL = "SELECT COUNT(*) FROM " + stConsulta
		If AbrirConsulta(drRegis, cnn, mvSentenciaSQL) Then
			LastRec = drRegis(0)
		End If
		drRegis.Close()
	End Function
	''' <summary>
	''' Procedimiento centralizado para leer datos desde la tabla configuracion
	''' OJO un cuidado: Cuando se van a usar clases dentro de diferentes utilerías lo recomendable es que vRegistry y vTipo sean esas mismas
	''' un ejemplo donde se empleó esta estructura es en Restaurar RedIni debido a que tenía referencia a las mismas tablas en uno y otro método
	''' </summary>
	''' <param name="sDato">Dato que se va a leer. Cadena obligatorio</param>
	''' <param name="BdD">Identificador de la conexión en que se leerá. Obligatorio</param>
	''' <param name="stTablaSiNoEsConfig">Tabla que se usará. Obligatorio</param>
	''' <param name="blLeerComentario">Verdadero para leer el comentario del registro, Falso si se desea leer el dato. Ojal</param>
	Public Function LeeDato(ByVal sDato As String, ByRef BdD As Odbc.OdbcConnection,
							Optional ByVal stTablaSiNoEsConfig As String = "configuracion", Optional ByVal blLeerComentario As Boolean = False) As Object
		Dim cmdos As New Odbc.OdbcCommand
		Dim rs As Odbc.OdbcDataReader
		Dim sTipo As String
		LeeDato = Nothing
		cmdos.Connection = BdD
		mvSentenciaSQL = "SELECT * FROM " & stTablaSiNoEsConfig & " WHERE Dato = ? LIMIT 1"
		cmdos.CommandText = mvSentenciaSQL
		cmdos.Parameters.AddWithValue("@Dato", sDato & "")
		rs = cmdos.ExecuteReader
		If rs.Read Then
			If blLeerComentario Then
				LeeDato = rs("Comentario").ToString
			Else
				'Acuerdense que así se está tomeador avería la tabla configuracion por lo que se deja de esta manera
				'hasta la reingeniería
				sTipo = UCase(rs("Tipo").ToString)
				If sTipo = "C" Or sTipo = "S" Or sTipo = "T" Then
					'dejo la S nada más por compatibilidad
					LeeDato = rs("Contenido").ToString
				ElseIf sTipo = "N" Then
					LeeDato = jlVal_(rs("Contenido").ToString)
				ElseIf sTipo = "F" Or sTipo = "D" Then
					If IsDate(rs("Contenido").ToString & "") Then
						LeeDato = DateValue(rs("Contenido").ToString)
					Else
						LeeDato = Nothing
					End If
				ElseIf sTipo = "B" Or sTipo = "L" Then
					LeeDato = jlVal_(rs("Contenido").ToString) <> 0
				ElseIf sTipo = "R" Then
					Dim stColor As String = rs("Contenido").ToString
					Dim vrColor As Color
					If InStr(stColor, ",") = Nothing Then
						vrColor = Color.FromName(stColor)
					Else
						Dim sCol As String()
						sCol = Split(stColor, ",")
						vrColor = Color.FromArgb(sCol(0), sCol(1), sCol(2))
					End If
					LeeDato = vrColor
				End If
			End If

		Else
			LeeDato = False
		End If
		rs.Close()
		cmdos = Nothing
	End Function
	Public Sub MostrarBLOB(ByVal I As Byte(), ByVal pcbLogo As Object)
		Try
			pcbLogo.Image = Nothing
			Dim ms As New MemoryStream(I)
			pcbLogo.Image = System.Drawing.Image.FromStream(ms)
		Catch eerre As Exception
			MsgBox("No fue posible mostrar la imagen", MsgBoxStyle.Critical, "Error")
		End Try
	End Sub
	''' <summary>
	''' Devuelve la sumatoria de una consulta sobre un campo o El valor del campo enviado
	''' </summary>
	''' <param name="cnn">Canal en que se leerá</param>
	''' <param name="stConsulta">Tabla o consulta que se abrirá</param>
	''' <param name="stCampos">Campos y Función que se calculará</param>
	''' <returns>Valor calculado</returns>
	''' <remarks>Hecha el 5.VII.2010</remarks>
	Public Function Sum(ByRef cnn As Odbc.OdbcConnection, ByVal stConsulta As String, ByVal stCampos As String) As Double
		Dim drRegis As Odbc.OdbcDataReader = Nothing
		mvSentenciaSQL = "SELECT SUM(" + stCampos + ") FROM " + stConsulta
		If AbrirConsulta(drRegis, cnn, mvSentenciaSQL) Then
			Sum = jlVal_(drRegis(0).ToString)
		End If
		drRegis.Close()
	End Function
End Class
#End Region
