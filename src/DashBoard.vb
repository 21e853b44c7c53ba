''' <summary>
''' Builds a collapsible side menu of buttons inside a host form and runs a named method when a
''' button is clicked. It finds the host panels by name: the menu panel inside the main panel, and
''' the logo panel inside the menu panel. The write-only properties are set first, then CrearBoton
''' is called once per item in display order. Parent buttons stack below the logo, while child
''' buttons start hidden and belong to the most recent parent. Each button's Tag records its role,
''' its own index and its parent index, which BotonClick parses to show or hide children or to call
''' a method on the procedures object. MenuClick animates the menu panel's width between a small
''' minimum and the width captured when PanelMenu was set.
''' </summary>
Public Class DashBoard
    ''' <summary>
    ''' Starts True, meaning the menu is wide, and MenuClick flips it before animating, so the first
    ''' call collapses the menu.
    ''' </summary>
    Dim blAnchote As Boolean = True
    Dim objControl As Control
    ''' <summary>
    ''' shUltimoTop is the Top given to the next parent button, shUltimoPadre is the index of the
    ''' most recent parent, and shAnchoPanelMnu is the full menu width read by the PanelMenu setter.
    ''' </summary>
    Dim shUltimoTop, shUltimoPadre, shAnchoPanelMnu As Short

    ''' <summary>
    ''' Buttons are kept in creation order, and each one's index here is the number written into its
    ''' Tag, so BotonClick depends on that order.
    ''' </summary>
    Dim mBotones() As Button = {}

    Dim mvBotonesPlanos As Boolean = True
    Dim mvMargen, mvAltoBoton, mvSeparacionEntreBot, mvPaddingIzquierdo As Byte
    Dim mvEspaciosTextoBot As Byte
    Dim mvColorLetras, mvColorFondo, mvMouseOverBackColor, mvMouseDownBackColor As Drawing.Color

    Dim mvNombrePanelPrincipal, mvNombrePanelMenu, mvNombrePanelLogo As String
    Dim mvForm As Form

    Dim mvFont As Font

    Dim mvImgList As ImageList

    ''' <summary>
    ''' Methods of this object are invoked late-bound by name through CallByName.
    ''' </summary>
    Dim mvObjProcedimientos As Object = Nothing

    Public Sub New()
        mvMargen = 20
        mvAltoBoton = 40
        mvSeparacionEntreBot = 5
        mvEspaciosTextoBot = 5
        mvPaddingIzquierdo = 25
        mvNombrePanelPrincipal = "panelCompleto"
        mvNombrePanelMenu = "pnlPrincipal"
        mvNombrePanelLogo = "pnlLogo"
        mvMouseOverBackColor = Drawing.Color.Transparent
        mvMouseDownBackColor = Drawing.Color.Transparent
    End Sub

    Public Sub AbrirFormulario(
        Formulario As Form, ColorFondo As Drawing.Color, PanelContenedor As Panel)

        ' Only a hidden form is set up and added to the panel; a form that is already visible is
        ' just brought to the front again.
        If Formulario.Visible = False Then
            ' TopLevel must be False before a form can be placed inside another control.
            Formulario.TopLevel = False
            Formulario.Dock = DockStyle.Fill
            Formulario.FormBorderStyle = FormBorderStyle.None
            Formulario.BackColor = ColorFondo
            PanelContenedor.Controls.Add(Formulario)
        End If

        Formulario.WindowState = FormWindowState.Normal
        Formulario.BringToFront()
        Formulario.Show()

    End Sub

    Public WriteOnly Property AltoBoton() As Byte
        Set(value As Byte)
            mvAltoBoton = value
        End Set
    End Property

    ''' <summary>
    ''' Each button is removed from its parent and disposed, then the array is emptied, so the next
    ''' CrearBoton call starts again from the logo panel.
    ''' </summary>
    Public Sub BorrarBotones()
        Dim lc As Integer
        For lc = 0 To mBotones.Length - 1
            With mBotones(lc)
                .Parent.Controls.Remove(mBotones(lc))
                .Dispose()
            End With
        Next
        mBotones = New Button() {}
    End Sub

    Public Sub CrearBoton(TieneAcceso As Boolean, Texto As String, Nombre As String,
                          Optional blPadre As Boolean = True,
                          Optional Imagen As Short = -1,
                          Optional Procedimiento As String = Nothing)

        If TieneAcceso Then
            ' The current length becomes the new button's index, and ReDim Preserve to that bound
            ' adds one slot; for example, length 3 gives index 3 and four elements.
            Dim lngUltimo As Integer = mBotones.Length
            ReDim Preserve mBotones(lngUltimo)
            mBotones(lngUltimo) = New Button
            With mBotones(lngUltimo)
                ' The first button is placed below the logo panel and becomes the current parent
                ' even when blPadre is False.
                If lngUltimo = 0 Then
                    shUltimoPadre = lngUltimo
                    ' FormularioDB and the panel names must be set beforehand, or this lookup
                    ' fails.
                    objControl = mvForm.Controls(mvNombrePanelPrincipal).Controls(mvNombrePanelMenu).Controls(mvNombrePanelLogo)
                    shUltimoTop = objControl.Top + objControl.Height + mvSeparacionEntreBot
                    .Top = shUltimoTop
                Else
                    ' Only a parent advances the stacking position, using the first button's
                    ' height. A child takes the same Top as its parent and stays hidden until the
                    ' parent is expanded. Example: a logo ending at 100 with a gap of 5 puts the
                    ' first button at 105, and with a height of 40 the next parent goes to 150.
                    If blPadre = True Then
                        shUltimoTop += mBotones(0).Height + mvSeparacionEntreBot
                        shUltimoPadre = lngUltimo
                    End If
                    .Top = shUltimoTop
                End If

                objControl = mvForm.Controls(mvNombrePanelPrincipal).Controls(mvNombrePanelMenu)

                .Name = Nombre
                .Parent = objControl
                .Width = objControl.Width - mvMargen
                .Height = mvAltoBoton
                .BackColor = System.Drawing.Color.Transparent
                .Left = 3
                ' Flat buttons use the configured colours without a border, while system-style
                ' buttons are made 25 pixels narrower and moved 5 pixels to the right.
                If mvBotonesPlanos = True Then
                    .FlatStyle = Windows.Forms.FlatStyle.Flat
                    .BackColor = mvColorFondo
                    .FlatAppearance.BorderSize = 0
                    .FlatAppearance.MouseOverBackColor = mvMouseOverBackColor
                    .FlatAppearance.MouseDownBackColor = mvMouseDownBackColor
                Else
                    .FlatStyle = Windows.Forms.FlatStyle.System
                    .Width = .Width - 25
                    .Left = .Left + 5
                End If

                ' Children are indented by the left padding (25 by default), and parents get none.
                .Padding = New Padding(IIf(blPadre = True, 0, mvPaddingIzquierdo), 0, 0, 0)

                .Text = Space(mvEspaciosTextoBot) & Texto
                .Font = mvFont
                .ForeColor = mvColorLetras
                'Tag: "Elemento Padre" , "Numero de Elemento(este)" , "Numero de Elemento(Padre)",procedimiento
                .Tag = (IIf(blPadre = True, 1, 0)).ToString & "," & lngUltimo.ToString & "," & IIf(blPadre = True, -1, shUltimoPadre).ToString & "," & Procedimiento

                ' With the Tag built above, a parent at index 0 with no procedure gets "1,0,-1,"
                ' and a child at index 3 under parent 1 calling Abrir gets "0,3,1,Abrir".
                .TextAlign = ContentAlignment.MiddleLeft
                If Imagen <> -1 Then
                    .ImageAlign = ContentAlignment.MiddleLeft
                    .Image = mvImgList.Images(Imagen)
                End If
                ' Only parents are visible at first.
                .Visible = blPadre
            End With

            ' Every button shares the same click handler, which tells them apart by their Tag.
            AddHandler mBotones(lngUltimo).Click, AddressOf BotonClick
            objControl.Controls.Add(mBotones(lngUltimo))
        End If

    End Sub

    Public WriteOnly Property BotonesPlanos() As Boolean
        Set(value As Boolean)
            mvBotonesPlanos = value
        End Set
    End Property

    Private Sub BotonClick(sender As Object, e As EventArgs)
        Dim btn As Button = sender
        Dim tags() As String = Split(btn.Tag, ",")
        ' The Tag fields are compared with numbers through VB's implicit string conversion.
        Dim blPadre As Boolean = tags(0) = 1
        Dim lngElemento As String = tags(1)
        Dim Procedimiento As String = tags(3)

        If blPadre = True Then
            Dim blExpanded As Boolean = False
            ' A parent acts as a toggle only when the next button exists and is a child; otherwise
            ' it runs its procedure like a leaf button.
            If lngElemento < mBotones.Length - 1 Then
                Dim tagSig() As String = Split(mBotones(lngElemento + 1).Tag, ",")
                ' The visibility of the first child decides whether this click collapses or
                ' expands the group.
                Dim blVisibleHijos As Boolean = mBotones(lngElemento + 1).Visible
                If tagSig(0) = 0 Then
                    ' Later buttons are restacked from just below the clicked parent; for example,
                    ' a parent at 150 with a height of 40 and a gap of 5 puts the next visible
                    ' button at 195, then 240.
                    Dim Alto As Integer = btn.Top + btn.Height + mvSeparacionEntreBot
                    blExpanded = True
                    ' Every following button is visited: this parent's children are hidden or
                    ' shown, and other visible buttons are moved up or down to close or open the
                    ' gap.
                    For lc As Short = lngElemento + 1 To mBotones.Length - 1
                        tagSig = Split(mBotones(lc).Tag, ",")
                        If blVisibleHijos = True Then
                            If tagSig(2) = lngElemento Then
                                mBotones(lc).Visible = False
                            Else
                                If mBotones(lc).Visible = True Then
                                    mBotones(lc).Top = Alto
                                    Alto += mBotones(lc).Height + mvSeparacionEntreBot
                                End If
                            End If
                        Else
                            If tagSig(2) = lngElemento Then
                                mBotones(lc).Top = Alto
                                mBotones(lc).Visible = True
                                Alto += mBotones(lc).Height + mvSeparacionEntreBot
                            Else
                                If mBotones(lc).Visible = True Then
                                    mBotones(lc).Top = Alto
                                    Alto += mBotones(lc).Height + mvSeparacionEntreBot
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' A parent that toggled its children does not run its own procedure.
            If blExpanded = False Then
                EjecutarMetodo(Procedimiento, btn.Name)
            End If
        Else
            EjecutarMetodo(Procedimiento, btn.Name)
        End If

    End Sub

    Private Sub EjecutarMetodo(Procedimiento As String, NombreBoton As String)
        ' An empty or whitespace-only procedure name does nothing.
        If Trim(Procedimiento) <> Nothing Then
            Try
                mvForm.Controls(mvNombrePanelPrincipal).Focus()
                ' The button's name is passed as the single argument, so the target method must
                ' take one parameter.
                CallByName(mvObjProcedimientos, Procedimiento, CallType.Method, NombreBoton)
            Catch ex As Exception
                ' An object that is missing or has no Name is named by its type.
                Dim stObjeto As String = TypeName(mvObjProcedimientos)
                ' Reading name late-bound may throw; that error is ignored so the message box
                ' still appears with the type name.
                Try
                    stObjeto = mvObjProcedimientos.name
                Catch
                End Try
                MsgBox("Sucedió un error al intentar ejecutar el método «" &
                       Procedimiento & "()», con el objeto «" & stObjeto & "»." & vbNewLine & vbNewLine &
                       "El método, o el objeto, es incorrecto; o tiene errores en el código.",
                       MsgBoxStyle.Critical, "Error detectado")
            End Try
        End If
    End Sub

    Public WriteOnly Property ColorFondo() As Drawing.Color
        Set(value As Drawing.Color)
            mvColorFondo = value
        End Set
    End Property

    Public WriteOnly Property ColorLetras() As Drawing.Color
        Set(value As Drawing.Color)
            mvColorLetras = value
        End Set
    End Property

    Public WriteOnly Property EspaciosAntesDelTexto() As Byte
        Set(value As Byte)
            mvEspaciosTextoBot = value
        End Set
    End Property


    Public WriteOnly Property Font() As Font
        Set(value As Font)
            mvFont = value
        End Set
    End Property

    Public WriteOnly Property FormularioDB() As Form
        Set(value As Form)
            mvForm = value
        End Set
    End Property

    Public WriteOnly Property ListaDeImagenes() As ImageList
        Set(value As ImageList)
            mvImgList = value
        End Set
    End Property

    Public Sub MenuClick()
        Dim objUtil As New Utilerias
        Dim lc, AnchoInicial, AnchoFinal, Incremento As Short

        Dim AnchoMinimo As Short = 5
        ' The flag is flipped before animating, so it describes the state being moved to.
        blAnchote = Not (blAnchote)
        objControl = mvForm.Controls(mvNombrePanelPrincipal).Controls(mvNombrePanelMenu)
        If blAnchote Then
            Incremento = 20
            AnchoInicial = AnchoMinimo + Incremento
            AnchoFinal = shAnchoPanelMnu
        Else
            Incremento = -20
            AnchoInicial = (shAnchoPanelMnu + Incremento)
            AnchoFinal = AnchoMinimo
        End If

        ' Width changes in steps of 20. With a full width of 200, collapsing goes 180, 160 … 20,
        ' and expanding goes 25, 45 … 185.
        For lc = AnchoInicial To AnchoFinal Step Incremento
            objControl.Width = lc
            ' Refresh repaints the form at each step so the resizing shows as an animation.
            mvForm.Refresh()
            objUtil.Sleep(9)
        Next lc

        ' The loop can stop short of the target, as in the 20 and 185 cases above, so the exact
        ' final width is set here.
        objControl.Width = AnchoFinal
        objUtil = Nothing
    End Sub

    Public WriteOnly Property Margen() As Byte
        Set(value As Byte)
            mvMargen = value
        End Set
    End Property

    Public Sub QuitarFormulario(
        Formulario As Form, PanelContenedor As Panel)

        ' The form is only detached from the panel; it is not closed or disposed.
        PanelContenedor.Controls.Remove(Formulario)

    End Sub

    Public WriteOnly Property MouseDownBackColor() As Drawing.Color
        Set(value As Drawing.Color)
            mvMouseDownBackColor = value
        End Set
    End Property

    Public WriteOnly Property MouseOverBackColor() As Drawing.Color
        Set(value As Drawing.Color)
            mvMouseOverBackColor = value
        End Set
    End Property

    Public WriteOnly Property ObjetoDeProcedimientos() As Object
        Set(value As Object)
            mvObjProcedimientos = value
        End Set
    End Property

    Public WriteOnly Property PaddingIzquierdo() As Byte
        Set(value As Byte)
            mvPaddingIzquierdo = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the first CrearBoton call, which looks this panel up by name.
    ''' </summary>
    Public WriteOnly Property PanelLogo() As String
        Set(value As String)
            mvNombrePanelLogo = value
        End Set
    End Property

    ''' <summary>
    ''' FormularioDB and PanelPrincipal must already be set, because the menu panel's current width
    ''' is read here as the full width for MenuClick.
    ''' </summary>
    Public WriteOnly Property PanelMenu() As String
        Set(value As String)
            mvNombrePanelMenu = value
            objControl = mvForm.Controls(mvNombrePanelPrincipal).Controls(mvNombrePanelMenu)
            shAnchoPanelMnu = objControl.Width
        End Set
    End Property

    Public WriteOnly Property PanelPrincipal() As String
        Set(value As String)
            mvNombrePanelPrincipal = value
        End Set
    End Property

    ''' <summary>
    ''' This gap is used both when buttons are created and when BotonClick restacks them.
    ''' </summary>
    Public WriteOnly Property SeparacionBotones() As Byte
        Set(value As Byte)
            mvSeparacionEntreBot = value
        End Set
    End Property
End Class
