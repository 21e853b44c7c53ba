''' <summary>
''' Checks a typed user and password against the usuarios table and, on a match, copies that row
''' into deAU so the code that showed the form can read who entered. deBdD and deAU must be set
''' before the form is shown, because the click uses deAU both for the WHERE text and for the column
''' expressions. After each click, whether deAU.objUsuario holds a value decides between warning and
''' closing.
''' </summary>
Public Class frmLoginFlat
    Public pbLogotipo As String       'Ruta de la imagen del logotipo
    Public deBdD As BasesDD           'Conexión donde está la tabla usuarios
    Public deAU As AuxiliarUsuarios   'Expresiones de los campos y datos del usuario que entra

    Private Sub frmLoginFlat_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If HayArchivo_(pbLogotipo) Then picLogotipo.Image = Image.FromFile(pbLogotipo)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim cnn As New Odbc.OdbcConnection
        Dim Registro As DataRow = Nothing
        If deBdD.AbrirBdD(cnn, deBdD) Then
            ' The fields read below (Usuario, Nombre, Codigo, Modulos, MasDatos) must be the names
            ' these deAU expressions give. The row is accepted only when one is found and its
            ' Codigo equals the typed password exactly, case included, so "Secreta" is refused
            ' where "secreta" enters.
            If deBdD.AbrirDataRow(cnn, Registro, "usuarios WHERE " & deAU.BusquedaUsuario(UsernameTextBox.Text.Trim),
                                  "Id, ColorFondo, FondoControles, FormatoNormal, " & deAU.LeeUsuario & ", " & deAU.LeeNombre & ", " &
                                  deAU.LeePassword & ", " & deAU.LeeModulos & ", " & deAU.LeeMasDatos) AndAlso
               Registro("Codigo").ToString = PasswordTextBox.Text Then
                With deAU
                    .objUsuario = Registro("Usuario").ToString
                    .objNombre = Registro("Nombre").ToString
                    .objPassword = Registro("Codigo").ToString
                    .objModulos = Registro("Modulos").ToString
                    .objMasDatos = Registro("MasDatos").ToString
                    .objIdUsuario = Registro("Id")
                    .objColorFondo = Registro("ColorFondo")
                    .objFondoControles = Registro("FondoControles")
                    .objFormatoNormal = Registro("FormatoNormal")
                End With
            End If
        End If
        ' Runs on every path, whether the open failed, no row matched or the password differed.
        deBdD.CerrarBdD(cnn)
        ' Left at Nothing by a failed attempt, so the form stays open for another try after the
        ' "Acceso" warning.
        If deAU.objUsuario = Nothing Then
            MsgBox("El usuario o la contraseña no son correctos", MsgBoxStyle.Exclamation, "Acceso")
            PasswordTextBox.Focus()
        Else
            Close()
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Close()
    End Sub
End Class
