' Attaches shared keyboard, focus and validation handlers to data-entry controls at run time, and
' keeps a typing template, an empty-allowed flag and a display mask for each control name. Crear
' stores each control in an array for its type, wires its events and appends its lowercased name
' and options to four parallel arrays. When a TextBox or ComboBox gets focus it becomes the
' current control, and ObtenerOtrosParam copies its options into the prSu fields. The later
' KeyPress, Validating and LostFocus handlers of that control read those fields.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Public Class ComunDeControles
    Private objControles As New Controles

    ''' <summary>
    ''' Loop and slot index for both ObtenerOtrosParam and Crear; each sets it before use, so no
    ''' value carries over between calls.
    ''' </summary>
    Private i As Short

''' <summary>
''' Options of the control that last got focus, filled by ObtenerOtrosParam; this one set serves
''' every registered control.
''' </summary>
Private prSuPlantilla As String
Private prSuMascara As String
Private prPermiteVacio As Boolean
    ''' <summary>
    ''' Parallel arrays: entry n of each belongs to the control whose lowercased name is
    ''' prNombres(n).
    ''' </summary>
    Private prPlantilla() As String = {}
    Private prPermitirVacio() As Boolean = {}
    Private prNombres() As String = {}
    Private prMascara() As String = {}

	''' <summary>
	''' One array per control type keeps each control passed to Crear. TextB and ComB hold the
	''' TextBox or ComboBox that last got focus, and the other handlers of that type use them
	''' instead of sender.
	''' </summary>
	Private unTextB() As TextBox = {}
	Private TextB As TextBox
	Private unChckB() As CheckBox = {}
	Private unRadBt() As RadioButton = {}
	Private unCmbBx() As ComboBox = {}
	Private ComB As ComboBox
	Private unLisBx() As ListBox = {}
	Private unDtPck() As DateTimePicker = {}


    ''' <summary>
    ''' The name is lowercased because Crear stores names lowercased. If a name was registered
    ''' twice, the first entry wins. With no match the template is Nothing and empty input is
    ''' allowed.
    ''' </summary>
    Private Sub ObtenerOtrosParam(ByVal NombreControl As String)
        prSuPlantilla = Nothing
        prPermiteVacio = True
        For i = 0 To prNombres.Length - 1
            If prNombres(i) = NombreControl.ToLower Then
                prSuPlantilla = prPlantilla(i)
                prPermiteVacio = prPermitirVacio(i)
                prSuMascara = prMascara(i)
                Exit For
            End If
        Next
    End Sub

	''' <summary>
	''' Must fire before the other ComboBox handlers, which read ComB and the options loaded here. A
	''' FondoGotFocus never set equals Nothing (Color.Empty), so the color is then left unchanged.
	''' </summary>
	Private Sub ComboBox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
		ComB = CType(sender, ComboBox)
        ObtenerOtrosParam(ComB.Name)
		If mvFondoGotFocus <> Nothing Then ComB.BackColor = mvFondoGotFocus
	End Sub
	Private Sub ComboBox_KeyPress(ByVal sender As System.Object, _
						ByVal e As System.Windows.Forms.KeyPressEventArgs)
		objControles.jlEnter(e, prSuPlantilla)
	End Sub
	''' <summary>
	''' Checks only when PermitirVacio was False. Blank or whitespace-only text cancels, which keeps
	''' focus here. With template "9", text for which jlVal returns 0 also cancels, so a required
	''' numeric field rejects zero.
	''' </summary>
	Private Sub ComboBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs)
        If prPermiteVacio = False Then
			If Trim(ComB.Text) = Nothing Then
				Beep()
				e.Cancel = True
			Else
                If prSuPlantilla = "9" Then
					Dim j As New Cadenas
					If j.jlVal(ComB.Text) = 0 Then
						Beep()
						e.Cancel = True
					End If
				End If
			End If
		End If
	End Sub
	Private Sub ComboBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If mvFondoNormal <> Nothing Then ComB.BackColor = mvFondoNormal
	End Sub

	''' <summary>
	''' CheckBox, DateTimePicker, ListBox and RadioButton keys reach jlEnter with an empty template,
	''' since no template is read for them.
	''' </summary>
	Private Sub CheckBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		objControles.jlEnter(e, "")
	End Sub

	Private Sub DateTimePicker_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		objControles.jlEnter(e, "")
	End Sub

	Public Sub ListBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		objControles.jlEnter(e, "")
	End Sub

	Private Sub RadioButton_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		objControles.jlEnter(e, "")
	End Sub
	
	Private Sub TextBox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
		TextB = CType(sender, TextBox)
        ObtenerOtrosParam(TextB.Name)
		If Not (TextB.Multiline) Then TextB.SelectAll()
		If mvFondoGotFocus <> Nothing Then TextB.BackColor = mvFondoGotFocus
	End Sub
	Private Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		If Not (TextB.Multiline) Then objControles.Teclas(e.KeyCode)
	End Sub
	Private Sub TextBox_KeyPress(ByVal sender As System.Object, _
						ByVal e As System.Windows.Forms.KeyPressEventArgs)
		' In a multiline box char code 13 is not passed to jlEnter and is left to the TextBox;
		' every other key goes through jlEnter with the focused control's template.
		If TextB.Multiline Then
			If Asc(e.KeyChar) <> 13 Then objControles.jlEnter(e, prSuPlantilla)
		Else
			objControles.jlEnter(e, prSuPlantilla)
		End If
	End Sub
	''' <summary>
	''' Reformats only when a mask was registered. With template "9" the text becomes jlVal's result
	''' formatted by the mask: if jlVal yields 5 and the mask is "0.00", the box shows "5.00".
	''' </summary>
	Private Sub TextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If prSuMascara <> Nothing Then
            Dim TextoTbx As String = TextB.Text
            If prSuPlantilla = "9" Then
                Dim j As New Cadenas
                TextoTbx = Format(j.jlVal(TextoTbx), prSuMascara)
            Else
                TextoTbx = Format(TextoTbx, "")
            End If
            TextB.Text = TextoTbx
        End If
        If mvFondoNormal <> Nothing Then TextB.BackColor = mvFondoNormal
	End Sub
	''' <summary>
	''' Same rules as ComboBox_Validating, but a disabled TextBox is never cancelled.
	''' </summary>
	Private Sub TextBox_Validating(ByVal sender As Object, _
						ByVal e As CancelEventArgs)
		If TextB.Enabled = True Then
			If prPermiteVacio = False Then
				If Trim(TextB.Text) = Nothing Then
					Beep()
					e.Cancel = True
				Else
                     If prSuPlantilla = "9" Then
						Dim j As New Cadenas
						If j.jlVal(TextB.Text) = 0 Then
							Beep()
							e.Cancel = True
						End If
					End If
				End If
			End If
		End If
	End Sub
    ''' <summary>
    ''' Read at focus time, so it may change after Crear. FondoNormal is also applied in Crear, and
    ''' TextBoxSinBorde only there, so both must be set before registering controls.
    ''' </summary>
    Private mvFondoGotFocus As Color
	Public WriteOnly Property FondoGotFocus() As Color
		Set(ByVal value As Color)
			mvFondoGotFocus = value
		End Set
	End Property
	Private mvFondoNormal As Color
	Public WriteOnly Property FondoNormal() As Color
		Set(ByVal value As Color)
			mvFondoNormal = value
		End Set
	End Property
    Private mvTextBoxSinBorde As Boolean = False
    Public WriteOnly Property TextBoxSinBorde() As Boolean
        Set(ByVal value As Boolean)
            mvTextBoxSinBorde = value
        End Set
    End Property

    Sub New()

    End Sub

    ''' <summary>
    ''' Asigna controles a los eventos para no tener que hacerlo con la propiedad
    ''' Handles de los mismos.
    ''' </summary>
    ''' <param name="unControl">El control al que se le asignan los eventos</param>
    ''' <param name="Plantilla">Cadena con los caracteres que están permitidos escribir 
    ''' "1" Solo numeros [0-9] 
    ''' "2" Letras y numeros con espacios
    ''' "9" Solo numeros [0-9]</param>
    ''' <param name="PermitirVacio">Indicador que sirve para hacer la validación 
    ''' y si es False la cancelará cuando el control esté vacío</param>
    ''' <remarks></remarks>
    Public Sub Crear(ByVal unControl As Control, Optional ByVal Plantilla As String = "", Optional ByVal PermitirVacio As Boolean = True, Optional ByVal Mascara As String = "")
        ' LNombre stays Nothing for a DateTimePicker or an unlisted control type, so no options
        ' are stored and Plantilla, PermitirVacio and Mascara are ignored for it.
        Dim LNombre As String = Nothing
        If TypeOf unControl Is TextBox Then
			' With i = Length, ReDim Preserve (i) gives one more slot and the control goes in the
			' last one. For example, an empty array becomes one slot at index 0. Registering the
			' same control twice attaches its handlers twice.
			i = unTextB.Length
			ReDim Preserve unTextB(i)
			unTextB(i) = unControl
			AddHandler unTextB(i).GotFocus, AddressOf TextBox_GotFocus
            AddHandler unTextB(i).KeyDown, AddressOf TextBox_KeyDown
			AddHandler unTextB(i).KeyPress, AddressOf TextBox_KeyPress
			AddHandler unTextB(i).LostFocus, AddressOf TextBox_LostFocus
			AddHandler unTextB(i).Validating, AddressOf TextBox_Validating
			LNombre = unControl.Name.ToLower
            If mvTextBoxSinBorde Then unTextB(i).BorderStyle = BorderStyle.None
            If mvFondoNormal <> Nothing Then
                unControl.BackColor = mvFondoNormal
            End If
        ElseIf TypeOf unControl Is CheckBox Then
            i = unChckB.Length
            ReDim Preserve unChckB(i)
            unChckB(i) = unControl
            AddHandler unChckB(i).KeyPress, AddressOf CheckBox_KeyPress
            LNombre = unControl.Name.ToLower
        ElseIf TypeOf unControl Is RadioButton Then
            i = unRadBt.Length
            ReDim Preserve unRadBt(i)
            unRadBt(i) = unControl
            AddHandler unRadBt(i).KeyPress, AddressOf RadioButton_KeyPress
            LNombre = unControl.Name.ToLower
        ElseIf TypeOf unControl Is ComboBox Then
            i = unCmbBx.Length
            ReDim Preserve unCmbBx(i)
            unCmbBx(i) = unControl
            AddHandler unCmbBx(i).GotFocus, AddressOf ComboBox_GotFocus
            AddHandler unCmbBx(i).KeyPress, AddressOf ComboBox_KeyPress
            AddHandler unCmbBx(i).Validating, AddressOf ComboBox_Validating
            AddHandler unCmbBx(i).LostFocus, AddressOf ComboBox_LostFocus
            LNombre = unControl.Name.ToLower
            If mvFondoNormal <> Nothing Then
                unControl.BackColor = mvFondoNormal
            End If
        ElseIf TypeOf unControl Is DateTimePicker Then
            i = unDtPck.Length
            ReDim Preserve unDtPck(i)
            unDtPck(i) = unControl
            AddHandler unDtPck(i).KeyPress, AddressOf DateTimePicker_KeyPress
        ElseIf TypeOf unControl Is ListBox Then
            i = unLisBx.Length
            ReDim Preserve unLisBx(i)
            unLisBx(i) = unControl
            AddHandler unLisBx(i).KeyPress, AddressOf ListBox_KeyPress
            LNombre = unControl.Name.ToLower
        End If
        If LNombre <> Nothing Then
            ' The index comes from prPlantilla.Length, so all four option arrays grow in step and
            ' entry i matches prNombres(i).
            i = prPlantilla.Length
            ReDim Preserve prNombres(i)
            ReDim Preserve prPlantilla(i)
            ReDim Preserve prPermitirVacio(i)
            ReDim Preserve prMascara(i)
            prNombres(i) = LNombre
            prPlantilla(i) = Plantilla
            prPermitirVacio(i) = PermitirVacio
            prMascara(i) = Mascara
        End If

    End Sub

End Class
