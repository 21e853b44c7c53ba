''' <summary>
''' Settings for one grid column. Longitud is a Byte, so it holds 0 to 255.
''' </summary>
Friend Class clsColumnasGrid
    Public Columna As Short
    Public TipoControl As Short
    Public Plantilla As String
    Public Longitud As Byte
    Public Formato As String
    Public FormatoFecha As String
    Public Mascara As String
    Public Validador As String
    Public ShiftF1 As String
    Public LlenarCombos As String
    'Tamaño fuente para los controles checked en el grid 
    Public TamañoFuenteCheckBox As Single
    Public DespuesDeEditar As String
End Class
