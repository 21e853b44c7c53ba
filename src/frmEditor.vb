''' <summary>
''' Shows the text of pbArchivoAeditar in artEditor when loaded and writes the box back to that file
''' only on Aceptar, which also sets pbAceptado; closing any other way leaves the file untouched and
''' pbAceptado False.
''' </summary>
Public Class frmEditor
    Public pbArchivoAeditar As String   'Archivo cuyo texto se edita y se graba al aceptar
    Public pbAceptado As Boolean = False

    Private Sub frmEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If HayArchivo_(pbArchivoAeditar) Then artEditor.Text = IO.File.ReadAllText(pbArchivoAeditar)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' With no file name the text is not saved, yet the window still counts as accepted.
        If pbArchivoAeditar <> Nothing Then IO.File.WriteAllText(pbArchivoAeditar, artEditor.Text)
        pbAceptado = True
        Close()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Close()
    End Sub
End Class
