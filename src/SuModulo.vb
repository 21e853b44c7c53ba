''' <summary>
''' Helpers shared by the library's classes: the reversible encoding of what the program stores
''' (INI connection data, electronic access file), file checks and numeric reading.
''' </summary>
Public Module SuModulo
    'Desplazamientos que se repiten sobre la cadena, como en Criptografia.ConvierteFromPZ
    Private ReadOnly Clave() As Byte = {7, 3, 9, 5, 1, 8, 2, 6, 4, 10}

    ''' <summary>
    ''' Encodes (blEncriptar True) or decodes a text. With blParaINI True the result is a line of
    ''' hexadecimal digits, safe in an INI file; with False each character in 32-126 is shifted
    ''' within that range and any other character stays, so the length is kept.
    ''' Nothing or "" gives "".
    ''' </summary>
    Public Function DEncriptar(ByVal stCadena As String, ByVal blEncriptar As Boolean, ByVal blParaINI As Boolean) As String
        If stCadena = Nothing Then Return ""
        Dim Sentido As Integer = IIf(blEncriptar, 1, -1)
        If blParaINI Then
            Dim Bytes() As Byte
            If blEncriptar Then
                Bytes = System.Text.Encoding.UTF8.GetBytes(stCadena)
            Else
                ReDim Bytes(Len(stCadena) \ 2 - 1)
                For I As Integer = 0 To Bytes.Length - 1
                    Bytes(I) = Convert.ToByte(Mid(stCadena, I * 2 + 1, 2), 16)
                Next
            End If
            For I As Integer = 0 To Bytes.Length - 1
                Bytes(I) = (Bytes(I) + Sentido * Clave(I Mod Clave.Length) + 256) Mod 256
            Next
            If Not blEncriptar Then Return System.Text.Encoding.UTF8.GetString(Bytes)
            Return BitConverter.ToString(Bytes).Replace("-", "")
        End If
        Dim StNuevo As New System.Text.StringBuilder
        For I As Integer = 0 To Len(stCadena) - 1
            Dim Codigo As Integer = AscW(stCadena.Chars(I))
            If Codigo >= 32 And Codigo <= 126 Then
                Codigo = (Codigo - 32 + Sentido * Clave(I Mod Clave.Length) + 95) Mod 95 + 32
            End If
            StNuevo.Append(ChrW(Codigo))
        Next
        Return StNuevo.ToString
    End Function

    ''' <summary>
    ''' True when the file exists; False for Nothing or "".
    ''' </summary>
    Public Function HayArchivo_(ByVal stArchivo As String) As Boolean
        Return stArchivo <> Nothing AndAlso IO.File.Exists(stArchivo)
    End Function

    Public Function jlVal_(ByVal stCantidad As String) As Double
        Return New Cadenas().jlVal(stCantidad)
    End Function
End Module
