''' <summary>
''' Turns a standard WinForms window into a borderless one with a custom title bar, and supplies the
''' drag, resize and position-saving behaviour that the removed frame would otherwise give.
''' Formulario must be set first, because BordeFormulario, the cursor-setting resizeDir setter,
''' MoverFormulario and Redimensionar all act on mvFormulario. Botones, FondoTitulo and
''' AltoBarraMenu are read later, so they must be set before the calls that use them.
''' RedimensionaInicio picks a border zone and cursor from a mouse position, Redimensionar hands
''' that zone to Windows on a left press, and dragging the title label moves the window through
''' MoverFormulario. GrabarCoordenadas and LeerCoordenadas store and restore bounds and window state
''' through DeINIs, under a section named after the form's Name.
''' </summary>
Public Class deFormularios
    ''' <summary>
    ''' Created with the instance, but added to the form only by BordeFormulario when mvBotones is
    ''' True. Their Click handlers close or minimize mvFormulario.
    ''' </summary>
    Private WithEvents BotonCerrar As New Button
    Private WithEvents BotonMinimizar As New Button
    ''' <summary>
    ''' The title label that BordeFormulario places. Dragging on it with the left button moves the
    ''' window through MoverFormulario.
    ''' </summary>
    Private WithEvents lblTitulo As New Label
    ''' <summary>
    ''' Held as a Win32 color integer. The constructor sets dark gray, and BordeFormulario converts
    ''' it back with FromWin32.
    ''' </summary>
    Private mvFondoTitulo As Integer
    Private mvFormulario As Form
    ''' <summary>
    ''' Extra height kept clear below the window when MoverFormulario pulls it back inside the
    ''' working area. It is 0 unless AltoBarraMenu is set.
    ''' </summary>
    Private mvAltoMenu As Int16
    Private mvBotones As Boolean = True

    Private Const WM_SYSCOMMAND As Integer = 274
    Private Const MOUSE_MOVE As Integer = &HF012
    ''' <summary>
    ''' Width in pixels of the invisible strip along each edge that RedimensionaInicio treats as a
    ''' resize zone.
    ''' </summary>
    Private Const AnchoDelBorde As Integer = 8


    ''' <summary>
    ''' ReleaseCapture frees the mouse capture WinForms holds during a press, so the message sent
    ''' next can start the system move or size loop.
    ''' </summary>
    Private Declare Sub ReleaseCapture Lib "user32.DLL" ()
    Private Declare Sub SendMessage Lib "user32.DLL" _
        (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer)

    Enum ResizeDirection
        None
        Left
        TopLeft
        Top
        TopRight
        Right
        BottomRight
        Bottom
        BottomLeft
    End Enum

    ''' <summary>
    ''' The zone found by the latest RedimensionaInicio call, used by Redimensionar on the next
    ''' press. None means the pointer is away from the edges.
    ''' </summary>
    Private _resizeDir As ResizeDirection = ResizeDirection.None

    ''' <summary>
    ''' Setting the zone also sets the form's cursor, which gives resize feedback while hovering. It
    ''' needs mvFormulario to be set.
    ''' </summary>
    Private Property resizeDir() As ResizeDirection

        Get
            Return _resizeDir
        End Get

        Set(ByVal value As ResizeDirection)

            _resizeDir = value

            ' Opposite edges share a cursor, and the diagonals pair up: bottom-left with
            ' top-right, bottom-right with top-left.
            Select Case value
                Case ResizeDirection.Left, ResizeDirection.Right
                    mvFormulario.Cursor = Cursors.SizeWE
                Case ResizeDirection.Top, ResizeDirection.Bottom
                    mvFormulario.Cursor = Cursors.SizeNS
                Case ResizeDirection.BottomLeft, ResizeDirection.TopRight
                    mvFormulario.Cursor = Cursors.SizeNESW
                Case ResizeDirection.BottomRight, ResizeDirection.TopLeft
                    mvFormulario.Cursor = Cursors.SizeNWSE
                Case Else
                    mvFormulario.Cursor = Cursors.Default

            End Select

        End Set

    End Property

    ''' <summary>
    ''' Maps the zone to a Windows hit-test code and sends WM_NCLBUTTONDOWN with it. Windows then
    ''' runs its own sizing loop, as if the user had pressed that border of a framed window.
    ''' </summary>
    Private Sub ResizeForm(ByVal direction As ResizeDirection)

        ' -1 stands for None, which matches no case below, so no message is sent.
        Dim hook As Int32 = -1
        Select Case direction

            Case ResizeDirection.Left
                hook = HTLEFT
            Case ResizeDirection.TopLeft
                hook = HTTOPLEFT
            Case ResizeDirection.Top
                hook = HTTOP
            Case ResizeDirection.TopRight
                hook = HTTOPRIGHT
            Case ResizeDirection.Right
                hook = HTRIGHT
            Case ResizeDirection.BottomRight
                hook = HTBOTTOMRIGHT
            Case ResizeDirection.Bottom
                hook = HTBOTTOM
            Case ResizeDirection.BottomLeft
                hook = HTBOTTOMLEFT
        End Select
        If hook <> -1 Then

            ReleaseCapture()
            SendMessage(mvFormulario.Handle, WM_NCLBUTTONDOWN, hook, 0)
        End If

    End Sub

    ''' <summary>
    ''' Windows hit-test codes passed as the wParam of WM_NCLBUTTONDOWN by ResizeForm.
    ''' </summary>
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const HTBORDER As Integer = 18
    Private Const HTBOTTOM As Integer = 15
    Private Const HTBOTTOMLEFT As Integer = 16
    Private Const HTBOTTOMRIGHT As Integer = 17
    Private Const HTCAPTION As Integer = 2
    Private Const HTLEFT As Integer = 10
    Private Const HTRIGHT As Integer = 11
    Private Const HTTOP As Integer = 12
    Private Const HTTOPLEFT As Integer = 13
    Private Const HTTOPRIGHT As Integer = 14

    Private Sub CerrarClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotonCerrar.Click
        mvFormulario.Close()
    End Sub
    Private Sub MinimizarClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotonMinimizar.Click
        mvFormulario.WindowState = FormWindowState.Minimized
    End Sub
    ''' <summary>
    ''' Only the title label's MouseMove is wired here. MoverFormulario itself ignores moves made
    ''' without the left button down.
    ''' </summary>
    Private Sub MoverFormularioEtiq(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitulo.MouseMove
        MoverFormulario(e)
    End Sub
    Public WriteOnly Property AltoBarraMenu() As Int16
        Set(ByVal value As Int16)
            mvAltoMenu = value
        End Set
    End Property
    Public WriteOnly Property Botones() As Boolean
        Set(ByVal value As Boolean)
            mvBotones = value
        End Set
    End Property
    Public WriteOnly Property FondoTitulo() As Integer
        Set(ByVal value As Integer)
            mvFondoTitulo = value
        End Set
    End Property
    Public WriteOnly Property Formulario() As Form
        Set(ByVal value As Form)
            mvFormulario = value
        End Set
    End Property
    ''' <summary>
    ''' The default title color is dark gray and no space is reserved for a menu bar. Both can be
    ''' changed through the properties before BordeFormulario or MoverFormulario run.
    ''' </summary>
    Public Sub New()
        mvFondoTitulo = System.Drawing.ColorTranslator.ToWin32(Color.DarkGray)
        mvAltoMenu = 0
    End Sub
    ''' <summary>
    ''' Builds the custom frame on mvFormulario. It removes the border, places the close and
    ''' minimize buttons from the right edge inward, stretches the title label over the remaining
    ''' width, and covers the body with a bordered label that draws the outline.
    ''' </summary>
    Public Sub BordeFormulario()
        Dim lblEtiqueta As New Label
        Dim intLeft As Int16
        Const intFuente As Int16 = 10
        Dim intAltoTitulo As Byte = 2, intAnchoBoton As Byte = 25, intOffSet As Byte = 3 'altura del titulo, ancho de los botones

        'CONFIGURA EL FORMULARIO
        With mvFormulario
            'Modifica el Formularios para dejarlo en el estilo deseado.
            Dim intAnchoFormulario As Int16 = .Width
            ' Width and height are saved and set again because switching FormBorderStyle to None
            ' keeps the client size, which can change the outer size.
            Dim intAltoFormulario As Int16 = .Height
            .KeyPreview = True
            .ControlBox = False
            .FormBorderStyle = FormBorderStyle.None
            .Width = intAnchoFormulario
            .Height = intAltoFormulario
        End With
        ' intLeft walks leftward from the right edge. On a 400-pixel form it starts at 397, the
        ' close button goes at 372, the minimize button at 344, and the title label ends up 340
        ' wide.
        intLeft = mvFormulario.Width - intOffSet

        If mvBotones = True Then
            'BOTON DE CERRAR
            With BotonCerrar
                .BringToFront()
                .Name = "BotonCerrar"
                .Text = "X"
                .Top = intAltoTitulo
                .Width = intAnchoBoton
                .FlatStyle = FlatStyle.Standard
                .UseVisualStyleBackColor = True
                intLeft = intLeft - .Width
                .Left = intLeft
                ' Anchoring to the right and top keeps the buttons at the right edge when
                ' LeerCoordenadas or the user later changes the width.
                .Anchor = AnchorStyles.Right Or AnchorStyles.Top
                .TabStop = False
                mvFormulario.Controls.Add(BotonCerrar)
                ' Leaves a 3-pixel gap between the two buttons.
                intLeft = intLeft - intOffSet
            End With

            'BOTON MINIMIZAR
            With BotonMinimizar
                .Name = "BotonMinimizar"
                .Text = "_"
                .Top = intAltoTitulo
                .Width = intAnchoBoton
                .FlatStyle = FlatStyle.Standard
                .UseVisualStyleBackColor = True
                intLeft = intLeft - .Width
                .Left = intLeft
                .TabStop = False
                .Anchor = AnchorStyles.Right Or AnchorStyles.Top
                mvFormulario.Controls.Add(BotonMinimizar)
            End With
        End If

        'ETIQUETA DEL TITULO
        With lblTitulo
            ' Leaves a 4-pixel gap before the buttons. Without buttons this value is not used, and
            ' the width becomes the form width less 2, a one-pixel margin on each side.
            intLeft = intLeft - 4
            .Name = "lbTitulo"
            ' Copies the form's caption as it is now; a later change to the form's Text does not
            ' reach the label.
            .Text = Space(1) + mvFormulario.Text
            .BackColor = System.Drawing.ColorTranslator.FromWin32(mvFondoTitulo)
            .Left = 1
            .Top = 1
            .TextAlign = ContentAlignment.MiddleLeft
            .Font = New Font(New FontFamily("Microsoft Tai Le"), intFuente, FontStyle.Regular)
            .Width = IIf(mvBotones, intLeft, mvFormulario.Width - 2)
            .Height = 25
            .BorderStyle = BorderStyle.FixedSingle
            .AutoSize = False
            ' Anchored left and right, the label stretches with the form and keeps the space left
            ' for the buttons.
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            mvFormulario.Controls.Add(lblTitulo)
        End With

        'TAPA EL CENTRO DEL FORMULARIO
        With lblEtiqueta
            ' Starts below the 25-pixel title and fills the rest, less a 2-pixel margin. Its
            ' FixedSingle border draws the frame, and its color matches the form. It is added
            ' last, which puts it at the back of the z-order, so controls already on the form stay
            ' visible over it.
            .Top = lblTitulo.Height
            .Left = 1
            .Height = mvFormulario.Height - lblTitulo.Height - 2
            .Width = mvFormulario.Width - 2
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = mvFormulario.BackColor
            mvFormulario.Controls.Add(lblEtiqueta)
        End With
    End Sub
    ''' <summary>Bordeadorta para MDIChild de las versiones</summary>
    ''' <param name="frmMDI">Formulario a que se le hará el borde</param>
    ''' <param name="btnCerrar">Botón de Cerrado</param>
    ''' <param name="btnMinimizar">Botón de Minimizado</param>
    Public Sub BordeFormularioMDI(ByVal frmMDI As Form, Optional ByVal btnCerrar As Button = Nothing, Optional ByVal btnMinimizar As Button = Nothing)
        With frmMDI
            .ControlBox = False
            .FormBorderStyle = Windows.Forms.FormBorderStyle.None
        End With
        ' Fills the working area, which excludes the taskbar, starting from the top-left corner.
        With frmMDI
            .Width = SystemInformation.WorkingArea.Width
            .Height = SystemInformation.WorkingArea.Height
            .Top = 0
            .Left = 0
        End With
        If Not IsNothing(btnCerrar) Then
            With btnCerrar
                .Top = 1
                .Width = 29
                .Height = 23
                ' Example: on a 1280-wide form the close button, 29 wide, sits at Left 1246, and a
                ' minimize button then goes at 1246 − 29 − 5 = 1212.
                .Left = frmMDI.Width - .Width - 5
                .Visible = True
            End With
        End If
        If Not IsNothing(btnMinimizar) Then
            With btnMinimizar
                ' The close button's size; without a close button it takes the close button's place.
                .Top = 1
                .Width = 29
                .Height = 23
                .Left = If(IsNothing(btnCerrar), frmMDI.Width, btnCerrar.Left) - .Width - 5
                .Visible = True
            End With
        End If
    End Sub
    ''' <summary>
    ''' Writes Left, Top, window state, Width and Height under a section named after frm.Name, so
    ''' forms that share a Name share one entry. A minimized form is restored to Normal first, so
    ''' the bounds saved are those of the normal window and a minimized state is never stored.
    ''' </summary>
    Public Sub GrabarCoordenadas(ByVal frm As Form, ByVal stArchivoIni As String)
        Dim DeIni As New DeINIs
        Dim bytEstatus As Byte = 0

        ' FormWindowState converts to a Byte: Normal is 0, Minimized 1, Maximized 2.
        bytEstatus = frm.WindowState
        'Utilizarlo en el caso de minimizarse la form
        If bytEstatus = FormWindowState.Minimized Then
            bytEstatus = FormWindowState.Normal
            frm.WindowState = bytEstatus
        End If

        DeIni.EscribeIni(frm.Name, "Izquierda", frm.Left, stArchivoIni)
        DeIni.EscribeIni(frm.Name, "Arriba", frm.Top, stArchivoIni)
        DeIni.EscribeIni(frm.Name, "Estatus", bytEstatus, stArchivoIni)
        DeIni.EscribeIni(frm.Name, "Anchura", frm.Width, stArchivoIni)
        DeIni.EscribeIni(frm.Name, "Altura", frm.Height, stArchivoIni)
    End Sub
    ''' <summary>
    ''' Reads back the keys written by GrabarCoordenadas and applies them, copying the icon and back
    ''' color from frmPrincipal when it is given. Missing position keys give 0, and Val turns
    ''' non-numeric text into 0. A stored Minimized is applied as Normal. When blLeerTamaños is
    ''' False, only position and state are applied.
    ''' </summary>
    Public Sub LeerCoordenadas(ByVal frm As Form, ByVal stArchivoIni As String, Optional ByVal frmPrincipal As Form = Nothing, Optional ByVal blLeerTamaños As Boolean = True)
        Dim DeIni As New DeINIs
        Dim bytEstatus As Byte = 0

        'CONFIGURA EL FORMULARIO
        'Establece lo que sea necesario de la forma principal
        If Not IsNothing(frmPrincipal) Then
            frm.Icon = frmPrincipal.Icon
            frm.BackColor = frmPrincipal.BackColor
        End If

        ' Records the form's caption in the same section; this is the only write this method
        ' makes.
        DeIni.EscribeIni(frm.Name, "Título", frm.Text, stArchivoIni)
        frm.Left = Val(DeIni.LeerInicialesDelIni(frm.Name, "Izquierda", "0", stArchivoIni))
        frm.Top = Val(DeIni.LeerInicialesDelIni(frm.Name, "Arriba", "0", stArchivoIni))
        bytEstatus = CByte(Val(DeIni.LeerInicialesDelIni(frm.Name, "Estatus", 0, stArchivoIni)))
        If bytEstatus = FormWindowState.Minimized Then bytEstatus = FormWindowState.Normal
        frm.WindowState = bytEstatus

        If blLeerTamaños Then
            ' The current Width and Height are the defaults, so a form with no saved entry keeps
            ' its designed size.
            frm.Width = CInt(Val(DeIni.LeerInicialesDelIni(frm.Name, "Anchura", frm.Width, stArchivoIni)))
            frm.Height = CInt(Val(DeIni.LeerInicialesDelIni(frm.Name, "Altura", frm.Height, stArchivoIni)))
        End If

        DeIni = Nothing
    End Sub
    ''' <summary>
    ''' Releases capture and sends WM_SYSCOMMAND with MOUSE_MOVE, so Windows runs its move loop.
    ''' SendMessage returns once the move ends, and the checks below pull the window back inside the
    ''' working area. Example: in a working area 1920 wide, an 800-wide form dropped at Left 1200
    ''' reaches 2000, so Left becomes 1920 − 800 − 5 = 1115.
    ''' </summary>
    Public Sub MoverFormulario(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ReleaseCapture()
            SendMessage(mvFormulario.Handle, WM_SYSCOMMAND, MOUSE_MOVE, 0)
            With mvFormulario
                ' Top or Left below 1 becomes 1. The bottom check also keeps mvAltoMenu pixels
                ' clear, plus a 5-pixel gap.
                If .Top <= 0 Then .Top = 1
                If .Left <= 0 Then .Left = 1
                If (.Left + .Width) > SystemInformation.WorkingArea.Width Then .Left = SystemInformation.WorkingArea.Width - .Width - 5
                If (.Top + .Height + mvAltoMenu) > SystemInformation.WorkingArea.Height Then .Top = SystemInformation.WorkingArea.Height - .Height - mvAltoMenu - 5
            End With
        End If
    End Sub
    ''' <summary>
    ''' Sorts the event location into one of nine zones by comparing it with mvFormulario's size, so
    ''' the coordinates must be relative to the form. Corners are tested before edges, so a point
    ''' inside two strips counts as a corner. Example: on a 300 by 200 form, (295, 100) is past 292
    ''' but in neither the top nor the bottom strip, so it is Right; (3, 3) is TopLeft; (150, 100)
    ''' is None.
    ''' </summary>
    Public Sub RedimensionaInicio(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Location.X < AnchoDelBorde And e.Location.Y < AnchoDelBorde Then
            resizeDir = ResizeDirection.TopLeft
        ElseIf e.Location.X < AnchoDelBorde And e.Location.Y > (mvFormulario.Height - AnchoDelBorde) Then
            resizeDir = ResizeDirection.BottomLeft
        ElseIf e.Location.X > (mvFormulario.Width - AnchoDelBorde) And e.Location.Y > (mvFormulario.Height - AnchoDelBorde) Then
            resizeDir = ResizeDirection.BottomRight
        ElseIf e.Location.X > (mvFormulario.Width - AnchoDelBorde) And e.Location.Y < AnchoDelBorde Then
            resizeDir = ResizeDirection.TopRight
        ElseIf e.Location.X < AnchoDelBorde Then
            resizeDir = ResizeDirection.Left
        ElseIf e.Location.X > (mvFormulario.Width - AnchoDelBorde) Then
            resizeDir = ResizeDirection.Right
        ElseIf e.Location.Y < AnchoDelBorde Then
            resizeDir = ResizeDirection.Top
        ElseIf e.Location.Y > (mvFormulario.Height - AnchoDelBorde) Then
            resizeDir = ResizeDirection.Bottom
        Else
            resizeDir = ResizeDirection.None
        End If
    End Sub
    ''' <summary>
    ''' Sizing starts only on a left press while the form is in Normal state, using the zone from
    ''' the latest RedimensionaInicio call. A maximized or minimized window is left as it is.
    ''' </summary>
    Public Sub Redimensionar(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left And mvFormulario.WindowState = Windows.Forms.FormWindowState.Normal Then
            ResizeForm(resizeDir)
        End If
    End Sub
End Class
