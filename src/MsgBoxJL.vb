''' <summary>
''' Builds a borderless modal message window entirely in code and shows it. Callers set text,
''' colors, icon and countdown through write-only properties, add buttons with AgregarBoton, then
''' call Mostrar. Mostrar lays the buttons out right to left, sizes the window with AjustaTamaño and
''' blocks in ShowDialog. Every button click, whether by mouse, Enter, Esc or the countdown, goes
''' through EventoClick, which is the only code that lets the window close. It records the button's
''' caption and 1-based number, and Mostrar returns the caption; NumeroBoton and NoVolverAmostrar
''' can be read afterwards.
''' </summary>
Public Class MsgBoxJL
    ''' <summary>
    ''' Given the window in New; the three MouseMove handlers pass their events to it.
    ''' </summary>
    Private deForm As New deFormularios
    ''' <summary>
    ''' Buttons in the order added; a button's position here plus one is the number used by its Tag
    ''' and by BotonDefault, BotonCancel, BotonConFoco and NumeroBoton.
    ''' </summary>
    Private alstBotones As New ArrayList
    Private mvRetorno As String
    ''' <summary>
    ''' Gate for WinMsg_Closing: while False, every close request is cancelled. Mostrar clears it
    ''' just before ShowDialog and EventoClick sets it again.
    ''' </summary>
    Private blPorBoton As Boolean
    ''' <summary>
    ''' EventoTick lowers this to -1, so a later Mostrar runs no countdown unless Segundos is set
    ''' again.
    ''' </summary>
    Private mvSegundos As Short = 0
    Private mvBotonDefault As Byte
    Private mvBotonCancel As Byte
    Private mvBotonConFoco As Byte
    Private WithEvents WinMsg As Form
    Private WithEvents LblHeader As Label
    Private WithEvents LblMensaje As Label
    Private WithEvents chkNoVolverAmostrar As CheckBox
    Private WithEvents ElTimer As Timer
    Private lblSegundos As Label
    ''' <summary>
    ''' When True, WinMsg_Paint draws the gradient; ColorFondo turns it off and either
    ''' FondoDegradado property turns it back on.
    ''' </summary>
    Private blConGradiente As Boolean = True
    Private PicIcon As PictureBox
    Private WinIcon As MessageBoxIcon = MessageBoxIcon.None
    ''' <summary>
    ''' Stays 0 until a button is clicked during the current Mostrar.
    ''' </summary>
    Private mvBotonClickeado As Byte
    Private mvDegradadoInicial As Color = Color.FromArgb(166, 197, 227)
    Private mvDegradadoFinal As Color = Color.FromArgb(245, 251, 251)
    ''' <summary>
    ''' When True, Mostrar adds the check box, and after the dialog this flag is overwritten with
    ''' the box's state.
    ''' </summary>
    Private mvNoVolverAmostrar As Boolean = False

    ''' <summary>
    ''' Runs after the buttons are placed and the message is final. The new height keeps the gap
    ''' from the first button's top to the bottom edge and adds the text height. The width is the
    ''' larger of the text width and the width the buttons need. The buttons are anchored
    ''' bottom-right and the countdown label bottom-left, so they follow the new size.
    ''' </summary>
    Private Sub AjustaTamaño()

        Dim BotonTop As Short
        Dim MinimoAncho As Short
        Dim MostrarAncho As Short
        Dim MostrarAlto As Short
        Dim TamañoCadenaDevuelto As New Size
        ' Buttons sit 15 px above the bottom, so this is the button height plus 15, e.g. 45 for 30
        ' px buttons.
        BotonTop = WinMsg.Height - alstBotones.Item(0).top
        MinimoAncho = 30
        Dim X As Byte
        Dim Command1 As Button

        ' Button widths plus 12 px gaps plus a 30 px margin: buttons 74 and 90 wide give 30 + 74 +
        ' 12 + 90 = 206.
        For X = 0 To alstBotones.Count - 1
            Command1 = alstBotones.Item(X)
            MinimoAncho = MinimoAncho + Command1.Width
            If X < alstBotones.Count - 1 Then
                MinimoAncho = MinimoAncho + 12
            End If
        Next

        ' Adds room for the countdown label, so 206 becomes 260.
        If mvSegundos > 0 Then MinimoAncho = MinimoAncho + 54

        TamañoCadenaDevuelto = TamañoCadena(LblMensaje.Text, LblMensaje.Font)

        ' Text 180 wide with the label at 47 (icon shown) gives 242; with the countdown, the 260
        ' minimum wins.
        MostrarAncho = CShort(TamañoCadenaDevuelto.Width + LblMensaje.Left + 15)
        MostrarAlto = CShort(TamañoCadenaDevuelto.Height + LblMensaje.Top)
        ' With 45 from above, the label at 44 (24 px header plus 20) and 20 px of text: 45 + 64 +
        ' 20 = 129.
        WinMsg.Height = BotonTop + MostrarAlto + 20
        WinMsg.Width = CInt(IIf(MostrarAncho >= MinimoAncho, MostrarAncho, MinimoAncho))

        If mvNoVolverAmostrar Then
            ' Puts the box 5 px above the bottom edge at x = 60, to the right of the countdown
            ' label's place (12 to 42).
            chkNoVolverAmostrar.Top = WinMsg.Height - chkNoVolverAmostrar.Height - 5
            chkNoVolverAmostrar.Left = 60
        End If


    End Sub

    ''' <summary>
    ''' Every control uses this font in points; buttons get the default 10.
    ''' </summary>
    Private Sub AsignaFuente(ByVal Objeto As Control, Optional ByVal Tamaño As Single = 10)
        Objeto.Font = New Font("Microsoft Sans Serif", Tamaño, FontStyle.Regular, GraphicsUnit.Point)
    End Sub

    ''' <summary>
    ''' Mostrar calls this only when NoVolverAmostrar is set, and AjustaTamaño then positions the
    ''' box. Its back color is the gradient's start color.
    ''' </summary>
    Private Sub CrearCheckBox()
        chkNoVolverAmostrar = New CheckBox
        With chkNoVolverAmostrar
            .Parent = WinMsg
            AsignaFuente(chkNoVolverAmostrar, 10)
            .AutoSize = True
            .BackColor = mvDegradadoInicial
            .CheckAlign = ContentAlignment.MiddleLeft
            .ForeColor = Color.Black
            .TextAlign = ContentAlignment.MiddleLeft
            .Text = "No volver a preguntar"
            .Checked = False
            .SendToBack()
            .Visible = True
        End With

    End Sub

    ''' <summary>
    ''' Fixed 35 x 35 box at (8, 40). Mostrar fills its image from the icon choice and moves the
    ''' message label right to clear it.
    ''' </summary>
    Private Sub CrearIconoMensaje()
        PicIcon = New PictureBox
        With PicIcon
            .Size = New System.Drawing.Size(35, 35)
            .Location = New System.Drawing.Point(8, 40)
            .BackColor = Color.Transparent
            .BorderStyle = BorderStyle.None
            .SendToBack()
            .Visible = True
        End With

    End Sub

    ''' <summary>
    ''' Auto-sized, so its text size drives AjustaTamaño. It sits 20 px under the header, so
    ''' CrearTitulo must run first.
    ''' </summary>
    Private Sub CrearMensaje()
        LblMensaje = New Label
        With LblMensaje
            .Text = Nothing
            .AutoSize = True
            .ForeColor = Color.Black
            .BackColor = Color.Transparent
            .TextAlign = ContentAlignment.MiddleCenter
            .Top = LblHeader.Top + LblHeader.Height + 20
            .Left = 12
            .SendToBack()
            .BorderStyle = BorderStyle.None
            AsignaFuente(LblMensaje, 12)
            .Visible = True
        End With

        WinMsg.Controls.Add(LblMensaje)
    End Sub

    ''' <summary>
    ''' The label stays hidden until the first tick. Mostrar aligns its top with the buttons and
    ''' gives it the header color. The timer ticks once a second and gets its Tick handler in
    ''' Mostrar.
    ''' </summary>
    Private Sub CrearSegundos()
        lblSegundos = New Label
        With lblSegundos
            .Text = Nothing
            .AutoSize = False
            .BackColor = Color.Azure
            .TextAlign = ContentAlignment.MiddleCenter
            .Height = 24
            .Width = 30
            .Top = 0
            .Left = 12
            .SendToBack()
            .BorderStyle = BorderStyle.FixedSingle
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            AsignaFuente(lblSegundos, 10)
            .Visible = False
        End With

        WinMsg.Controls.Add(lblSegundos)

        ElTimer = New Timer
        ElTimer.Enabled = False
        ElTimer.Interval = 1000

    End Sub

    ''' <summary>
    ''' Docked to the top with a fixed 24 px height; CrearMensaje places the message from its
    ''' bottom.
    ''' </summary>
    Private Sub CrearTitulo()
        LblHeader = New Label
        With LblHeader
            .Text = Nothing
            .AutoSize = False
            .Dock = DockStyle.Top
            .ForeColor = Color.Black
            .BackColor = Color.Azure
            .TextAlign = ContentAlignment.MiddleLeft
            .Height = 24
            .SendToBack()
            .BorderStyle = BorderStyle.FixedSingle
            AsignaFuente(LblHeader, 10)
            .Visible = True
        End With
        WinMsg.Controls.Add(LblHeader)
    End Sub

    ''' <summary>
    ''' Setting blPorBoton first lets the Close below pass WinMsg_Closing. The result is the button
    ''' caption, and the number comes from the Tag set in AgregarBoton.
    ''' </summary>
    Private Sub EventoClick(ByVal Sender As Object, ByVal e As EventArgs)
        blPorBoton = True
        mvRetorno = CType(Sender, Button).Text
        mvBotonClickeado = Val(Sender.Tag)

        WinMsg.Close()
    End Sub

    ''' <summary>
    ''' Shows the value before lowering it, so Segundos = 3 shows 3, 2, 1, 0. On that fourth tick
    ''' the count reaches -1, the timer stops and the default button is clicked through EventoClick.
    ''' A BotonDefault outside 1 to the button count stops the timer and leaves the window open.
    ''' </summary>
    Private Sub EventoTick(ByVal sender As Object, ByVal e As System.EventArgs)
        lblSegundos.Text = CStr(mvSegundos)
        lblSegundos.Visible = True
        mvSegundos -= 1
        If mvSegundos < 0 Then
            ElTimer.Enabled = False

            If mvBotonDefault > 0 And mvBotonDefault <= alstBotones.Count Then
                Dim Comando As Button
                Comando = CType(alstBotones.Item(mvBotonDefault - 1), Button)
                EventoClick(Comando, e)
            End If

        End If

    End Sub

    ''' <summary>
    ''' The message label, the window body and the header all forward mouse moves to the same
    ''' helper.
    ''' </summary>
    Private Sub MoverFormularioAviso(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LblMensaje.MouseMove
        deForm.MoverFormulario(e)
    End Sub

    Private Sub MoverFormularioIdem(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WinMsg.MouseMove
        deForm.MoverFormulario(e)
    End Sub

    Private Sub MoverFormularioTitulo(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LblHeader.MouseMove
        deForm.MoverFormulario(e)
    End Sub

    ''' <summary>
    ''' Uses the screen's working-area width as the layout limit, so long text wraps there;
    ''' Convert.ToInt16 rounds the fractional size to whole pixels. Needs WinMsg, so it only works
    ''' after New has created the form.
    ''' </summary>
    Private Function TamañoCadena(ByVal WinMsgText As String, ByVal WinFnt As Font) As Size
        Dim tsizeDevuelto As SizeF
        Dim gTamaño As Graphics
        gTamaño = WinMsg.CreateGraphics()
        tsizeDevuelto = gTamaño.MeasureString(WinMsgText, WinFnt, SystemInformation.WorkingArea.Width)
        gTamaño.Dispose()
        Return New Size(Convert.ToInt16(tsizeDevuelto.Width), Convert.ToInt16(tsizeDevuelto.Height))

    End Function

    ''' <summary>
    ''' Cancels every close request while blPorBoton is False, which blocks Alt+F4 and similar
    ''' closes during ShowDialog.
    ''' </summary>
    Private Sub WinMsg_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If Not blPorBoton Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' When the gradient is off, the plain BackColor set by ColorFondo shows instead.
    ''' </summary>
    Private Sub WinMsg_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles WinMsg.Paint
        If blConGradiente Then
            Dim Efecto As New pelmeDex.Efectos
            Efecto.Degradado(WinMsg, e, mvDegradadoInicial, mvDegradadoFinal, Drawing2D.LinearGradientMode.BackwardDiagonal)
        End If
    End Sub

    ''' <summary>
    ''' 1-based number of the button that Esc clicks. Mostrar matches it against positions, so a
    ''' number above the button count assigns none.
    ''' </summary>
    Public WriteOnly Property BotonCancel() As Byte
        Set(ByVal value As Byte)
            mvBotonCancel = value
        End Set
    End Property

    ''' <summary>
    ''' 1-based; Mostrar subtracts one and uses it as a list index.
    ''' </summary>
    Public WriteOnly Property BotonConFoco() As Byte
        Set(ByVal value As Byte)
            mvBotonConFoco = value
        End Set
    End Property

    ''' <summary>
    ''' 1-based number of the button that Enter clicks and that the countdown clicks when it runs
    ''' out.
    ''' </summary>
    Public WriteOnly Property BotonDefault() As Byte
        Set(ByVal value As Byte)
            mvBotonDefault = value
        End Set
    End Property

    ''' <summary>
    ''' Error and Hand share Stop's enum value and Exclamation shares Warning's, so setting those
    ''' also beeps.
    ''' </summary>
    Public WriteOnly Property Icono() As MessageBoxIcon
        Set(ByVal value As MessageBoxIcon)
            WinIcon = value
            If value = MessageBoxIcon.Stop Or value = MessageBoxIcon.Warning Then Beep()
        End Set
    End Property

    ''' <summary>
    ''' Win32 color integer with red in the low byte, e.g. &amp;HFF is red. Setting it also turns
    ''' the gradient off so the color is visible.
    ''' </summary>
    Public WriteOnly Property ColorFondo() As Integer
        Set(ByVal value As Integer)
            blConGradiente = False
            WinMsg.BackColor = ColorTranslator.FromWin32(value)
        End Set
    End Property

    Public WriteOnly Property ColorMensaje() As Integer
        Set(ByVal value As Integer)
            LblMensaje.ForeColor = ColorTranslator.FromWin32(value)
        End Set
    End Property

    Public WriteOnly Property ColorLetrasTitulo() As Integer
        Set(ByVal value As Integer)
            LblHeader.ForeColor = ColorTranslator.FromWin32(value)
        End Set
    End Property

    Public WriteOnly Property ColorTitulo() As Integer
        Set(ByVal value As Integer)
            LblHeader.BackColor = ColorTranslator.FromWin32(value)
        End Set
    End Property

    ''' <summary>
    ''' Setting either end turns the gradient back on, even after ColorFondo.
    ''' </summary>
    Public WriteOnly Property FondoDegradadoFinal() As Color
        Set(ByVal value As Color)
            blConGradiente = True
            mvDegradadoFinal = value
        End Set
    End Property

    Public WriteOnly Property FondoDegradadoInicial() As Color
        Set(ByVal value As Color)
            blConGradiente = True
            mvDegradadoInicial = value
        End Set
    End Property

    Public WriteOnly Property Mensaje() As String
        Set(ByVal value As String)
            LblMensaje.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Set it before Mostrar to show the box; read it afterwards to learn whether the user ticked
    ''' it.
    ''' </summary>
    Public Property NoVolverAmostrar As Boolean
        Get
            NoVolverAmostrar = mvNoVolverAmostrar
        End Get
        Set(value As Boolean)
            mvNoVolverAmostrar = value
        End Set
    End Property

    ''' <summary>
    ''' 0 until a button is clicked in the current Mostrar.
    ''' </summary>
    Public ReadOnly Property NumeroBoton() As Byte
        Get
            NumeroBoton = mvBotonClickeado
        End Get
    End Property

    ''' <summary>
    ''' A percentage clamped to 100: 80 gives an opacity of 0.8, and 0 makes the window fully
    ''' transparent.
    ''' </summary>
    Public WriteOnly Property Opacidad() As Byte
        Set(ByVal value As Byte)
            If value > 100 Then
                value = 100
            End If

            WinMsg.Opacity = CSng(value / 100)
        End Set
    End Property

    ''' <summary>
    ''' Seconds before the default button is clicked; 0 means no countdown.
    ''' </summary>
    Public WriteOnly Property Segundos() As Byte
        Set(ByVal value As Byte)
            mvSegundos = value
        End Set
    End Property

    Public WriteOnly Property Titulo() As String
        Set(ByVal value As String)
            LblHeader.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Creates the form and the fixed controls, the title before the message because the message is
    ''' placed under it. The defaults make button 1 the default, cancel and focused button.
    ''' </summary>
    Public Sub New()
        blConGradiente = True
        blPorBoton = True 'Debe ser TRUE para que no se llame a la sub WinMsg_Closing con el close !!!!!
        mvRetorno = Nothing
        mvSegundos = 0
        mvBotonClickeado = 0 'No salir vale 0 botón clickeado, así que es un numero no válido
        mvBotonConFoco = 1
        WinMsg = New Form
        With WinMsg
            .Text = Nothing
            .StartPosition = FormStartPosition.CenterParent
            .FormBorderStyle = FormBorderStyle.None
            .ShowInTaskbar = False
            .ShowIcon = False
            .Opacity = 1
            .FormBorderStyle = FormBorderStyle.None
            .StartPosition = FormStartPosition.CenterScreen
        End With

        AddHandler WinMsg.FormClosing, AddressOf WinMsg_Closing
        ' Hands the form to the helper used by the MouseMove handlers.
        deForm.Formulario = WinMsg

        'Asigna los valores por defectos
        mvBotonDefault = 1
        mvBotonCancel = 1
        WinIcon = MessageBoxIcon.None

        'Crea Objetos
        CrearTitulo()
        CrearMensaje()
        CrearIconoMensaje()
        CrearSegundos()

        WinMsg.Controls.Add(PicIcon)
    End Sub

    ''' <summary>
    ''' The button is 24 px wider and 14 px taller than its measured caption, e.g. 50 x 16 text
    ''' gives 74 x 30. It stays hidden until Mostrar lays it out, and its Tag holds its 1-based
    ''' order.
    ''' </summary>
    Public Sub AgregarBoton(ByVal Cadena As String)
        Dim Command1 As New Button
        Dim Orden As Byte = alstBotones.Count + 1
        With Command1
            .Text = Cadena
            .UseVisualStyleBackColor = True
            AsignaFuente(Command1)


            Dim tamañoCadenaDevuelto As Size = TamañoCadena(Cadena, .Font)
            .Width = tamañoCadenaDevuelto.Width + 24
            .Height = tamañoCadenaDevuelto.Height + 14

            .TextAlign = ContentAlignment.MiddleCenter
            .Tag = Orden
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            alstBotones.Add(Command1)

            WinMsg.Controls.Add(Command1)
            'Se le asigna el manejador de eventos en el método Show !

            .Visible = False
        End With

    End Sub

    ''' <summary>
    ''' Blocks until a button is clicked, then returns that button's caption.
    ''' </summary>
    Public Function Mostrar() As String
        With WinMsg
            Dim Comando As Button
            Dim Alto As Short
            Dim Izquierda As Short
            Dim BotonesActual As Byte = CByte(alstBotones.Count)
            Dim pregunta As Boolean = False
            Dim X As Short

            ' Resets it so a number from an earlier call is not reported.
            mvBotonClickeado = 0

            If BotonesActual = 0 Then
                AgregarBoton("Aceptar")
                ' The automatic "Aceptar" button gets the information icon only when no icon was
                ' chosen.
                If WinIcon = MessageBoxIcon.None Then WinIcon = MessageBoxIcon.Information
                BotonesActual = 1
            End If

            'Obtiene la altura máxima de los botones
            For X = 0 To BotonesActual - 1
                Comando = CType(alstBotones.Item(X), Button)
                ' Every button is made as tall as the tallest so the row lines up.
                If Comando.Height > Alto Then
                    Alto = CShort(Comando.Height)
                End If
            Next

            'Pone los botones empezando por la derecha
            Izquierda = 0
            For X = BotonesActual - 1 To 0 Step -1
                Comando = CType(alstBotones.Item(X), Button)

                ' Only the last button is aligned from the right edge, 15 px in; each earlier
                ' button's left is computed at the end of the previous pass.
                If Izquierda = 0 Then
                    Izquierda = CShort((WinMsg.Width - Comando.Width) - 15)
                End If

                If X + 1 = mvBotonDefault Then .AcceptButton = Comando

                If X + 1 = mvBotonCancel Then .CancelButton = Comando

                Comando.Height = Alto

                Comando.Left = Izquierda
                Comando.Top = WinMsg.Height - Comando.Height - 15

                lblSegundos.Top = Comando.Top

                Comando.Visible = True
                'con los eventos anidados, el formulario y el botón deben estar visibles
                'por eso lo pongo en show.
                'Los controles se añaden aquí porque da problemas sino con asignarles el Padre
                ' Removed first, so that a window shown again calls EventoClick once a click.
                RemoveHandler Comando.Click, AddressOf EventoClick
                AddHandler Comando.Click, AddressOf EventoClick
                WinMsg.Controls.Add(Comando)

                ' Moves left by the next button's width plus a 12 px gap. With a 300 px window and
                ' buttons 74 and 90 wide, button 2 lands at 195 and button 1 at 195 - 86 = 109.
                If X > 0 Then Izquierda = CShort(Izquierda - (CType(alstBotones.Item(X - 1), Button).Width + 12))

            Next X

            ' The 1-based setting is turned into a list index.
            Comando = alstBotones.Item(mvBotonConFoco - 1)
            .ActiveControl = Comando

            '--- Icono ---
            Select Case WinIcon
                Case MessageBoxIcon.Information
                    PicIcon.Image = SystemIcons.Asterisk.ToBitmap()
                Case MessageBoxIcon.Stop
                    PicIcon.Image = SystemIcons.Error.ToBitmap()
                Case MessageBoxIcon.Warning
                    PicIcon.Image = SystemIcons.Exclamation.ToBitmap()
                Case MessageBoxIcon.None
                    PicIcon.Image = Nothing
                Case MessageBoxIcon.Question
                    PicIcon.Image = SystemIcons.Question.ToBitmap()
            End Select

            ' This clears the 35 px icon at x = 8, from the label's own place at 12, also when the window
            ' is shown again. It has to happen before AjustaTamaño so the measured width includes the shift.
            LblMensaje.Left = If(WinIcon <> MessageBoxIcon.None, 12 + 35, 12)

            'Segundos
            If mvSegundos > 0 Then
                ' The timer starts before ShowDialog, so the first tick comes about a second after
                ' the window opens.
                lblSegundos.BackColor = LblHeader.BackColor
                ElTimer.Enabled = True
                RemoveHandler ElTimer.Tick, AddressOf EventoTick
                AddHandler ElTimer.Tick, AddressOf EventoTick
            End If

            If mvNoVolverAmostrar Then
                pregunta = True
                CrearCheckBox()
            End If

            AjustaTamaño()

            'Esto evita que se pueda pulsar la X azul en el formulario
            blPorBoton = False
            ' From here until EventoClick runs, WinMsg_Closing cancels every close; ShowDialog
            ' returns only after that click.
            .ShowDialog()

            ' Reads the box only if this call created it.
            If pregunta Then mvNoVolverAmostrar = chkNoVolverAmostrar.Checked

            ' Stops the countdown if a click ended the dialog before it ran out.
            ElTimer.Enabled = False

            Return mvRetorno

        End With

    End Function

End Class
