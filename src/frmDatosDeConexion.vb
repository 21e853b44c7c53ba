' Dialog for editing, testing and saving server connection settings, working on the shared BasesDD
' object in deBdD, which must be set before the form loads. Load copies deBdD's values into the
' text boxes and into their Tags; PasarAqui copies the trimmed text back. Both buttons first pass
' the Continuar checks. Button1 encrypts each value into the "Conexión" section of the stElIni
' file, stores the settings under an ODBC registry key and closes. Button2 opens the server and
' makes sure the named database exists.
Imports System.Data.Odbc
Public Class frmDatosDeConexion
    ''' <summary>
    ''' when True, btnFin is shown, and saving always just closes the form without asking for a
    ''' restart.
    ''' </summary>
    Public blEntrando As Boolean
    ''' <summary>
    ''' set to False by btnFin and by a save that changes the server; otherwise stays True.
    ''' </summary>
    Public blContinuar As Boolean = True
    Public deBdD As BasesDD
    Public stElIni As String


    Private Sub frmDatosDeConexion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'dar al formulario un borde de 1 pixel
        Dim lblAux As Label
        ' label inset 1 px on each side and sized to the form; it is added after the designer
        ' controls, so it lies behind them and only its border shows.
        lblAux = New Label
        lblAux.Top = 1
        lblAux.Left = 1
        lblAux.Width = Me.Width - 2
        lblAux.Height = Me.Height - 2
        lblAux.BackColor = Me.BackColor
        lblAux.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(lblAux)

        'cargar con datos por defecto
        txtServidor.Tag = deBdD.cRuta
        txtUsuario.Tag = deBdD.cUsuario
        txtPassword.Tag = deBdD.cPassword
        txtPuerto.Tag = deBdD.cPuerto
        txtBaseDD.Tag = deBdD.cMiBase
        txtServidor.Text = deBdD.cRuta
        txtUsuario.Text = deBdD.cUsuario
        txtPassword.Text = deBdD.cPassword
        txtPuerto.Text = deBdD.cPuerto
        txtBaseDD.Text = deBdD.cMiBase

        btnFin.Visible = blEntrando
    End Sub
    Private Sub jlEnter(ByVal e As KeyPressEventArgs, Optional ByVal stPlantilla As String = "")
        Dim objT As New Controles
        objT.jlEnter(e, stPlantilla)
    End Sub

    ''' <summary>
    ''' copies the trimmed box values into deBdD; Button1 and Button2 call it before using deBdD.
    ''' </summary>
    Private Sub PasarAqui()
        deBdD.cRuta = txtServidor.Text.Trim
        deBdD.cUsuario = txtUsuario.Text.Trim
        deBdD.cPassword = txtPassword.Text.Trim
        deBdD.cPuerto = txtPuerto.Text.Trim
        deBdD.cMiBase = txtBaseDD.Text.Trim
    End Sub

    Private Sub Teclas(ByVal KeyCode As Integer)
        Dim objT As New Controles
        objT.Teclas(KeyCode)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Continuar() = False Then
            Exit Sub
        End If
        'grabar
        Dim objIni As DeINIs
        objIni = New DeINIs

        Dim stCabe As String
        stCabe = "Conexión"

        Dim oCifrador As Criptografia
        oCifrador = New Criptografia
        
        PasarAqui()

        ' each value is encrypted before it is written; an empty password is written as the text
        ' "DATO VACIO" so the key is never stored blank.
        objIni.EscribeIni(stCabe, "Ruta", oCifrador.Encripta(deBdD.cRuta), stElIni)
        objIni.EscribeIni(stCabe, "Usuario", oCifrador.Encripta(deBdD.cUsuario), stElIni)
        objIni.EscribeIni(stCabe, "Contraseña", oCifrador.Encripta(IIf(deBdD.cPassword.Trim = Nothing, "DATO VACIO", deBdD.cPassword)), stElIni)
        objIni.EscribeIni(stCabe, "Puerto", oCifrador.Encripta(deBdD.cPuerto.ToString), stElIni)
        objIni.EscribeIni(stCabe, "Base de datos a usar", oCifrador.Encripta(deBdD.cMiBase), stElIni)

        Dim obConexion As Conexion
        obConexion = New Conexion
        ' the same registry key that Button2 writes to.
        obConexion.GuardaEnODBCs(deBdD, "Software\ODBC\ODBC.INI\myodbc3-test")

        If blEntrando Then
            Me.Close()
        ElseIf txtServidor.Tag = deBdD.cRuta Then
            Me.Close()
        Else
            MsgBox("Es necesario reiniciar este programa para que los cambios surtan efecto", MsgBoxStyle.Information, "El programa se cerrará")
            blContinuar = False
            Me.Close()
        End If

        oCifrador = Nothing
    End Sub
    
    Private Sub txtServidor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtServidor.KeyDown
        Teclas(e.KeyCode)
    End Sub
    Private Sub txtServidor_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtServidor.KeyPress
        jlEnter(e)
    End Sub
    
    Private Sub txtUsuario_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUsuario.KeyDown
        Teclas(e.KeyCode)
    End Sub
    Private Sub txtUsuario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUsuario.KeyPress
        jlEnter(e)
    End Sub

    Private Sub txtPassword_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown
        Teclas(e.KeyCode)
    End Sub
    Private Sub txtPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPassword.KeyPress
        jlEnter(e)
    End Sub

    Private Sub txtPuerto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPuerto.KeyDown
        Teclas(e.KeyCode)
    End Sub
    Private Sub txtPuerto_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPuerto.KeyPress
        ' the port box gets template "9" and the database box "¡", both handled by
        ' Controles.jlEnter.
        jlEnter(e, "9")
    End Sub

    Private Sub frmDatosDeConexion_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        txtServidor.Focus()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Continuar() = False Then
            Exit Sub
        End If

        Dim obConx As OdbcConnection
        obConx = New OdbcConnection

        Dim obConexion As Conexion
        obConexion = New Conexion

        PasarAqui()
        ' the database is cleared before saving to ODBC so the server connection is made without
        ' one; the second PasarAqui restores cMiBase from the box.
        deBdD.cMiBase = ""
        obConexion.GuardaEnODBCs(deBdD, "Software\ODBC\ODBC.INI\myodbc3-test")
        PasarAqui()

        Dim bRdo As Boolean
        If deBdD.AbrirConexion(obConx, deBdD, False) Then
            ' at most two passes: if the first pass creates the database, the second finds it and
            ' opens it; if it still is not there on the second pass, bRdo stays False and no
            ' message is repeated.
            For i As Integer = 1 To 2
                'probar a crear BdD si no pudo abrir
                If deBdD.HayBaseDD(obConx, deBdD.cMiBase) Then
                    bRdo = deBdD.AbrirBdD(obConx, deBdD, deBdD.cMiBase, False)
                    Exit For
                Else
                    'intenta crearla si no existe
                    If deBdD.EjecutarSQL(deBdD, "CREATE DATABASE IF NOT EXISTS `" & deBdD.cMiBase.Replace("`", "``") & "`", False) = False Then
                        'solo da fallo cuando no tiene permiso para crear una prebase (se queda en test)
                        If i < 2 Then
                            MsgBox("No se puede crear la base de datos " & deBdD.cMiBase & "; la causa puede ser por falta de permisos del usuario." & vbCrLf & _
                                   "Intente crearla por otros medios.", MsgBoxStyle.Critical, "Alerta")
                        End If
                    End If
                End If
            Next i
        Else
            bRdo = False
        End If
        ' the connection is closed whether or not the test succeeded.
        deBdD.CerrarBdD(obConx)

        If bRdo Then
            MsgBox("Conexión correcta al servidor indicado", MsgBoxStyle.Information, "Atención")
        Else
            MsgBox("No es posible conectar al servidor", MsgBoxStyle.Exclamation, "Error")
        End If

    End Sub


    Private Sub btnFin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFin.Click
        blContinuar = False
        Close()
    End Sub
    Private Sub txtBaseDD_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBaseDD.KeyDown
        Teclas(e.KeyCode)
    End Sub
    Private Sub txtBaseDD_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBaseDD.KeyPress
        jlEnter(e, "¡")
    End Sub
   
    ''' <summary>
    ''' checks run in order server, user, database, port, and focus goes to the first box that
    ''' fails; the password may be empty.
    ''' </summary>
    Private Function Continuar() As Boolean
        Continuar = True

        If txtServidor.Text.Trim = Nothing Then
            Beep()
            txtServidor.Focus()
            Continuar = False
        ElseIf txtUsuario.Text.Trim = Nothing Then
            Beep()
            txtUsuario.Focus()
            Continuar = False
        ElseIf txtBaseDD.Text.Trim = Nothing Then
            Beep()
            txtBaseDD.Focus()
            Continuar = False
        ElseIf CLng(Val(txtPuerto.Text)) = 0 Then
            Beep()
            txtPuerto.Focus()
            Continuar = False
        End If
    End Function

End Class
