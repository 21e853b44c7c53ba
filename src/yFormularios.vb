' Turns a form into a borderless window with its own title bar, close and minimize buttons, and
' mouse-driven moving and resizing. Formulario must be set first, because every member works on
' that form. FondoTitulo and TextoTitulo only take effect if set before BordeFormulario builds the
' bar. Dragging the title label calls MoverFormulario, which hands the move to the window system
' and then pulls the form back inside the working area. RedimensionaInicio picks an edge or corner
' from the mouse position and sets the cursor, and Redimensionar then asks the system to size from
' there.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices

'''<summary>
'''Clase con fuciones de utilidad para los formularios
'''</summary>
Public Class yFormularios
	''' <summary>
	''' WithEvents lets the Handles clauses below bind these controls; BordeFormulario sizes them
	''' and adds them to the form.
	''' </summary>
	Private WithEvents BotonCerrar As New Button
	Private WithEvents BotonMinimizar As New Button
	Private WithEvents lblTitulo As New Label
    Private mvFondoTitulo As Color = Color.DarkGray
    Private mvTextoTitulo As Color
    Private mvFormulario As Form

    ''' <summary>
    ''' Dropping the mouse capture first lets the message sent next start the system's own move or
    ''' resize loop.
    ''' </summary>
    <DllImport("user32.DLL", EntryPoint:="ReleaseCapture")> _
    Private Shared Sub ReleaseCapture()
    End Sub
    <DllImport("user32.DLL", EntryPoint:="SendMessage")> _
    Private Shared Sub SendMessage(ByVal hWnd As System.IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer)
    End Sub

    'Definimos los mensajes que precisaremos
    Private Const WM_SYSCOMMAND As Integer = &H112 'Mueve los controles del sistema, le damos un controlador del sistema
    Private Const MOUSE_MOVE As Integer = &HF012 'Le damos el controlador para movimiento de ratón.

	Private Sub CerrarClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BotonCerrar.Click
        mvFormulario.Dispose()
    End Sub

	Private Sub MinimizarClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BotonMinimizar.Click
		mvFormulario.WindowState = FormWindowState.Minimized
	End Sub
		
	Private Sub MoverFormularioEtiq(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitulo.MouseMove
		MoverFormulario(e)
	End Sub

    ''' <summary>
    ''' Izquierda is a running position passed ByRef. The width is subtracted before the button is
    ''' placed and the separation after, so the next button lands to its left. For example, with a
    ''' 300-pixel form the position starts at 297, the close button goes at 272 leaving 269, and the
    ''' minimize button goes at 244 leaving 241.
    ''' </summary>
    Private Sub PropiedadesBoton(ByRef Boton As Button, ByVal Nombre As String, ByVal Caption As String, ByRef Izquierda As Short, ByVal Ancho As Byte, ByVal Separacion As Byte)
        With Boton
            Izquierda -= Ancho
            .Name = Nombre
            .Text = Caption
            .BringToFront()
            .Top = 2
            .Left = Izquierda
            .Width = Ancho
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderSize = 0
            .UseVisualStyleBackColor = True
            .BackColor = mvFondoTitulo
            .ForeColor = mvTextoTitulo
            .Anchor = AnchorStyles.Right Or AnchorStyles.Top
            .TabStop = False
            .Visible = True
            mvFormulario.Controls.Add(Boton)
            Izquierda -= Separacion
        End With
    End Sub

    Public WriteOnly Property FondoTitulo() As Color
        Set(ByVal value As Color)
            mvFondoTitulo = value
        End Set
    End Property

    Public WriteOnly Property Formulario() As Form
        Set(ByVal value As Form)
            mvFormulario = value
        End Set
    End Property

    Public WriteOnly Property TextoTitulo() As Color
        Set(ByVal value As Color)
            mvTextoTitulo = value
        End Set
    End Property

    Public Sub BordeFormulario(Optional ByVal ConBotonCerrar As Boolean = True, Optional ByVal ConBotonMinimizar As Boolean = True)
        Dim lmFondo As New System.Windows.Forms.Label
        Const lmSeparacion As Byte = 3
        Const lmAncho As Byte = 25
        Dim lmIzquierda As Short = mvFormulario.Width - lmSeparacion
        With mvFormulario
            .KeyPreview = True
            .ControlBox = False
            ' With no border or control box the form has no system caption, so moving, closing and
            ' minimizing rely on the controls added here.
            .FormBorderStyle = FormBorderStyle.None
            If ConBotonCerrar Then
                PropiedadesBoton(BotonCerrar, "BotonCerrar", "X", lmIzquierda, lmAncho, lmSeparacion)
            End If
            If ConBotonMinimizar Then
                PropiedadesBoton(BotonMinimizar, "BotonMinimizar", "-", lmIzquierda, lmAncho, lmSeparacion)
            End If
        End With
        ' Spans the form less one pixel on each side and is 25 pixels high. Its text copies the
        ' caption once, so later caption changes do not show.
        With lblTitulo
            .Name = "lbTitulo"
            .Text = Space(1) & mvFormulario.Text
            .BackColor = mvFondoTitulo
            .ForeColor = mvTextoTitulo
            .Left = 1
            .Top = 1
            .TextAlign = ContentAlignment.MiddleLeft
            .Font = New Font(New FontFamily("Microsoft Tai Le"), 10, FontStyle.Regular)
            .Width = mvFormulario.Width - 2
            .Height = 25
            .AutoSize = False
            .Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            mvFormulario.Controls.Add(lblTitulo)
        End With

        ' Fills the area under the title and draws the one-pixel frame. Because it is added last,
        ' it sits at the bottom of the z-order, behind the form's own controls.
        With lmFondo
            .Top = lblTitulo.Height
            .Left = 1
            .Height = mvFormulario.Height - lblTitulo.Height - 2
            .Width = mvFormulario.Width - 2
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = mvFormulario.BackColor
            mvFormulario.Controls.Add(lmFondo)
        End With
    End Sub

    ''' <summary>
    ''' SendMessage returns when the drag ends, so the checks below see the final position. A Top or
    ''' Left at or below 0 becomes 1, and a form past the working area's right or bottom is pulled
    ''' back with a 5-pixel gap. For example, in a 1920-wide area a 400-wide form at Left 1600
    ''' reaches 2000, so Left becomes 1515.
    ''' </summary>
    Public Sub MoverFormulario(ByVal e As System.Windows.Forms.MouseEventArgs)
        'Boton izquierdo del ratón presionado
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ReleaseCapture()
            SendMessage(mvFormulario.Handle, WM_SYSCOMMAND, MOUSE_MOVE, 0)

            With mvFormulario
                If .Top <= 0 Then
                    .Top = 1
                End If

                If .Left <= 0 Then
                    .Left = 1
                End If

                If .Left + .Width > SystemInformation.WorkingArea.Width Then
                    .Left = SystemInformation.WorkingArea.Width - (.Width) - 5
                End If

                If .Top + .Height > SystemInformation.WorkingArea.Height Then
                    .Top = SystemInformation.WorkingArea.Height - (.Height) - 5
                End If
            End With
        End If
    End Sub

#Region "Redimensionar"
    Public Enum ResizeDirection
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
    ''' Sending WM_NCLBUTTONDOWN with one of the HT codes below starts a system resize from that
    ''' edge. AnchoDelBorde is the pixel band along each edge treated as border.
    ''' </summary>
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const AnchoDelBorde As Integer = 8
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

    Private _resizeDir As ResizeDirection = ResizeDirection.None

    ''' <summary>
    ''' Setting a direction also sets the form's cursor, so calling RedimensionaInicio on mouse
    ''' movement shows the matching resize cursor; None restores the default.
    ''' </summary>
    Private Property resizeDir() As ResizeDirection
        Get
            Return _resizeDir
        End Get
        Set(ByVal value As ResizeDirection)
            _resizeDir = value
            Select Case value
                Case ResizeDirection.Left
                    mvFormulario.Cursor = Cursors.SizeWE
                Case ResizeDirection.Right
                    mvFormulario.Cursor = Cursors.SizeWE
                Case ResizeDirection.Top
                    mvFormulario.Cursor = Cursors.SizeNS
                Case ResizeDirection.Bottom
                    mvFormulario.Cursor = Cursors.SizeNS
                Case ResizeDirection.BottomLeft
                    mvFormulario.Cursor = Cursors.SizeNESW
                Case ResizeDirection.TopRight
                    mvFormulario.Cursor = Cursors.SizeNESW
                Case ResizeDirection.BottomRight
                    mvFormulario.Cursor = Cursors.SizeNWSE
                Case ResizeDirection.TopLeft
                    mvFormulario.Cursor = Cursors.SizeNWSE
                Case Else
                    mvFormulario.Cursor = Cursors.Default
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Maps a direction to its hit-test code; None leaves flags at -1, so no message is sent.
    ''' </summary>
    Private Sub ResizeForm(ByVal direction As ResizeDirection)
        Dim flags As Integer = -1

        Select Case direction
            Case ResizeDirection.Left
                flags = HTLEFT
            Case ResizeDirection.TopLeft
                flags = HTTOPLEFT
            Case ResizeDirection.Top
                flags = HTTOP
            Case ResizeDirection.TopRight
                flags = HTTOPRIGHT
            Case ResizeDirection.Right
                flags = HTRIGHT
            Case ResizeDirection.BottomRight
                flags = HTBOTTOMRIGHT
            Case ResizeDirection.Bottom
                flags = HTBOTTOM
            Case ResizeDirection.BottomLeft
                flags = HTBOTTOMLEFT
        End Select

        If flags <> -1 Then
            ReleaseCapture()
            SendMessage(mvFormulario.Handle, WM_NCLBUTTONDOWN, flags, 0)
        End If
    End Sub

	''' <summary>
	''' Corners are tested before edges, so a point near a corner gets the diagonal. On a 400×300
	''' form, (395, 5) has X &gt; 392 and Y &lt; 8, so it becomes TopRight. The point (200, 295)
	''' matches only Y &gt; 292, so it becomes Bottom. Positions are compared with the form's size,
	''' so e must be in form coordinates.
	''' </summary>
	Public Sub RedimensionaInicio(ByVal e As System.Windows.Forms.MouseEventArgs)
		If e.Location.X < AnchoDelBorde And e.Location.Y < AnchoDelBorde Then resizeDir = ResizeDirection.TopLeft : Exit Sub
		If e.Location.X < AnchoDelBorde And e.Location.Y > (mvFormulario.Height - AnchoDelBorde) Then resizeDir = ResizeDirection.BottomLeft : Exit Sub
		If e.Location.X > (mvFormulario.Width - AnchoDelBorde) And e.Location.Y > (mvFormulario.Height - AnchoDelBorde) Then resizeDir = ResizeDirection.BottomRight : Exit Sub
		If e.Location.X > (mvFormulario.Width - AnchoDelBorde) And e.Location.Y < AnchoDelBorde Then resizeDir = ResizeDirection.TopRight : Exit Sub

		If e.Location.X < AnchoDelBorde Then resizeDir = ResizeDirection.Left : Exit Sub
		If e.Location.X > (mvFormulario.Width - AnchoDelBorde) Then resizeDir = ResizeDirection.Right : Exit Sub
		If e.Location.Y < AnchoDelBorde Then resizeDir = ResizeDirection.Top : Exit Sub
		If e.Location.Y > (mvFormulario.Height - AnchoDelBorde) Then resizeDir = ResizeDirection.Bottom : Exit Sub

		resizeDir = ResizeDirection.None
	End Sub

	''' <summary>
	''' Uses the direction stored by the latest RedimensionaInicio call. Nothing happens for any
	''' button but the left, or for a form that is not in the Normal state.
	''' </summary>
	Public Sub Redimensionar(ByVal e As System.Windows.Forms.MouseEventArgs)
		If e.Button = Windows.Forms.MouseButtons.Left And mvFormulario.WindowState = FormWindowState.Normal Then
			ResizeForm(resizeDir)
        End If
    End Sub
#End Region

End Class
