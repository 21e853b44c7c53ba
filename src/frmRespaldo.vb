Public Class frmRespaldo
    '= = = = = Respaldo de datos llamando a programa externo
    Dim blEntrando As Boolean
    Dim blInterrumpido As Boolean
    Dim cnnBdD As Odbc.OdbcConnection
    Dim inRegActG As Integer
    Dim inRegsTot As Integer
    Dim shHandMain As Short
    Dim shTablas As Short
    Dim shArchivos As Short
    Dim shHandResp As Short
    Dim shTablaActual As Short
    Dim stSello As String
    Dim stArchivoResp As String
    Const CONSTRREFRESHREGS As Short = 1000
    Public byRetorno As Byte = 1  ' EXITOSO

    Public mvBdD As New BasesDD   'Base de datos que será respaldada
    Public mvNombreArch As String 'Nombre del archivo destino (con fecha típicamente)
    Public mvTipoArch As String   'Tipo de archivo destino
    Public mvRutaResp As String   'Ruta destino del respaldo (en el servidor o en la PC del usuario)
    Public mvExeDump As String    'Path del ejecutable
    Public mvArespaldar As String 'Nombre de la BdD a respaldar
    Public mvError As String      'Descripción del error detectado

    Private Sub Ejecutar(ByVal comando As String, ByVal argumento As String)
        Me.Cursor = Cursors.WaitCursor
        Dim result As String

        lblMonitor.Text = "Efectuando respaldo... " & vbCrLf
        Me.Refresh()

        Dim oProceso As New System.Diagnostics.Process
        oProceso.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        oProceso.StartInfo.CreateNoWindow = True
        oProceso.StartInfo.RedirectStandardOutput = True
        oProceso.StartInfo.RedirectStandardInput = True
        oProceso.StartInfo.UseShellExecute = False
        oProceso.StartInfo.FileName = comando
        oProceso.StartInfo.Arguments = argumento

        Try
            'Ejecutamos el proceso  
            lblMonitor.Text &= "Respaldando " & mvArespaldar & vbCrLf
            lblMonitor.Text &= "Archivo de respaldo " & mvRutaResp & mvNombreArch & mvTipoArch & vbCrLf
            lblMonitor.Text &= "Iniciado a las " & Format(Now, "long time") & vbCrLf
            Application.DoEvents()

            oProceso.Start()
            ' Reading all output before WaitForExit keeps the child from blocking on a full output
            ' pipe.
            result = oProceso.StandardOutput.ReadToEnd
            oProceso.WaitForExit()
            lblMonitor.Text &= result & vbCrLf
            lblMonitor.Text &= "Id del proceso " & oProceso.Id.ToString & vbCrLf
            ' Id, ExitTime and ExitCode have to be read before Close.
            lblMonitor.Text &= "Finalizado a las " & oProceso.ExitTime.ToLongTimeString
            ' A program that ends with an error code made no backup.
            If oProceso.ExitCode <> 0 Then
                mvError = "Error:" & vbCrLf & comando & " terminó con el código " & oProceso.ExitCode
                lblMonitor.Text &= vbCrLf & mvError
                byRetorno = 3
            End If
            oProceso.Close()
        Catch ex As Exception
            lblMonitor.Text = "Error:" & vbCrLf & ex.Message
            mvError = lblMonitor.Text
            byRetorno = 3       ''FALLA (no se pudo correr el programa externo)
        End Try
        Application.DoEvents()
        Me.Cursor = Cursors.Default
    End Sub

    'Encierra un valor entre comillas para pasarlo como un solo argumento
    Private Function ArgumentoCitado(ByVal valor As String) As String
        If valor Is Nothing Then valor = ""
        Dim sb As New System.Text.StringBuilder(Chr(34))
        Dim barras As Integer = 0
        For Each c As Char In valor
            If c = "\"c Then
                barras += 1
                Continue For
            End If
            If c = ChrW(34) Then
                ' A quote preceded by n backslashes becomes 2n+1 backslashes plus the quote, so
                ' the next program reads them as literal. Example: a\"b is sent as "a\\\"b".
                sb.Append("\"c, barras * 2 + 1)
            ElseIf barras > 0 Then
                ' Backslashes not followed by a quote stay as they are, e.g. C:\dir is sent as
                ' "C:\dir".
                sb.Append("\"c, barras)
            End If
            sb.Append(c)
            barras = 0
        Next
        ' Trailing backslashes are doubled so the closing quote is not escaped: C:\dir\ becomes
        ' "C:\dir\\".
        If barras > 0 Then sb.Append("\"c, barras * 2)
        sb.Append(ChrW(34))
        Return sb.ToString
    End Function

    Private Sub frmRespaldo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activated fires on every activation; the flag makes the backup run only once.
        If blEntrando Then
            Me.Cursor = Cursors.WaitCursor
            ' The flag is cleared before the work because the DoEvents calls below can raise
            ' Activated again.
            blEntrando = False
            If mvBdD.AbrirBdD(cnnBdD, mvBdD, mvArespaldar, True) Then
                'El archivo a respaldar sólo puede existir UNO, asegurar que se
                'borre (por si es muy grande y continuó la generación de varios)
                Dim nomArch As String = Dir(mvRutaResp & mvNombreArch & ".*")
                ' Dir returns an empty string when nothing is left, which compares equal to
                ' Nothing; Dir() with no arguments continues the same search.
                Do Until nomArch = Nothing
                    Kill(mvRutaResp & nomArch)
                    nomArch = Dir()
                Loop
                'Ahora sí ejecutar el programa de respaldo
                Dim elstring As String = "--verbose --force --hex-blob" 'UNA CADENA PARA EL RESPALDO
                elstring &= " --host=" & ArgumentoCitado(mvBdD.cRuta)
                elstring &= " --user=" & ArgumentoCitado(mvBdD.cUsuario)
                ' An empty password leaves out the --password option.
                If mvBdD.cPassword <> Nothing Then elstring &= " --password=" & ArgumentoCitado(mvBdD.cPassword)
                ' The other program gets the path with this system's separator: MONO_IOMAP maps "\" only in this program's own file calls.
                elstring &= Space(1) & ArgumentoCitado(mvArespaldar) & " -r " & Chr(34) & Replace(mvRutaResp & mvNombreArch & mvTipoArch, "\", IO.Path.DirectorySeparatorChar) & Chr(34)
                ' Stays 0 unless Ejecutar cannot run the program, or the program ends with an error code, and sets 3.
                byRetorno = 0  'Sin error, espera respuesta REAL del proceso ejecutado
                PonerAviso("Respaldando " & mvArespaldar)
                Ejecutar(mvExeDump, elstring)
            Else 'No pudo abrir la BdD
                byRetorno = 2  'Error BdD
            End If
            mvBdD.CerrarBdD(cnnBdD)
            ' Str puts a leading space before non-negative numbers, e.g. "Resultado 0".
            PonerAviso("Resultado" & Str(byRetorno))
            Application.DoEvents()
            Me.Cursor = Cursors.Default
            Dim miU As New Utilerias
            ' This pause blocks the form's thread for 2.1 seconds.
            miU.Sleep(2100)    'Tiempo para leer los resultados
            Me.Close()
        End If
    End Sub

    Private Sub frmRespaldo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        blEntrando = True  'Forzar a que se dispare el evento Activated
        blInterrumpido = False
        lblBaseDD.Text = mvArespaldar
        lblRuta.Text = mvRutaResp
        lblRuta.Focus()
        PonerAviso("Preparando entorno para respaldo...")
    End Sub

    Private Sub PonerAviso(ByVal elAviso As String)
        lblAviso.Text = elAviso
        Application.DoEvents()
    End Sub

    Private Sub btnMinimizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMinimizar.Click
        Me.WindowState = FormWindowState.Minimized 'Puesto así funciona
    End Sub
End Class
