''' <summary>The message box, borderless forms, the side menu, control helpers and effects.</summary>
Public Class PruebasFormularios
    ''' <summary>
    ''' Finds a button on the form by its caption. First throws when no caption matches, so a
    ''' missing button fails the test at once.
    ''' </summary>
    Private Function Boton(ByVal Forma As Form, ByVal Texto As String) As Button
        Return Forma.Controls.OfType(Of Button).First(Function(b) b.Text = Texto)
    End Function

    <Fact>
    Public Sub MsgBoxJL_DevuelveElBotonPulsado()
        ' BotonDefault, BotonCancel and BotonConFoco are 1-based positions in the order
        ' AgregarBoton adds buttons. So 1, 3 and 2 name Sí, Cancelar and No, as the assertions in
        ' the handler confirm.
        Dim Caja As New MsgBoxJL With {.Titulo = "Pregunta", .Mensaje = "¿Grabar?", .BotonDefault = 1, .BotonCancel = 3, .BotonConFoco = 2}
        Caja.AgregarBoton("Sí") : Caja.AgregarBoton("No") : Caja.AgregarBoton("Cancelar")
        Ventanas.Responder("Form", Sub(f)
                                       Assert.True(Boton(f, "No").Focused)
                                       ' Buttons are laid out left to right with a 12-pixel gap
                                       ' between each neighbouring pair.
                                       Assert.Equal({12, 12}, {Boton(f, "No").Left - Boton(f, "Sí").Right, Boton(f, "Cancelar").Left - Boton(f, "No").Right})
                                       Assert.Equal("Sí", CType(f.AcceptButton, Button).Text)
                                       Assert.Equal("Cancelar", CType(f.CancelButton, Button).Text)
                                       ' Closing the form directly does not end the dialog while
                                       ' no button has been pressed, so it stays visible. Only the
                                       ' click below ends it.
                                       f.Close()
                                       Assert.True(f.Visible)
                                       Boton(f, "No").PerformClick()
                                   End Sub)
        ' Mostrar returns the caption of the pressed button, and NumeroBoton holds its 1-based
        ' position, 2 for No.
        Assert.Equal("No", Caja.Mostrar())
        Ventanas.Verificar()
        Assert.Equal(2, Caja.NumeroBoton)

        ' With no buttons added, the box offers a single Aceptar button at position 1, and
        ' NoVolverAmostrar makes it show a check box.
        Dim Sola As New MsgBoxJL With {.Mensaje = "Listo", .NoVolverAmostrar = True}
        Ventanas.Responder("Form", Sub(f)
                                       f.Controls.OfType(Of CheckBox).Single.Checked = True
                                       Boton(f, "Aceptar").PerformClick()
                                   End Sub)
        Assert.Equal("Aceptar", Sola.Mostrar())
        Ventanas.Verificar()
        Assert.Equal(1, Sola.NumeroBoton)
        Assert.True(Sola.NoVolverAmostrar)
    End Sub

    <Fact>
    Public Sub MsgBoxJL_PulsaElBotonPorOmisionAlTerminarLaCuenta()
        ' No handler is queued here, so nothing is clicked. With Segundos at 1, the countdown runs
        ' out and presses the default button, the second one.
        Dim Caja As New MsgBoxJL With {.Mensaje = "Se cierra solo", .Segundos = 1, .BotonDefault = 2}
        Caja.AgregarBoton("Uno") : Caja.AgregarBoton("Dos")
        Assert.Equal("Dos", Caja.Mostrar())
        Assert.Equal(2, Caja.NumeroBoton)
    End Sub

    ''' <summary>
    ''' Target object for the menu. DashBoard calls the method named in CrearBoton on it, passing
    ''' the button's name. Abiertos keeps those names in call order.
    ''' </summary>
    Public Class Procedimientos
        Public Property Name As String = "Menu"
        Public Abiertos As New List(Of String)
        Public Sub Abrir(ByVal Boton As String)
            Abiertos.Add(Boton)
        End Sub
    End Class

    <Fact>
    Public Sub DashBoard_CreaAbreYCierraElMenu()
        ' Builds the layout DashBoard finds by name: a full panel holding a 220-wide left menu
        ' with a 100-high logo panel at its top, plus a fill container for child forms.
        Dim Forma As New Form With {.Width = 600, .Height = 500}
        Dim Completo As New Panel With {.Name = "panelCompleto", .Dock = DockStyle.Fill}
        Dim Menu As New Panel With {.Name = "pnlPrincipal", .Width = 220, .Dock = DockStyle.Left}
        Dim Contenedor As New Panel With {.Name = "pnlContenedor", .Dock = DockStyle.Fill}
        Menu.Controls.Add(New Panel With {.Name = "pnlLogo", .Top = 0, .Height = 100})
        Completo.Controls.Add(Contenedor) : Completo.Controls.Add(Menu) : Forma.Controls.Add(Completo)
        Dim Proc As New Procedimientos
        ' The dashboard looks up its panels through the names given here and invokes menu methods
        ' on ObjetoDeProcedimientos.
        Dim Tablero As New DashBoard With {.FormularioDB = Forma, .PanelPrincipal = "panelCompleto", .PanelMenu = "pnlPrincipal", .ObjetoDeProcedimientos = Proc}
        ' The arguments read as: visible flag, caption, button name, a flag that is False for a
        ' sub-entry, and the method name. A False flag places the button under the preceding main
        ' entry, hidden until that entry is clicked.
        Tablero.CrearBoton(True, "Ventas", "btnVentas")
        Tablero.CrearBoton(True, "Facturas", "btnFacturas", False, , "Abrir")
        ' A False first argument means the button is never added to the menu, so B returns Nothing
        ' for it.
        Tablero.CrearBoton(False, "Oculto", "btnOculto", False, , "Abrir")
        Tablero.CrearBoton(True, "Clientes", "btnClientes", False, , "Abrir")
        Tablero.CrearBoton(True, "Compras", "btnCompras", True, , "Abrir")
        Tablero.CrearBoton(True, "Malo", "btnMalo", True, , "NoExiste")
        Forma.Show()
        Dim B As Func(Of String, Button) = Function(n) CType(Menu.Controls(n), Button)
        Assert.Null(B("btnOculto"))
        ' Visible buttons stack 45 pixels apart, starting at 105 just below the 100-high logo. The
        ' hidden Facturas and Clientes take no slot, so the tops are 105, 150 and 195.
        Assert.Equal({105, 150, 195}, {B("btnVentas").Top, B("btnCompras").Top, B("btnMalo").Top})
        Assert.False(B("btnFacturas").Visible)

        ' Clicking Ventas shows its two sub-entries in the 150 and 195 slots and pushes Compras
        ' down to 240.
        B("btnVentas").PerformClick()
        Assert.True(B("btnFacturas").Visible And B("btnClientes").Visible)
        Assert.Equal({150, 195, 240}, {B("btnFacturas").Top, B("btnClientes").Top, B("btnCompras").Top})
        ' Clicking Clientes runs Abrir. Clicking Ventas again hides the sub-entries, and Compras
        ' moves back to 150.
        B("btnClientes").PerformClick()
        B("btnVentas").PerformClick()
        Assert.False(B("btnFacturas").Visible)
        Assert.Equal(150, B("btnCompras").Top)
        B("btnCompras").PerformClick()
        ' Only buttons given a method name call it; Ventas has none, so it is absent. Each call
        ' passes the clicked button's own name.
        Assert.Equal({"btnClientes", "btnCompras"}, Proc.Abiertos)
        ' CerrarMensaje makes Ventanas close the next message box. Clicking the button whose
        ' method NoExiste is missing then shows an error box titled Error detectado instead of
        ' stopping the test.
        Ventanas.CerrarMensaje()
        B("btnMalo").PerformClick()
        Ventanas.Verificar()
        Assert.Equal({"Error detectado"}, Ventanas.Titulos)

        ' MenuClick toggles the menu between a 5-pixel collapsed width and its original 220.
        Tablero.MenuClick()
        Assert.Equal(5, Menu.Width)
        Tablero.MenuClick()
        Assert.Equal(220, Menu.Width)

        Dim Hija As New Form
        ' AbrirFormulario makes the form a visible child of the container, painted with the given
        ' colour. QuitarFormulario removes it from the container's controls again.
        Tablero.AbrirFormulario(Hija, Color.Beige, Contenedor)
        Assert.True(Hija.Visible)
        Assert.Same(Contenedor, Hija.Parent)
        Assert.Equal(Color.Beige, Hija.BackColor)
        Tablero.QuitarFormulario(Hija, Contenedor)
        Assert.Empty(Contenedor.Controls)
        Hija.Dispose()

        ' BorrarBotones removes every button and restarts the layout, so the next button takes the
        ' first slot at 105 again.
        Tablero.BorrarBotones()
        Assert.Empty(Menu.Controls.OfType(Of Button))
        Tablero.CrearBoton(True, "Otra vez", "btnOtra")
        Assert.Equal(105, B("btnOtra").Top)
        Forma.Close()
    End Sub

    <Fact>
    Public Sub Bordes_TituloBotonesYRedimension()
        Dim Forma As New Form With {.Width = 400, .Height = 300, .Text = "Clientes"}
        Dim Borde As New deFormularios With {.Formulario = Forma}
        ' BordeFormulario removes the system border and keeps the form's size. It adds its own
        ' title label and close and minimise buttons.
        Borde.BordeFormulario()
        Assert.Equal(FormBorderStyle.None, Forma.FormBorderStyle)
        Assert.Equal(New Size(400, 300), Forma.Size)
        ' On a 400-wide form, close sits at 372 and minimise 28 pixels further left at 344. The
        ' title label is 340 wide, leaving the right side for the buttons.
        Assert.Equal({372, 344, 340}, {Forma.Controls("BotonCerrar").Left, Forma.Controls("BotonMinimizar").Left, Forma.Controls("lbTitulo").Width})
        ' The title label repeats the form's Text with one leading space.
        Assert.Equal(" Clientes", Forma.Controls("lbTitulo").Text)
        Forma.Show()
        CType(Forma.Controls("BotonMinimizar"), Button).PerformClick()
        ' The minimised state may not show at once, so the loop pumps messages for up to three
        ' seconds before the check.
        Dim Espera As Stopwatch = Stopwatch.StartNew
        While Forma.WindowState <> FormWindowState.Minimized And Espera.ElapsedMilliseconds < 3000
            Application.DoEvents()
        End While
        Assert.Equal(FormWindowState.Minimized, Forma.WindowState)
        Forma.WindowState = FormWindowState.Normal
        CType(Forma.Controls("BotonCerrar"), Button).PerformClick()
        ' The custom close button disposes the form, not only hides it.
        Assert.True(Forma.IsDisposed)

        Dim SinBotones As New Form With {.Width = 400, .Height = 300}
        ' With Botones False no buttons are made, and the title spans 398 of the 400 pixels.
        Call New deFormularios With {.Formulario = SinBotones, .Botones = False}.BordeFormulario()
        Assert.Null(SinBotones.Controls("BotonCerrar"))
        Assert.Equal(398, SinBotones.Controls("lbTitulo").Width)

        Dim OtraForma As New Form With {.Width = 400, .Height = 300}
        Dim OtroBorde As New yFormularios With {.Formulario = OtraForma, .FondoTitulo = Color.Navy}
        ' For yFormularios, True, False keeps the close button and drops minimise. Close stays at
        ' 372 while the title label still spans 398, in the FondoTitulo colour.
        OtroBorde.BordeFormulario(True, False)
        Assert.Null(OtraForma.Controls("BotonMinimizar"))
        Assert.Equal({372, 398}, {OtraForma.Controls("BotonCerrar").Left, OtraForma.Controls("lbTitulo").Width})
        Assert.Equal(Color.Navy, OtraForma.Controls("lbTitulo").BackColor)
        OtraForma.Show()
        CType(OtraForma.Controls("BotonCerrar"), Button).PerformClick()
        Assert.True(OtraForma.IsDisposed)

        ' Resize zones for a 400 by 300 form. Points a few pixels from a corner give diagonal
        ' cursors, and points near a side give the matching edge cursor. The centre gives the
        ' default cursor.
        Dim Puntos As New Dictionary(Of Point, Cursor) From {
            {New Point(2, 2), Cursors.SizeNWSE}, {New Point(2, 295), Cursors.SizeNESW}, {New Point(395, 295), Cursors.SizeNWSE},
            {New Point(395, 2), Cursors.SizeNESW}, {New Point(2, 150), Cursors.SizeWE}, {New Point(395, 150), Cursors.SizeWE},
            {New Point(200, 2), Cursors.SizeNS}, {New Point(200, 295), Cursors.SizeNS}, {New Point(200, 150), Cursors.Default}}
        For Each Par As KeyValuePair(Of Point, Cursor) In Puntos
            Dim Movimiento As New MouseEventArgs(MouseButtons.None, 0, Par.Key.X, Par.Key.Y, 0)
            ' With no mouse button pressed, RedimensionaInicio is expected only to set the form's
            ' cursor for the pointer position. Both border helpers must agree on every point.
            Borde.RedimensionaInicio(Movimiento)
            Assert.Equal(Par.Value, Forma.Cursor)
            OtroBorde.RedimensionaInicio(Movimiento)
            Assert.Equal(Par.Value, OtraForma.Cursor)
        Next

        Dim Principal As New Form, Cerrar As New Button With {.Width = 75}, Minimizar As New Button With {.Width = 75}
        ' BordeFormularioMDI sizes the main form to the screen's working area and makes both given
        ' buttons 29 wide. Close sits at top 1, 34 pixels in from the right edge, and minimise 34
        ' further left.
        Borde.BordeFormularioMDI(Principal, Cerrar, Minimizar)
        Assert.Equal(SystemInformation.WorkingArea.Size, Principal.Size)
        Assert.Equal({Principal.Width - 34, 1, 29}, {Cerrar.Left, Cerrar.Top, Cerrar.Width})
        Assert.Equal({Cerrar.Left - 34, 29}, {Minimizar.Left, Minimizar.Width})
    End Sub

    <Fact>
    Public Sub ComunDeControles_FormateaYRechazaVacioOCero()
        ' en-US is fixed so that the format #,##0.00 turns 1234.5 into 1,234.50, with a comma for
        ' thousands and a dot for decimals.
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Dim Forma As New Form
        Dim Importe As New TextBox With {.Name = "txtImporte"}, Otro As New TextBox With {.Name = "txtOtro", .Top = 40}
        Dim Tipo As New ComboBox With {.Name = "cboTipo", .Top = 80}
        Forma.Controls.AddRange({Importe, Otro, Tipo})
        Dim Comun As New ComunDeControles With {.FondoGotFocus = Color.Yellow, .FondoNormal = Color.White}
        ' Importe and Tipo get the validation arguments "9" and False, and Importe also gets a
        ' display format. Otro gets none, so it only serves as a focus target.
        Comun.Crear(Importe, "9", False, "#,##0.00")
        Comun.Crear(Tipo, "9", False)
        Comun.Crear(Otro)
        Assert.Equal(Color.White, Importe.BackColor)
        Forma.Show()

        Importe.Focus()
        ' A focused control takes FondoGotFocus and returns to FondoNormal when focus leaves.
        Assert.Equal(Color.Yellow, Importe.BackColor)
        Importe.Text = "1234.5"
        Otro.Focus()
        ' The format is applied when focus leaves the box.
        Assert.Equal("1,234.50", Importe.Text)
        Assert.Equal(Color.White, Importe.BackColor)

        ' Empty and zero are both refused, so focus stays on Importe after the attempt to move it.
        For Each Valor As String In {"", "0"}
            Importe.Focus()
            Importe.Text = Valor
            Otro.Focus()
            Assert.True(Importe.Focused)
        Next
        Importe.Text = "5"
        Tipo.Focus()
        Assert.True(Tipo.Focused)
        ' For the combo box a single space is refused just like empty text, while "3" lets focus
        ' move on.
        Tipo.Text = " "
        Otro.Focus()
        Assert.True(Tipo.Focused)
        Tipo.Text = "3"
        Otro.Focus()
        Assert.True(Otro.Focused)
        Forma.Close()
    End Sub

    <Fact>
    Public Sub Controles_PlantillasRejillasYMascaras()
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
        Dim Ctl As New Controles
        ' Tecla runs jlEnter for one key with a template string. It returns the event args so the
        ' test can read the rewritten KeyChar or Handled.
        Dim Tecla As Func(Of Char, String, KeyPressEventArgs) = Function(c, p)
                                                                   Dim e As New KeyPressEventArgs(c)
                                                                   Ctl.jlEnter(e, p)
                                                                   Return e
                                                               End Function
        ' Template ! upper-cases and ¡ lower-cases the key. A backslash is marked handled, and
        ' with an empty template a single quote becomes a double quote.
        Assert.Equal("A"c, Tecla("a"c, "!").KeyChar)
        Assert.Equal("a"c, Tecla("A"c, "¡").KeyChar)
        Assert.True(Tecla("\"c, "!").Handled)
        Assert.Equal(""""c, Tecla("'"c, "").KeyChar)
        ' Template 9 lets digits through and turns a letter or space into Chr(27), while # lets a
        ' space through. T accepts a colon and turns a dash into Chr(27).
        Assert.Equal("5"c, Tecla("5"c, "9").KeyChar)
        Assert.Equal(Chr(27), Tecla("a"c, "9").KeyChar)
        Assert.Equal(Chr(27), Tecla(" "c, "9").KeyChar)
        Assert.Equal(" "c, Tecla(" "c, "#").KeyChar)
        Assert.Equal(":"c, Tecla(":"c, "T").KeyChar)
        Assert.Equal(Chr(27), Tecla("-"c, "T").KeyChar)
        Assert.True(Tecla(Chr(13), "9").Handled)

        Dim Rejilla As New DataGridView With {.AllowUserToAddRows = False}
        Rejilla.Columns.Add("Importe", "Importe")
        For Each Valor As Double In {1.5, 2, 3.25}
            Rejilla.Rows.Add(Valor)
        Next
        ' NumerarDGV writes 1-based row numbers into the row headers. TotalizarColumnaDtG sums the
        ' column at the given index: 1.5 + 2 + 3.25 = 6.75.
        Ctl.NumerarDGV(Rejilla)
        Assert.Equal({"1", "2", "3"}, Rejilla.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.HeaderCell.Value))
        Assert.Equal(6.75, Ctl.TotalizarColumnaDtG(Rejilla, 0))

        Dim Fecha As New MaskedTextBox With {.Mask = "00/00/0000", .Text = "05032026"}
        ' A valid date is rewritten in the given format and the mask is cleared. ResaltaMaskEdit
        ' then puts the mask back while keeping the text.
        Ctl.ValidaMaskEdit(Fecha, , "dd/MM/yyyy")
        Assert.Equal({"", "05/03/2026"}, {Fecha.Mask, Fecha.Text})
        Ctl.ResaltaMaskEdit(Fecha)
        Assert.Equal({"00/00/0000", "05/03/2026"}, {Fecha.Mask, Fecha.Text})
        Dim Mala As New MaskedTextBox With {.Mask = "00/00/0000", .Text = "99999999"}
        ' A date that cannot exist keeps the mask and blanks the entry, so only the literal
        ' separators remain.
        Ctl.ValidaMaskEdit(Mala)
        Assert.Equal({"00/00/0000", "  /  /"}, {Mala.Mask, Mala.Text})
    End Sub

    <Fact>
    Public Sub Efectos_FondoMDIYDegradado()
        Dim Principal As New Form With {.IsMdiContainer = True}
        Dim Efecto As New Efectos
        ' ColorDeFondoMDI colours both the form and its MdiClient, since the MDI client area
        ' covers the form's own background.
        Efecto.ColorDeFondoMDI(Principal, Color.Teal)
        Assert.Equal(Color.Teal, Principal.BackColor)
        Assert.Equal(Color.Teal, Principal.Controls.OfType(Of MdiClient).Single.BackColor)

        Using Mapa As New Bitmap(20, 10), Lienzo As Graphics = Graphics.FromImage(Mapa)
            ' Degradado fills the event's rectangle with a horizontal gradient from the first
            ' colour to the second.
            Efecto.Degradado(New Panel With {.Width = 20, .Height = 10}, New PaintEventArgs(Lienzo, New Rectangle(0, 0, 20, 10)),
                             Color.Red, Color.Blue, Drawing2D.LinearGradientMode.Horizontal)
            ' Drawing after Degradado and reading the pixel back checks that the Graphics object
            ' still draws.
            Lienzo.FillRectangle(Brushes.Lime, 19, 9, 1, 1)
            ' Pixels near the left are mostly red and pixels near the right mostly blue, while
            ' column 0 is expected to read as Navy.
            Assert.True(Mapa.GetPixel(2, 5).R > 200 And Mapa.GetPixel(2, 5).B < 60)
            Assert.True(Mapa.GetPixel(17, 5).B > 200 And Mapa.GetPixel(17, 5).R < 60)
            Assert.Equal(Color.Navy.ToArgb, Mapa.GetPixel(0, 5).ToArgb)
            Assert.Equal(Color.Lime.ToArgb, Mapa.GetPixel(19, 9).ToArgb)
        End Using
    End Sub
End Class
