Imports System.Data.Odbc

Partial Public Class frmRestauracion

    ''' <summary>
    ''' Set by Load and cleared by the first Activated, so the restore runs once even though
    ''' Activated fires each time the form regains focus.
    ''' </summary>
    Private blEntrando As Boolean
    Private blInterrumpido As Boolean
    Private cnnBdD As OdbcConnection
    Private inRegActG As Integer
    Private inRegsTot As Integer
    Private shHandMain As Short
    Private shTablas As Short
    Private shArchivos As Short
    Private shHandResp As Short
    Private shTablaActual As Short
    Private stSello As String
    Private stArchivoResp As String
    Const CONSTRREFRESHREGS As Short = 1000
    ''' <summary>
    ''' Outcome read by the caller: 1 until the restore starts, 0 once it starts, 2 when the server
    ''' connection fails, 3 when the restore program fails or raises an error.
    ''' </summary>
    Public byRetorno As Byte = 1
    Public mvBdD As New BasesDD
    Public mvNombreArch As String
    Public mvExeDump As String
    Public mvBdDaRestaurar As String
    Public mvError As String
    Public mvRutaApp As String

    ''' <summary>
    ''' Runs the restore program hidden, feeds the backup file to its standard input and shows its
    ''' output, start and end times in lblMonitor; a nonzero exit code or any exception sets
    ''' byRetorno to 3 and fills mvError.
    ''' </summary>
    Private Sub Ejecutar(ByVal comando As String, ByVal argumento As String)


        Dim outputST As System.IO.StreamWriter
        Dim pro As New Process
        Dim resultado As String
        Me.Cursor = Cursors.WaitCursor

        lblMonitor.Text = "Efectuando restauración... " + vbCrLf
        Me.Refresh()

        pro.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        pro.StartInfo.CreateNoWindow = True
        pro.StartInfo.RedirectStandardOutput = True
        pro.StartInfo.RedirectStandardInput = True
        pro.StartInfo.UseShellExecute = False
        ' The other program gets the folder with this system's separator, as MONO_IOMAP does not reach it.
        pro.StartInfo.WorkingDirectory = Replace(mvRutaApp, "\", IO.Path.DirectorySeparatorChar)
        pro.StartInfo.FileName = RutaEjecutable(comando)
        pro.StartInfo.Arguments = argumento

        Try
            lblMonitor.Text += "Restaurando " + mvBdDaRestaurar + vbCrLf
            lblMonitor.Text += "Archivo de respaldo " + mvNombreArch + vbCrLf
            lblMonitor.Text += "Iniciado a las " + Format(Now, "long time") + vbCrLf

            Application.DoEvents()
            ' A relative backup name is taken relative to mvRutaApp, as SePuedeRestaurar does.
            Dim archivoResp As String = mvNombreArch
            If Not String.IsNullOrEmpty(mvRutaApp) AndAlso Not System.IO.Path.IsPathRooted(archivoResp) Then
                archivoResp = System.IO.Path.Combine(mvRutaApp, archivoResp)
            End If
            pro.Start()
            ' Output is read asynchronously before any input is written; reading it only
            ' afterwards could block both processes once the output pipe fills.
            Dim lectura As System.Threading.Tasks.Task(Of String) = pro.StandardOutput.ReadToEndAsync()
            outputST = pro.StandardInput
            ' The file bytes go straight to the underlying stream, untouched by the writer's
            ' encoding; closing the writer then gives the program the end of input it needs before
            ' it exits.
            Using entrada As System.IO.FileStream = System.IO.File.OpenRead(archivoResp)
                entrada.CopyTo(outputST.BaseStream)
            End Using
            outputST.Close()
            ' Result waits until the program closes its output.
            resultado = lectura.Result

            pro.WaitForExit()
            lblMonitor.Text += resultado + vbCrLf
            lblMonitor.Text += "Id del proceso " + pro.Id.ToString + vbCrLf
            lblMonitor.Text += "Finalizado a las " + pro.ExitTime.ToLongTimeString
            ' mysql ends with an error code when it cannot connect or read the dump; with --force a
            ' failed statement alone still ends with 0.
            If pro.ExitCode <> 0 Then
                mvError = "Error:" + vbCrLf + comando + " terminó con el código " + pro.ExitCode.ToString
                lblMonitor.Text += vbCrLf + mvError
                byRetorno = 3
            End If
            pro.Close()

        Catch ex As Exception
            lblMonitor.Text = "Error:" + vbCrLf + ex.Message
            mvError = lblMonitor.Text
            byRetorno = 3
            ' The program may be running already: closing its input lets it end, and Close releases it.
            If outputST IsNot Nothing Then outputST.Close()
            pro.Close()

        End Try
        Application.DoEvents()
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Strips spaces and double quotes, then, for a relative name with mvRutaApp set, tries the
    ''' name and the name plus .exe inside mvRutaApp; mysql is looked for as mysql, then mysql.exe,
    ''' in that folder. When neither exists, or the name is rooted, it is returned as trimmed and
    ''' started by that name.
    ''' </summary>
    Private Function RutaEjecutable(ByVal comando As String) As String
        Dim archivo As String = If(comando, "").Trim().Trim(Chr(34))
        If Not String.IsNullOrEmpty(mvRutaApp) AndAlso Not System.IO.Path.IsPathRooted(archivo) Then
            For Each candidato As String In {archivo, archivo + ".exe"}
                Dim ruta As String = System.IO.Path.Combine(mvRutaApp, candidato)
                If System.IO.File.Exists(ruta) Then Return ruta
            Next
        End If
        Return archivo
    End Function

    ''' <summary>
    ''' The backup opens and the restore program starts: only then may the database be dropped.
    ''' </summary>
    Private Function SePuedeRestaurar() As Boolean
        ' Any exception, from a backup that cannot be opened or a program that cannot start,
        ' returns False; Path.Combine keeps a rooted backup name as is, and the --version output
        ' is read to the end before waiting so the check cannot block.
        Try
            System.IO.File.OpenRead(System.IO.Path.Combine(If(mvRutaApp, ""), mvNombreArch)).Close()
            Using prueba As Process = Process.Start(New ProcessStartInfo(RutaEjecutable(mvExeDump), "--version") With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardOutput = True})
                prueba.StandardOutput.ReadToEnd()
                prueba.WaitForExit()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Wraps valor in double quotes for Windows-style argument parsing: backslashes stay literal
    ''' unless they precede a quote, where each is doubled and one more escapes the quote, and
    ''' trailing ones are doubled before the closing quote. Example: a\"b becomes "a\\\"b" and
    ''' C:\dir\ becomes "C:\dir\\"; Nothing becomes an empty quoted argument.
    ''' </summary>
    Private Shared Function ArgumentoCmd(ByVal valor As String) As String
        Dim sb As New System.Text.StringBuilder(Chr(34))
        Dim barras As Integer = 0
        For Each c As Char In If(valor, "")
            If c = "\"c Then
                barras += 1
            ElseIf c = Chr(34) Then
                sb.Append("\"c, barras * 2 + 1)
                sb.Append(c)
                barras = 0
            Else
                sb.Append("\"c, barras)
                sb.Append(c)
                barras = 0
            End If
        Next
        sb.Append("\"c, barras * 2)
        sb.Append(Chr(34))
        Return sb.ToString
    End Function

    Private Sub frmRestauracion_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Cleared first so later activations do nothing.
        If blEntrando Then
            blEntrando = False
            If mvBdD.AbrirConexion(cnnBdD, mvBdD, True) Then
                ' When the restore cannot run, the database stays as it is and Ejecutar reports the failure.
                If SePuedeRestaurar() Then mvBdD.EjecutarSQL(mvBdD, "DROP DATABASE IF EXISTS `" + Replace(mvBdDaRestaurar, "`", "``") + "`", False)
                ' Backticks in the name are doubled so it stays one quoted identifier; the
                ' database is created in either case, so a dropped one exists again before the
                ' restore and an undropped one is left as it was.
                mvBdD.EjecutarSQL(mvBdD, "CREATE DATABASE IF NOT EXISTS `" + Replace(mvBdDaRestaurar, "`", "``") + "`", False)
                ' Options are built as one argument string, each value quoted by ArgumentoCmd.
                Dim comando As String = "--force"

                comando += " --host=" + ArgumentoCmd(mvBdD.cRuta)
                comando += " --user=" + ArgumentoCmd(mvBdD.cUsuario)
                ' In Visual Basic a string compared with Nothing also matches an empty string, so
                ' an empty password is left out as well as a missing one.
                If mvBdD.cPassword <> Nothing Then
                    comando += " --password=" + ArgumentoCmd(mvBdD.cPassword)
                End If
                comando += " --database=" + ArgumentoCmd(mvBdDaRestaurar)

                ' Set before Ejecutar, which can change it to 3.
                byRetorno = 0
                PonerAviso("Restaurando " + mvBdDaRestaurar)
                Ejecutar(mvExeDump, comando)
            Else
                byRetorno = 2
            End If
            ' Runs whether or not the connection opened; the result is then shown for 2100 ms
            ' before the form closes.
            mvBdD.CerrarBdD(cnnBdD)
            PonerAviso("Resultado" + Str(byRetorno))
            Call New Utilerias().Sleep(2100)
            Me.Close()

        End If
    End Sub

    Private Sub frmRestauracion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Arms the one-time restore in Activated.
        blEntrando = True
        blInterrumpido = False
        lblBaseDD.Text = mvBdDaRestaurar
        lblRuta.Text = mvNombreArch

        lblRuta.Focus()
        PonerAviso("Preparando entorno para restauración...")

    End Sub

    ''' <summary>
    ''' DoEvents lets the label repaint while the form's thread is busy with the restore.
    ''' </summary>
    Private Sub PonerAviso(ByVal elAviso As String)
        lblAviso.Text = elAviso
        Application.DoEvents()

    End Sub

    Private Sub btnMinimizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMinimizar.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub
End Class
