Imports System.Windows.Forms

''' <summary>
''' Helpers for WinForms controls: grid widths kept in an INI file through DeINIs, grid row numbers,
''' keystroke filtering and masked date boxes.
''' </summary>
Public Class Controles
    ''' <summary>
    ''' The section is "&lt;window&gt; - &lt;grid name&gt;". A negative Columna stores the
    ''' row-header width under "RowHeader" and any other index stores under "Columna &lt;n&gt;";
    ''' these are the keys LeerTamañosDGV reads.
    ''' </summary>
    Public Sub GrabaTamañoColumnaDGV(ByVal NombreVentana As String, ByVal objDGV As System.Windows.Forms.DataGridView, ByVal Columna As Short, ByVal Tamaño As Short, ByVal cElINI As String)
        Dim objIni As New DeINIs()
        If Columna < 0 Then
            objIni.EscribeIni(NombreVentana & " - " & objDGV.Name, "RowHeader", Tamaño.ToString(), cElINI)
        Else
            objIni.EscribeIni(NombreVentana & " - " & objDGV.Name, "Columna " & Columna.ToString(), Tamaño, cElINI)
        End If
        objIni = Nothing
    End Sub

    ''' <summary>
    ''' Enter is swallowed and sent as Tab to move to the next control, and a single quote becomes a
    ''' double quote. Plantilla "!" or "¡" forces upper or lower case and drops backslashes. "9"
    ''' accepts only backspace, period, minus and digits, "#" also accepts space, and "T" accepts
    ''' digits, colon, backspace and period. A rejected key is replaced by Chr(27) and beeps.
    ''' </summary>
    Public Sub jlEnter(ByRef Tecla As System.Windows.Forms.KeyPressEventArgs, Optional ByVal Plantilla As String = "")
        Dim Codigo As Short = Asc(Tecla.KeyChar)
        If Codigo = 13 Then
            Tecla.Handled = True
            SendKeys.Send("{TAB}")
        Else
            If Tecla.KeyChar = "'" Then
                Tecla.KeyChar = ControlChars.Quote
            End If
            If Plantilla <> Nothing Then
                Select Case Plantilla
                    Case "!"
                        Tecla.KeyChar = UCase(Tecla.KeyChar)
                        If Tecla.KeyChar = "\"c Then
                            Tecla.Handled = True
                        End If
                    Case "¡"
                        Tecla.KeyChar = LCase(Tecla.KeyChar)
                        If Tecla.KeyChar = "\"c Then
                            Tecla.Handled = True
                        End If
                    Case "9"
                        If Not (Codigo = 8 Or Codigo = 46 Or Codigo = 45 Or (Codigo >= 48 And Codigo <= 57)) Then
                            Tecla.KeyChar = Chr(27)
                            Beep()
                        End If
                    Case "#"
                        If Not (Codigo = 32 Or Codigo = 8 Or Codigo = 46 Or Codigo = 45 Or (Codigo >= 48 And Codigo <= 57)) Then
                            Tecla.KeyChar = Chr(27)
                            Beep()
                        End If
                    Case "T"
                        If Not (Codigo = 8 Or Codigo = 46 Or (Codigo >= 48 And Codigo <= 58)) Then
                            Tecla.KeyChar = Chr(27)
                            Beep()
                        End If
                End Select
            End If
        End If
    End Sub

    Public Sub LeerTamañosDGV(ByVal NombreVentana As String, ByVal objDGV As System.Windows.Forms.DataGridView, ByVal cElIni As String)
        Dim objIni As New DeINIs()
        Dim ii As Integer
        With objDGV
            ' The current width is the default, so on first use LeerInicialesDelIni writes it to
            ' the file and the grid keeps it. CInt fails if the stored text is not numeric.
            .RowHeadersWidth = CInt(objIni.LeerInicialesDelIni(NombreVentana & " - " & objDGV.Name, "RowHeader", .RowHeadersWidth.ToString(), cElIni))
            For ii = 0 To .Columns.Count - 1
                .Columns(ii).Width = CInt(objIni.LeerInicialesDelIni(NombreVentana & " - " & objDGV.Name, "Columna " & ii, .Columns(ii).Width, cElIni))
            Next
        End With
        objIni = Nothing
    End Sub

    Public Sub NumerarDGV(ByVal objDGV As System.Windows.Forms.DataGridView)
        Dim objFila As System.Windows.Forms.DataGridViewRow
        For Each objFila In objDGV.Rows
            NumerarFilaDGV(objDGV, objFila.Index)
        Next
    End Sub

    Public Sub NumerarFilaDGV(ByVal objDGV As System.Windows.Forms.DataGridView, ByVal inRenglon As Integer)

        ' Headers show 1-based numbers, so row index 0 shows "1".
        objDGV.Rows(inRenglon).HeaderCell.Value = (inRenglon + 1).ToString()
    End Sub

    Private Sub PonerMascara(ByVal mkeFecha As MaskedTextBox, ByVal stMascara As String)
        mkeFecha.Mask = stMascara
    End Sub

    Public Sub ResaltaMaskEdit(ByVal mkeFecha As MaskedTextBox, Optional ByVal stMascara As String = "00/00/0000", Optional ByVal stFormato As String = "dd/MM/yyyy")
        ' The text goes back after the mask: Mono's MaskedTextBox empties it when the mask changes.
        Dim stTexto As String = mkeFecha.Text
        ' A valid date is rewritten in stFormato before the mask is set; other text goes back
        ' unchanged.
        If IsDate(stTexto) Then stTexto = Format(DateValue(stTexto), stFormato)
        PonerMascara(mkeFecha, stMascara)
        mkeFecha.Text = stTexto
        mkeFecha.SelectAll()
    End Sub

    ''' <summary>
    ''' Up moves to the previous control with Shift+Tab and Down to the next with Tab; other keys do
    ''' nothing.
    ''' </summary>
    Public Sub Teclas(ByVal KeyCode As Integer)
        If KeyCode = Keys.Up Then
            SendKeys.Send("+{TAB}")
        ElseIf KeyCode = Keys.Down Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Public Function TotalizarColumnaDtG(ByVal dtgDetalle As System.Windows.Forms.DataGridView, ByVal byColumna As Byte) As Double
        Dim siI As Short
        Dim nuRastreo As Double = 0
        For siI = 0 To (dtgDetalle.RowCount - 1)
            ' Each cell of the column is converted to Double as it is added.
            nuRastreo += dtgDetalle.Item(byColumna, siI).Value
        Next siI
        Return nuRastreo
    End Function

    ''' <summary>
    ''' A valid date is shown formatted with no mask, while anything else clears the box and puts
    ''' the mask back for typing.
    ''' </summary>
    Public Sub ValidaMaskEdit(ByVal mkeFecha As MaskedTextBox, Optional ByVal stMascara As String = "00/00/0000", Optional ByVal stFormato As String = "dd/MMM/yyyy")
        If IsDate(mkeFecha.Text) Then
            Dim ddFecha As Date = DateValue(mkeFecha.Text)
            ' The mask is dropped first because the default "MMM" format yields letters that the
            ' "00/00/0000" mask would not accept.
            mkeFecha.Mask = Nothing
            mkeFecha.Text = Format(ddFecha, stFormato)
        Else
            mkeFecha.Text = ""
            PonerMascara(mkeFecha, stMascara)
        End If
    End Sub
End Class
