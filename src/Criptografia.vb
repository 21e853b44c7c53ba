''' <summary>
''' Encodes and decodes text in two ways. Encripta and Desencripta hand the text to DEncriptar with
''' a direction flag, while EncriptaPZ and DesEncriptaPZ go through ConvierteFromPZ with a table
''' number. The PZ pair only undo each other when both use the same byNo, since byNo picks the shift
''' table. AsignarCodecs copies four strings onto the given AuxiliarUsuarios and takes no part in
''' the conversions.
''' </summary>
Public Class Criptografia

    Public Sub AsignarCodecs(ByRef deAuxUs As AuxiliarUsuarios, ByVal CodecUsuario As String, ByVal CodecNombre As String, ByVal CodecPassword As String,
                             ByVal CodecModulos As String)
        With deAuxUs
            .CodecUsuario = CodecUsuario
            .CodecNombre = CodecNombre
            .CodecPassword = CodecPassword
            .CodecModulos = CodecModulos
        End With
    End Sub

    Public Function Desencripta(ByVal stCadena As String) As String
        Desencripta = DEncriptar(stCadena, False, True)
    End Function

    Public Function DesEncriptaPZ(ByVal sTexto As String, ByVal byNo As Byte) As String
        DesEncriptaPZ = ConvierteFromPZ(sTexto, byNo, False)
    End Function

    Public Function Encripta(ByVal stCadena As String) As String
        Encripta = DEncriptar(stCadena, True, True)
    End Function

    Public Function EncriptaPZ(ByVal sTexto As String, ByVal byNo As Byte) As String
        EncriptaPZ = ConvierteFromPZ(sTexto, byNo, True)
    End Function

    ''' <summary>
    ''' Each character's code is shifted by one entry of the 10-entry table chosen by byNo, added
    ''' when encoding and subtracted when decoding. byNo 1 to 5 each have a branch, and any other
    ''' value takes the last one.
    ''' </summary>
    Private Function ConvierteFromPZ(ByVal sTexto As String, ByVal byNo As Byte, ByVal blEncripta As Boolean) As String
        Dim Clave(10) As Byte, I As Integer
        Dim nactual As String = Nothing, Cont As Integer, StNuevo As String = Nothing

        If byNo = 1 Then
            Clave(1) = 0 : Clave(2) = 0 : Clave(3) = 0 : Clave(4) = 0 : Clave(5) = 0
            Clave(6) = 0 : Clave(7) = 0 : Clave(8) = 0 : Clave(9) = 0 : Clave(10) = 0
        ElseIf byNo = 2 Then
            Clave(1) = 0 : Clave(2) = 0 : Clave(3) = 0 : Clave(4) = 0 : Clave(5) = 0
            Clave(6) = 0 : Clave(7) = 0 : Clave(8) = 0 : Clave(9) = 0 : Clave(10) = 0
        ElseIf byNo = 3 Then
            Clave(1) = 0 : Clave(2) = 0 : Clave(3) = 0 : Clave(4) = 0 : Clave(5) = 0
            Clave(6) = 0 : Clave(7) = 0 : Clave(8) = 0 : Clave(9) = 0 : Clave(10) = 0
        ElseIf byNo = 4 Then
            Clave(1) = 0 : Clave(2) = 0 : Clave(3) = 0 : Clave(4) = 0 : Clave(5) = 0
            Clave(6) = 0 : Clave(7) = 0 : Clave(8) = 0 : Clave(9) = 0 : Clave(10) = 0
        ElseIf byNo = 5 Then
            Clave(1) = 0 : Clave(2) = 0 : Clave(3) = 0 : Clave(4) = 0 : Clave(5) = 0
            Clave(6) = 0 : Clave(7) = 0 : Clave(8) = 0 : Clave(9) = 0 : Clave(10) = 0
        Else
            Clave(1) = 0 : Clave(2) = 0 : Clave(3) = 0 : Clave(4) = 0 : Clave(5) = 0
            Clave(6) = 0 : Clave(7) = 0 : Clave(8) = 0 : Clave(9) = 0 : Clave(10) = 0
        End If

        Cont = 1
        For I = 1 To Len(sTexto)
            nactual = Mid(sTexto, I, 1)
            If blEncripta Then
                nactual = Chr(Asc(nactual) + Clave(Cont)) ' Representación de Caracter
                ' Any encoded backslash is stored as Chr(192), so encoded text holds no backslash.
                If Asc(nactual) = 92 Then nactual = Chr(192) ' Codigo Reservado para no dejar el backslash
            Else
                ' Chr(192) is turned back into a backslash before the shift is undone, mirroring
                ' the encoding step.
                If Asc(nactual) = 192 Then nactual = "\" ' Detectar Código Reservado por Backslash
                nactual = Chr(Asc(nactual) - Clave(Cont))
            End If
            StNuevo = StNuevo & nactual
            Cont = Cont + 1
            ' Table positions cycle from 1 to 10, so the 11th character uses the same entry as the
            ' 1st; Clave(0) is never read.
            If Cont > 10 Then Cont = 1
        Next
        Return StNuevo
    End Function
End Class
