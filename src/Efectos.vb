Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Public Class Efectos
    ''' <summary>
    ''' Returns a GDI region handle; RedondearBordes turns it into a Region.
    ''' </summary>
    Private Declare Function CreateRoundRectRgn Lib "Gdi32.dll" (ByVal nLeftRect As Int32, ByVal nTopRect As Int32, ByVal nRightRect As Int32, ByVal nBottomRect As Int32, ByVal nWidthEllipse As Int32, ByVal nHeightEllipse As Int32) As IntPtr
    Private Declare Function DeleteObject Lib "Gdi32.dll" (ByVal hObject As IntPtr) As Boolean

    ''' <summary>
    ''' The MDI client area is its own MdiClient control, so setting only the form's BackColor would
    ''' not colour it.
    ''' </summary>
    Public Sub ColorDeFondoMDI(ByVal frmMDI As Form, ByVal Colorete As Color)
        ' ---------------------------------------------------------------------------------------------------------------
        ' Proposito:        Cambia el Color de Fondo de un Formulario MDI
        ' Devuelve:         Nada
        ' Recibe:           frmMDI      Objeto Formulario MDI
        '                   Colorete    Color
        ' Dependencias:     Ninguna
        ' Fecha:            Enero 14/2004
        ' ---------------------------------------------------------------------------------------------------------------
        Dim Contenedor As Control
        For Each Contenedor In frmMDI.Controls
            Try
                ' Any other control fails the cast and is skipped.
                CType(Contenedor, MdiClient).BackColor = Colorete
            Catch eX As InvalidCastException
            End Try
        Next
        frmMDI.BackColor = Colorete
    End Sub

    ''' <summary>
    ''' Objeto is late bound, so Width and Height are looked up at run time; any error, including a
    ''' missing member, is swallowed and nothing is painted.
    ''' </summary>
    Public Sub Degradado(ByVal Objeto As Object, ByVal e As PaintEventArgs, ByVal ColorInicial As System.Drawing.Color, _
        ByVal ColorFinal As System.Drawing.Color, ByVal Direccion As LinearGradientMode)
        Try
            Dim Grafico As System.Drawing.Graphics = e.Graphics
            Dim GradBrush As LinearGradientBrush
            Dim Guia As New Pen(Color.Navy, 1)
            Dim Area As New Rectangle(0, 0, Objeto.Width, Objeto.Height)

            GradBrush = New LinearGradientBrush(Area, ColorInicial, ColorFinal, Direccion)
            Grafico.FillRectangle(GradBrush, Area)
            Grafico.DrawRectangle(Guia, Area)

            ' The Graphics belongs to the paint event: disposing it here broke the painting of the
            ' transparent controls that follow (MsgBoxJL's message and icon).
            Guia.Dispose()
            GradBrush.Dispose()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The region runs from 0,0 to Ancho,Alto, and the Factor values set the corner ellipse size.
    ''' For example, 200,100,20,20 gives a 200x100 shape with 10-pixel corner radii. Short limits
    ''' each value to 32767.
    ''' </summary>
    Public Function RedondearBordes(ByVal Ancho As Short, ByVal Alto As Short, ByVal FactorAncho As Short, ByVal FactorAlto As Short) As Region
        ' FromHrgn copies the region, so the handle is deleted after it.
        Dim hRegion As IntPtr = CreateRoundRectRgn(0, 0, Ancho, Alto, FactorAncho, FactorAlto)
        RedondearBordes = Region.FromHrgn(hRegion)
        DeleteObject(hRegion)
    End Function
End Class
