''' <summary>
''' Un programa de ejemplo que usa pelmeDex como lo hace un programa de su tipo: conecta al arrancar
''' (el diálogo pide los datos la primera vez), crea el usuario SUPERVISOR si no hay usuarios, pide
''' el usuario, registra su entrada, lo saluda y registra su salida.
''' </summary>
Public Module Programa
    Public Class UsuarioActual
        Public Property Usuario As String
        Public Property Nombre As String
        Public Property Password As String
        Public Property Modulos As String
        Public Property IdUsuario As Integer
        Public Property ColorFondo As Integer
        Public Property FondoControles As Integer
        Public Property FormatoNormal As Boolean
        Public Property MasDatos As String
    End Class

    Public Sub Main(ByVal Argumentos() As String)
        Dim Ini As String = If(Argumentos.Length > 0, Argumentos(0), "ejemplo.ini")
        Dim deBdD As New BasesDD With {.cMiBase = "pelmedex_ejemplo"}
        Dim Conex As New Conexion With {.NombrePrograma = "Ejemplo de pelmeDex"}
        If Not Conex.Conectar(deBdD, Ini) Then Return

        'Verifica las tablas: crea las que falten
        For Each Sentencia As String In IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "esquema.sql")).Split(";"c)
            If Sentencia.Contains("CREATE") Then deBdD.EjecutarSQL(deBdD, Sentencia)
        Next

        Dim AU As New AuxiliarUsuarios, Usuario As New UsuarioActual
        AU.SiCreaUsuarioDefault(deBdD)
        If Not Conex.PedirUsuario(deBdD, AU, Usuario) Then Return

        Dim cnn As New System.Data.Odbc.OdbcConnection
        Dim Id As Short = Conex.RegistraIngreso(deBdD, cnn, Usuario.Usuario, "dd/MM/yyyy")
        Dim Saludo As New MsgBoxJL With {.Titulo = "Ejemplo de pelmeDex", .Mensaje = "Bienvenido, " & Usuario.Nombre}
        Saludo.Mostrar()
        Conex.RegistraSalida(deBdD, cnn, Id, "dd/MM/yyyy")
    End Sub
End Module
