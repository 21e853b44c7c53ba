' Reads machine details: the public IP address as text from a web service, the millisecond part of
' the system clock through kernel32, and a volume serial number through WMI. IPpublica and SerieDD
' swallow any exception and return Nothing instead.
Imports System.Management
Imports System.Runtime.InteropServices

Public Class Equipo
    <StructLayout(LayoutKind.Sequential)> _
Public Structure SYSTEMTIME
        Public wYear As Short
        Public wMonth As Short
        Public wDayOfWeek As Short
        Public wDay As Short
        Public wHour As Short
        Public wMinute As Short
        Public wSecond As Short
        Public wMilliseconds As Short
    End Structure
    Declare Sub GetSystemTime Lib "kernel32" (ByRef lpSystemTime As SYSTEMTIME)

    Public Function IPpublica() As String
        Dim iP As String = Nothing
        Try
            Dim descargarHtml As New System.Net.WebClient
            iP = descargarHtml.DownloadString("http://servicio.example/ip/ip.php")
        Catch ex As Exception
        End Try
        Return iP
    End Function

    Public Function MiliSegundos() As Integer
        Dim Tim As SYSTEMTIME
        ' GetSystemTime fills the structure with UTC time, and only its 0-999 millisecond field is
        ' returned.
        GetSystemTime(Tim)
        Return Tim.wMilliseconds
    End Function

    Public Function SerieDD(ByVal Unidad As String) As String 'Retorna el numero de serie de la unidad de disco duro 
        Dim stSerie As String = Nothing
        Unidad = Trim(Microsoft.VisualBasic.Left(UCase(Unidad), 1))
        ' An empty or blank argument falls back to the application folder's drive letter, or to C
        ' when that path starts with a backslash.
        If Unidad = Nothing Then 'Se verifica la el primer caracter valido de la unidad
            Unidad = Microsoft.VisualBasic.Left(My.Application.Info.DirectoryPath, 1)
            If Unidad = "\" Then
                Unidad = "C"
            End If
        End If
        Try
            ' For drive D this builds the WMI path Win32_LogicalDisk.DeviceId='D:'.
            Dim Vol As New ManagementObject("Win32_LogicalDisk.DeviceId='" & Unidad & ":'")
            stSerie = Vol("VolumeSerialNumber")
        Catch ex As Exception
        End Try

        Return stSerie
    End Function

End Class
