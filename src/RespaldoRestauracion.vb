''' <summary>
''' Wraps a backup or restore in a modal dialog and copies a restored database's data into a working
''' database. The setter properties store settings in fields, and Respaldar or Restaurar passes them
''' to frmRespaldo or frmRestauracion through LaAccion, which afterwards keeps the dialog's error
''' text and the start and end times. ActualizaRestauradas works through the shared BasesDD object
''' in two phases. It first rebuilds the table structure when the target database is absent, then
''' copies each table's common columns from the other database. Finally it drops the other database
''' and puts back the BasesDD object's previous cMiBase.
''' </summary>
Public Class RespaldoRestauracion
    Private mvBdD As New BasesDD
    Private mvNombreArch As String
    Private mvTipoArch As String
    Private mvRutaResp As String
    Private mvHoraInicio As String
    Private mvHoraFin As String
    Private mvExeDump As String
    Private mvArespaldar As String
    Private mvError As String
    Private Function HoraActual() As String
        ' The fixed year-first layout keeps HoraInicial and HoraFinal comparable as text.
        Return Format(Now, "yyyy-MM-dd HH:mm:ss")
    End Function
    Private Function CitarIdentificador(ByVal cNombre As String) As String
        ' Doubles any embedded backtick and wraps the name in backticks, so a`b becomes `a``b`.
        Return "`" & Replace(cNombre & "", "`", "``") & "`"
    End Function
    Private Function LaAccion(ByVal blRespaldo As Boolean) As Byte
        mvHoraInicio = HoraActual()
        ' Accion has no declared type, so the property assignments below resolve at run time
        ' against whichever form was created.
        Dim Accion
        If blRespaldo Then
            Accion = New frmRespaldo
            Accion.mvArespaldar = mvArespaldar
            Accion.mvRutaResp = mvRutaResp
            Accion.mvTipoArch = mvTipoArch
        Else
            Accion = New frmRestauracion
            ' The restore form takes the path as mvRutaApp and the database name as
            ' mvBdDaRestaurar.
            Accion.mvRutaApp = mvRutaResp
            Accion.mvBdDaRestaurar = mvArespaldar
        End If
        With Accion
            .mvBdD = mvBdD
            .mvNombreArch = mvNombreArch
            .mvExeDump = mvExeDump
            ' ShowDialog blocks until the form closes, so byRetorno and mvError are read only
            ' after it finishes, and before Dispose.
            .ShowDialog()
            LaAccion = .byRetorno
            mvError = .mvError
            .Dispose()
        End With
        ' Set after the dialog closes, so HoraInicial and HoraFinal span the whole dialog.
        mvHoraFin = HoraActual()
    End Function
    Public WriteOnly Property ArchivoRespaldo() As String
        Set(ByVal Value As String)
            mvNombreArch = Value
        End Set
    End Property
    Public WriteOnly Property BaseDeDatos() As String
        Set(ByVal Value As String)
            mvArespaldar = Value
        End Set
    End Property
    Public WriteOnly Property Ejecutable() As String
        Set(ByVal Value As String)
            mvExeDump = Value
        End Set
    End Property
    Public ReadOnly Property HoraFinal() As String
        Get
            HoraFinal = mvHoraFin
        End Get
    End Property
    Public ReadOnly Property HoraInicial() As String
        Get
            HoraInicial = mvHoraInicio
        End Get
    End Property
    Public WriteOnly Property objBdD() As BasesDD
        Set(ByVal Value As BasesDD)
            mvBdD = Value
        End Set
    End Property
    Public WriteOnly Property RutaRespaldo() As String
        Set(ByVal Value As String)
            mvRutaResp = Value
            ' A trailing backslash is added when missing, so "C:\resp" becomes "C:\resp\".
            If Right(mvRutaResp, 1) <> "\" Then mvRutaResp &= "\"
        End Set
    End Property
    Public ReadOnly Property TextoError() As String
        Get
            TextoError = mvError
        End Get
    End Property
    Public WriteOnly Property TipoDeArchivo() As String
        Set(ByVal Value As String)
            mvTipoArch = Value
            ' A leading dot is added when missing, so "sql" becomes ".sql".
            If Left(mvTipoArch, 1) <> "." Then mvTipoArch = "." & mvTipoArch
        End Set
    End Property
    ''' <summary>
    ''' Returns 0 when the data phase opens both databases, 1 when BdDActual cannot be opened and 2
    ''' when OtraBdD cannot be opened.
    ''' </summary>
    Public Function ActualizaRestauradas(ByVal BdDActual As String, ByVal OtraBdD As String, ByVal SobreescribirActual As Boolean) As Byte
        ActualizaRestauradas = 0
        Dim cnAc As New System.Data.Odbc.OdbcConnection
        Dim cnBR As New System.Data.Odbc.OdbcConnection
        Dim rdTablas As System.Data.Odbc.OdbcDataReader = Nothing
        Dim rdCampos As System.Data.Odbc.OdbcDataReader = Nothing
        Dim cCampos As String
        ' The current cMiBase is saved here and restored at the end, because the routine points it
        ' at BdDActual meanwhile.
        Dim mvBdDaRestaurar As String = mvBdD.cMiBase
        mvBdD.cMiBase = BdDActual
        ' Dropping the current database first makes the existence check below fail, so its
        ' structure is rebuilt from OtraBdD.
        If SobreescribirActual Then mvBdD.EjecutarSQL(mvBdD, "DROP DATABASE IF EXISTS " & CitarIdentificador(BdDActual), False)
        If mvBdD.AbrirConexion(cnAc, mvBdD, True) Then
            ' The structure copy runs only when BdDActual is absent, and an existing database
            ' keeps its own tables.
            If Not mvBdD.HayBaseDD(cnAc, BdDActual) Then
                mvBdD.EjecutarSQL(mvBdD, "CREATE DATABASE IF NOT EXISTS " & CitarIdentificador(BdDActual), False)

                mvBdD.CerrarBdD(cnAc)
                If mvBdD.AbrirBdD(cnAc, mvBdD, BdDActual, True) Then
                    If mvBdD.AbrirBdD(cnBR, mvBdD, OtraBdD, True) Then
                        mvBdD.EjecutarConsulta(rdTablas, cnBR, "SHOW TABLES")
                        Do While rdTablas.Read()
                            ' Column 1 of SHOW CREATE TABLE holds the CREATE statement, which is
                            ' run unchanged through mvBdD, whose cMiBase now names BdDActual.
                            mvBdD.EjecutarConsulta(rdCampos, cnBR, "SHOW CREATE TABLE " & CitarIdentificador(rdTablas(0).ToString))
                            mvBdD.EjecutarSQL(mvBdD, rdCampos(1).ToString, True)
                            rdCampos.Close()
                        Loop
                        rdTablas.Close()
                    End If
                End If
            End If
        End If
        ' Both connections are closed whichever opened, so the data phase starts from fresh
        ' connections.
        mvBdD.CerrarBdD(cnAc) : mvBdD.CerrarBdD(cnBR)

        If mvBdD.AbrirBdD(cnAc, mvBdD, BdDActual, True) Then
            If mvBdD.AbrirBdD(cnBR, mvBdD, OtraBdD, True) Then
                mvBdD.EjecutarConsulta(rdTablas, cnAc, "SHOW TABLES")
                ' Tables are taken from BdDActual, so tables that exist only in OtraBdD are not
                ' copied.
                Do While rdTablas.Read()
                    Dim cTabla As String = rdTablas(0)
                    If mvBdD.HayTabla(cnBR, cTabla) Then
                        Dim colCampos As New Collection
                        cCampos = Nothing
                        mvBdD.EjecutarConsulta(rdCampos, cnAc, "DESCRIBE " & CitarIdentificador(cTabla))
                        Do While rdCampos.Read()
                            colCampos.Add(rdCampos(0))
                        Loop
                        rdCampos.Close()
                        mvBdD.EjecutarConsulta(rdCampos, cnBR, "DESCRIBE " & CitarIdentificador(cTabla))
                        ' Columns keep OtraBdD's order but BdDActual's spelling, and they match
                        ' ignoring case. Current columns id, Nombre, alta and other columns ID,
                        ' nombre, baja give "`id`, `Nombre`, ".
                        Do While rdCampos.Read()
                            Dim i As Short
                            Dim cCampo As String = rdCampos(0)
                            For i = 1 To colCampos.Count()
                                If LCase(cCampo) = LCase(colCampos(i)) Then
                                    cCampos += CitarIdentificador(colCampos(i)) + ", "
                                    Exit For
                                End If
                            Next
                        Loop
                        rdCampos.Close()
                        ' With no common columns the table is neither truncated nor filled.
                        If cCampos <> Nothing Then
                            ' Drop the trailing ", ", e.g. "`id`, `nombre`, " becomes "`id`, `nombre`".
                            cCampos = Left(cCampos, Len(cCampos) - 2)
                            cCampos = "INSERT INTO " & CitarIdentificador(BdDActual) & "." & CitarIdentificador(cTabla) & " (" & cCampos & ") SELECT " & cCampos & " FROM " & CitarIdentificador(OtraBdD) & "." & CitarIdentificador(cTabla)
                            ' Truncating first leaves the table holding only the rows copied from
                            ' OtraBdD.
                            mvBdD.EjecutarSQL(mvBdD, "TRUNCATE TABLE " & CitarIdentificador(BdDActual) & "." & CitarIdentificador(cTabla), True)
                            mvBdD.EjecutarSQL(mvBdD, cCampos, True)
                        End If
                    End If
                Loop
                rdTablas.Close()
                ' OtraBdD is dropped only when both connections opened for the data phase.
                mvBdD.EjecutarSQL(mvBdD, "DROP DATABASE " & CitarIdentificador(OtraBdD), True)
            Else
                ActualizaRestauradas = 2    'no se pudo abrir la otra BdD
            End If
        Else
            ActualizaRestauradas = 1
        End If
        mvBdD.CerrarBdD(cnAc) : mvBdD.CerrarBdD(cnBR)
        mvBdD.cMiBase = mvBdDaRestaurar
    End Function
    Public Function Respaldar() As Byte
        Respaldar = LaAccion(True)
    End Function
    Public Function Restaurar() As Byte
        Restaurar = LaAccion(False)
    End Function

    Public Sub New()
        MyBase.New()
    End Sub
End Class
