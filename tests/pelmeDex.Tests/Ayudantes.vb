<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the MariaDB that setup.sh prepares, a fresh database with the schema, and
''' the answers to the windows that the library shows.
''' </summary>
Public Module Ayudantes
    Public Const Servidor As String = "localhost"
    Public Const Usuario As String = "pelmedex"
    Public Const Clave As String = "pelmedex"

    Public Function Conexion(Optional ByVal Base As String = "pelmedex") As BasesDD
        Dim deBdD As New BasesDD
        deBdD.cRuta = Servidor : deBdD.cPuerto = 3306
        deBdD.cUsuario = Usuario : deBdD.cPassword = Clave
        deBdD.cMiBase = Base
        Return deBdD
    End Function

    ''' <summary>Drops and creates the database with the schema, and returns a BasesDD on it.</summary>
    Public Function BaseNueva(ByVal Base As String) As BasesDD
        Dim deBdD As BasesDD = Conexion(Base)
        Using cnn As New Odbc.OdbcConnection("Dsn=myodbc3-test;SERVER=" & Servidor & ";UID=" & Usuario & ";PWD=" & Clave)
            cnn.Open()
            Dim Sentencias As New List(Of String) From {"DROP DATABASE IF EXISTS " & Base, "CREATE DATABASE " & Base, "USE " & Base}
            Sentencias.AddRange(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "esquema.sql")).Split(";"c))
            For Each Sentencia As String In Sentencias
                If Sentencia.Replace("-", "").Trim.Length > 0 AndAlso Sentencia.Contains(" ") Then
                    Call New Odbc.OdbcCommand(Sentencia, cnn).ExecuteNonQuery()
                End If
            Next
        End Using
        Return deBdD
    End Function

    Public Function Escalar(ByVal deBdD As BasesDD, ByVal Consulta As String) As Object
        Dim cnn As New Odbc.OdbcConnection
        Assert.True(deBdD.AbrirBdD(cnn, deBdD, Nothing, False))
        Escalar = New Odbc.OdbcCommand(Consulta, cnn).ExecuteScalar()
        cnn.Close()
    End Function

    Public Function Fila(ByVal deBdD As BasesDD, ByVal Consulta As String) As DataRow
        Dim Tabla As New DataTable, cnn As New Odbc.OdbcConnection
        Assert.True(deBdD.AbrirBdD(cnn, deBdD, Nothing, False))
        Call New Odbc.OdbcDataAdapter(Consulta, cnn).Fill(Tabla)
        cnn.Close()
        Return Tabla.Rows(0)
    End Function

    Public Function ArchivoTemporal(ByVal Extension As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "pelmedex-" & Guid.NewGuid.ToString("N") & Extension)
    End Function

    Public Function Control(Of T As Control)(ByVal Contenedor As Control, ByVal Nombre As String) As T
        Return Contenedor.Controls.Find(Nombre, True)(0)
    End Function

    ''' <summary>Fills frmDatosDeConexion with this machine's server and the given password and database.</summary>
    Public Sub Llenar(ByVal Dialogo As Form, ByVal Contraseña As String, ByVal Base As String)
        Control(Of TextBox)(Dialogo, "txtServidor").Text = Servidor
        Control(Of TextBox)(Dialogo, "txtUsuario").Text = Usuario
        Control(Of TextBox)(Dialogo, "txtPassword").Text = Contraseña
        Control(Of TextBox)(Dialogo, "txtPuerto").Text = "3306"
        Control(Of TextBox)(Dialogo, "txtBaseDD").Text = Base
    End Sub

    ''' <summary>Logs in on frmLoginFlat with the given user and password.</summary>
    Public Sub Escribir(ByVal Login As Form, ByVal Nombre As String, ByVal Contraseña As String)
        Control(Of TextBox)(Login, "UsernameTextBox").Text = Nombre
        Control(Of TextBox)(Login, "PasswordTextBox").Text = Contraseña
        Pulsar(Login, "btnAceptar")
    End Sub

    Public Sub Pulsar(ByVal Contenedor As Control, ByVal Boton As String)
        Control(Of Button)(Contenedor, Boton).PerformClick()
    End Sub
End Module

''' <summary>
''' Answers, one after another, the windows that the code under test opens: each step waits for a
''' visible form whose type name is the one given, then acts on it. Captions of the message boxes
''' met are kept in Titulos.
''' </summary>
Public Class Ventanas
    Private Shared Pasos As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private Shared WithEvents Reloj As Timer
    Public Shared Titulos As New List(Of String)

    Public Shared Sub Responder(ByVal Tipo As String, ByVal Accion As Action(Of Form))
        If Pasos.Count = 0 Then Titulos.Clear()
        Pasos.Enqueue(New KeyValuePair(Of String, Action(Of Form))(Tipo, Accion))
        If Reloj Is Nothing Then Reloj = New Timer With {.Interval = 150}
        ' Restarted so that it ticks on this test's thread
        Reloj.Stop()
        Reloj.Start()
    End Sub

    ''' <summary>Closes the next message box.</summary>
    Public Shared Sub CerrarMensaje()
        Responder("MessageBoxForm", Sub(f) f.Close())
    End Sub

    Private Shared Fallo As Exception

    ''' <summary>Fails when a step failed or was never reached.</summary>
    Public Shared Sub Verificar()
        Dim Faltan As Integer = Pasos.Count, Error_ As Exception = Fallo
        Pasos.Clear()
        Fallo = Nothing
        If Error_ IsNot Nothing Then Throw New Exception("Step failed", Error_)
        Assert.Equal(0, Faltan)
    End Sub

    ''' <summary>A step that fails disposes its window, so that the code under test goes on.</summary>
    Private Shared Sub Paso(ByVal Forma As Form, ByVal Accion As Action(Of Form))
        Try
            Accion(Forma)
        Catch ex As Exception
            Fallo = ex
            Pasos.Clear()
            Forma.Dispose()
        End Try
    End Sub

    Private Shared Sub Reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Reloj.Tick
        If Pasos.Count = 0 Then Reloj.Stop() : Return
        For Each Forma As Form In Application.OpenForms
            If Forma.Visible AndAlso Forma.Modal AndAlso Forma.GetType.Name = Pasos.Peek.Key Then
                If Forma.GetType.Name = "MessageBoxForm" Then Titulos.Add(Forma.Text)
                ' Run after this tick returns: a modal window opened from inside a tick would get no ticks.
                Forma.BeginInvoke(New Action(Of Form, Action(Of Form))(AddressOf Paso), Forma, Pasos.Dequeue().Value)
                Return
            End If
        Next
    End Sub
End Class
