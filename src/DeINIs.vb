Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileSystem

''' <summary>
''' Reads and writes INI entries through the ANSI Win32 profile-string functions, and scans a file's
''' lines to test whether a section or key exists.
''' </summary>
Public Class DeINIs

    'API de Windows para lectura de INIS
    ' Only the returned text is copied back: an input copied back is cut at its character count,
    ' which breaks a non-ASCII section or key such as "Conexión" under Mono.
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String,
                                        <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String,
                                        <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String,
                                        ByVal lpReturnedString As String,
                                        ByVal nSize As Integer,
                                        <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String,
                                        <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String,
                                        <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String,
                                        <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Changes the caller's own variables, since all three are ByRef. It trims them and strips
    ''' brackets, so "[Datos]" and "Datos" name the same section. It adds ".ini" when the file name
    ''' has no dot.
    ''' </summary>
    Private Sub TrataDatos(ByRef stSeccion As String, ByRef stDatoLlave As String, ByRef stArchivo As String)
        stSeccion = Trim(stSeccion)
        stDatoLlave = Trim(stDatoLlave)
        stArchivo = Trim(stArchivo)
        stSeccion = Replace(stSeccion, "[", Nothing)
        stSeccion = Replace(stSeccion, "]", Nothing)
        If InStr(stArchivo, ".") = 0 Then stArchivo = stArchivo & ".ini"
    End Sub

    Public Sub EscribeIni(ByRef stSeccion As String, ByRef stDatoLlave As String, ByVal stValor As String, ByRef stArchivo As String)
        TrataDatos(stSeccion, stDatoLlave, stArchivo)
        ' An empty value is stored as two single quotes, which LeeIni reads back as Nothing, so
        ' LeerInicialesDelIni then treats the key as missing.
        If stValor = Nothing Then stValor = "''"
        WritePrivateProfileString(stSeccion, stDatoLlave, stValor, stArchivo)
    End Sub

    ''' <summary>
    ''' A section line must equal "[Seccion]" exactly apart from case, with no surrounding spaces.
    ''' With a key, lines are scanned until the next line starting with "[", comparing the trimmed
    ''' text before the first "=". Only the first matching section is examined, and FileOpen raises
    ''' an error if the file is missing.
    ''' </summary>
    Public Function ExisteSeccionOllave(ByVal ArchivoINI As String, ByVal Seccion As String, Optional ByVal Llave As String = "") As Boolean
        Dim stResultado As String, Existe As Boolean = False
        Seccion = Replace(Seccion, "[", Nothing)
        Seccion = Replace(Seccion, "]", Nothing)
        Dim intFile As Short = FreeFile()
        FileOpen(intFile, ArchivoINI, OpenMode.Input)
        Do Until EOF(intFile)
            stResultado = LineInput(intFile)
            If LCase(stResultado) = LCase("[" & Seccion & "]") Then
                If Trim(Llave) = Nothing Then
                    Existe = True
                    Exit Do
                Else
                    Do Until EOF(intFile)
                        stResultado = LineInput(intFile)
                        If Left(stResultado, 1) = "[" Then
                            Exit Do
                        Else
                            Dim inIgual As Integer = InStr(stResultado, "=")
                            If inIgual > 0 Then
                                stResultado = Trim(Left(stResultado, inIgual - 1))
                                If LCase(stResultado) = LCase(Llave) Then
                                    Existe = True
                                    Exit Do
                                End If
                            End If
                        End If
                    Loop
                End If
                Exit Do
            End If
        Loop
        FileClose(intFile)
        Return Existe
    End Function

    Public Function LeeIni(ByRef stSeccion As String, ByRef stDatoLlave As String, ByRef stArchivo As String) As String
        Dim nuTamano As Integer, stTexto As String
        TrataDatos(stSeccion, stDatoLlave, stArchivo)
        ' The API writes into a buffer of 255 NUL characters and returns how many characters it
        ' copied.
        stTexto = New String(Chr(0), 255)
        nuTamano = GetPrivateProfileString(stSeccion, stDatoLlave, "", stTexto, 255, stArchivo)
        ' A zero count, such as a missing key with the empty default, returns Nothing.
        If nuTamano Then
            stTexto = Left$(stTexto, nuTamano)
        Else
            stTexto = Nothing
        End If
        If Left(stTexto, 1) = Chr(0) Then stTexto = Nothing
        If stTexto = "''" Then stTexto = Nothing
        Return stTexto
    End Function

    ''' <summary>
    ''' Returns the stored value. On a missing or empty key it writes stDefault to the file and
    ''' returns it, so defaults are added on first use; LeerTamañosDGV relies on this with the
    ''' current widths.
    ''' </summary>
    Public Function LeerInicialesDelIni(ByVal stSeccion As String, ByVal stDato As String, ByVal stDefault As String, ByVal stArchivoIni As String) As String
        Dim stValor As String
        stValor = LeeIni(stSeccion, stDato, stArchivoIni)
        If stValor = Nothing Then
            EscribeIni(stSeccion, stDato, stDefault, stArchivoIni)
            stValor = stDefault
        End If
        Return stValor
    End Function
End Class
