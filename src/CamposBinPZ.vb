Public Class CamposBinPZ
    ''' <summary>
    ''' Rebuilds a file from the rows whose key equals stArchivoRpt, appending the campoTexto chunks
    ''' in campoNumero order. Returns False if the query does not open or finds no rows, and then
    ''' writes no file.
    ''' </summary>
    Public Function ExtraeRPT(ByVal deBdD As BasesDD, ByVal stArchivoRpt As String, ByVal laConn As System.Data.Odbc.OdbcConnection, ByVal laTabla As String, ByVal campoLlave As String, ByVal campoNumero As String, ByVal campoTexto As String, ByVal enQueRuta As String, Optional ByVal conOtroNombre As String = Nothing) As Boolean
        ExtraeRPT = False
        Dim laConsulta As System.Data.Odbc.OdbcDataReader = Nothing
        Try
            ' Quotes in the key are doubled for the SQL literal.
            If deBdD.AbrirConsulta(laConsulta, laConn, (laTabla & " WHERE " & campoLlave & " = '" & Replace(stArchivoRpt, "'", "''") & "' ORDER BY " & campoNumero), "*") Then
                Dim vlTmpRpt As String
                If Right(enQueRuta, 1) <> "\" Then enQueRuta &= "\"
                ' A string compared with Nothing is also equal when empty, so "" falls back to the
                ' stored name too.
                If conOtroNombre = Nothing Then conOtroNombre = stArchivoRpt
                conOtroNombre = enQueRuta & conOtroNombre
                vlTmpRpt = enQueRuta & "TmpRpt_.bnr"
                If IO.File.Exists(conOtroNombre) Then IO.File.Delete(conOtroNombre)
                ' Creating and closing the file empties it, so the appends below start at zero bytes.
                Dim vlRpt As New IO.FileStream(conOtroNombre, IO.FileMode.Create)
                vlRpt.Close()
                While laConsulta.Read
                    deBdD.ExtraerArchivoBLOB(laConsulta.Item(campoTexto), vlTmpRpt)
                    Dim vlTmpAry As Byte() = My.Computer.FileSystem.ReadAllBytes(vlTmpRpt)
                    My.Computer.FileSystem.WriteAllBytes(conOtroNombre, vlTmpAry, True)
                    System.Windows.Forms.Application.DoEvents()
                End While
                If IO.File.Exists(vlTmpRpt) Then IO.File.Delete(vlTmpRpt)
                ExtraeRPT = IO.File.Exists(conOtroNombre)
            End If
        Finally
            ' Closed on every path, also when a chunk fails to be extracted.
            If laConsulta IsNot Nothing Then laConsulta.Close()
        End Try
    End Function

End Class
