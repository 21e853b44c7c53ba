''' <summary>
''' Runs a modal text-editing dialog set up through write-only properties. EditarTexto builds a
''' frmEditor and gives it the custom frame from deFormularios. When a configuration file is set, it
''' restores the dialog's saved position. It preloads Contenido and the file name, then shows the
''' dialog, owned by FormularioPadre if one is given. After the dialog closes, Contenido takes the
''' edited text only when the dialog reports acceptance; the window position is then saved and the
''' form disposed before the result is returned.
''' </summary>
Public Class EdicionTexto
    Private mvFondoTitulo As Color
    Private mvFondoVentana As Color
    Private mvLetrasTitulo As Color
    Private frmPadre As Form = Nothing
    Private mvArchivoConfig As String = Nothing
    Private mvContenido As String = Nothing
    Private mvArchivoAeditar As String = Nothing
    Public WriteOnly Property ArchivoConfiguracion() As String
        Set(ByVal value As String)
            mvArchivoConfig = value
        End Set
    End Property
    Public WriteOnly Property ArchivoAEditar() As String
        Set(ByVal value As String)
            mvArchivoAeditar = value
        End Set
    End Property
    Public Property Contenido() As String
        Get
            Return mvContenido
        End Get
        Set(ByVal value As String)
            mvContenido = value
        End Set
    End Property
    Public WriteOnly Property FondoTitulo() As Color
        Set(ByVal value As Color)
            mvFondoTitulo = value
        End Set
    End Property
    Public WriteOnly Property FondoVentana() As Color
        Set(ByVal value As Color)
            mvFondoVentana = value
        End Set
    End Property
    Public WriteOnly Property FormularioPadre() As Form
        Set(ByVal value As Form)
            frmPadre = value
        End Set
    End Property
    Public WriteOnly Property LetrasTitulo() As Color
        Set(ByVal value As Color)
            mvLetrasTitulo = value
        End Set
    End Property
    Public Function EditarTexto() As Boolean
        Dim frmDes As New frmEditor
        Dim edres As Boolean
        Dim Bordeador As New deFormularios

        'Bloque de bordes al formulario
        With frmDes
            With Bordeador
                .Formulario = frmDes
                .Botones = False
                If Not IsNothing(mvFondoTitulo) Then .FondoTitulo = System.Drawing.ColorTranslator.ToWin32(mvFondoTitulo)
                'Bloque para bordes

                .BordeFormulario()
                If Not mvArchivoConfig = Nothing Then .LeerCoordenadas(frmDes, mvArchivoConfig)
                'Bloque para bordes
            End With
        End With

        ' In VB, comparing a string with Nothing also matches the empty string, so empty content
        ' or an empty file name is not passed to the editor.
        If Not mvContenido = Nothing Then frmDes.artEditor.Text = mvContenido
        If Not mvArchivoAeditar = Nothing Then frmDes.pbArchivoAeditar = mvArchivoAeditar

        'Muestra la forma
        If IsNothing(frmPadre) Then
            frmDes.ShowDialog()
        Else
            frmDes.ShowDialog(frmPadre)
        End If

        'Lee los resultados
        edres = frmDes.pbAceptado
        ' On cancel, Contenido keeps the value it had before the call.
        If edres Then
            mvContenido = frmDes.artEditor.Text
        End If

        'PERMITE GRABAR LAS COORDENADAS DEL FORMULARIO EN UN ARCHIVO
        If Not mvArchivoConfig = Nothing Then Bordeador.GrabarCoordenadas(frmDes, mvArchivoConfig)
        ' Disposal comes after GrabarCoordenadas, which reads the closed form's bounds and window
        ' state.
        frmDes.Dispose()
        frmDes = Nothing
        ' Gives activation back to the owner form.
        If Not IsNothing(frmPadre) Then frmPadre.Activate()

        Return edres
    End Function
End Class
