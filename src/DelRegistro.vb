' Looks up an installed program's registry entry and reads or writes its values. BuscarRegistroP0W
' scans the subkeys under HKEY_LOCAL_MACHINE\SOFTWARE\Dicom for one whose Ruta value matches a
' path, and keeps that subkey in p0wSubllave. DatosP0W and GuardaDatosP0W then read and write
' values in that subkey, so the search must run before them. GrabarCadena is the general writer:
' it creates the key in whichever hive the Direcs value selects.
Imports Microsoft.Win32

Public Class DelRegistro
    Private stRutaRaiz As String = "SOFTWARE\Dicom"
    ''' <summary>
    ''' Shared between calls. A successful search sets it, each search clears it at the start, and
    ''' it stays Nothing when no subkey matches.
    ''' </summary>
    Private p0wSubllave As String

    Public Enum Direcs As Byte
        CLASSES_ROOT
        CURRENT_USER
        LOCAL_MACHINE
        USERS
        CURRENT_CONFIG
    End Enum
    Public Property SubLlaveP0W() As String
        Get
            Return p0wSubllave
        End Get
        Set(ByVal value As String)
            p0wSubllave = value
        End Set
    End Property
    Public Function BuscarRegistroP0W(ByVal stRutaPrograma As String) As String
        Dim stResultado As String = Nothing
        Dim RegistroP0W As RegistryKey = Nothing
        Dim stSubllaves() As String

        'Establecer valor 
        p0wSubllave = Nothing
        ' Clearing first means a failed search also disables DatosP0W and GuardaDatosP0W. If the
        ' root key is missing, OpenSubKey gives Nothing, the next call throws, and the outer Catch
        ' leaves the result as Nothing.
        RegistroP0W = Registry.LocalMachine.OpenSubKey(stRutaRaiz)
        Try
            stSubllaves = RegistroP0W.GetSubKeyNames()
            For i As Int16 = 0 To UBound(stSubllaves)
                Dim stSubllave As String = stRutaRaiz & "\" & stSubllaves(i)
                Dim RegistroP0W2 As RegistryKey = Registry.LocalMachine.OpenSubKey(stSubllave)
                Try
                    ' The whole path is compared without regard to case. A subkey with no Ruta
                    ' value throws here and is skipped, and the first match ends the loop.
                    If (RegistroP0W2.GetValue("Ruta").ToString().ToLower = stRutaPrograma.ToLower) Then
                        p0wSubllave = stSubllave
                        stResultado = p0wSubllave
                        Exit For
                    End If
                Catch ex As Exception

                Finally
                    If RegistroP0W2 IsNot Nothing Then RegistroP0W2.Close()
                End Try
            Next
        Catch ex As Exception

        End Try
        If RegistroP0W IsNot Nothing Then RegistroP0W.Close()
        Return stResultado
    End Function
    Public Function DatosP0W(ByVal stDato As String) As String
        Dim stValor As String = Nothing

        ' In VB, comparing a string with Nothing also matches the empty string, so an empty subkey
        ' counts as unset.
        If p0wSubllave <> Nothing Then

            Dim RegistroP0W As RegistryKey = Registry.LocalMachine.OpenSubKey(p0wSubllave)
            Try

                ' A missing value throws on ToString and comes back as Nothing.
                stValor = RegistroP0W.GetValue(stDato).ToString
            Catch ex As Exception

            End Try
            If RegistroP0W IsNot Nothing Then RegistroP0W.Close()
        End If
        Return stValor

    End Function

    ''' <summary>
    ''' CreateSubKey opens the key, or creates it along with any missing parents. CURRENT_CONFIG is
    ''' reached through the Else branch.
    ''' </summary>
    Public Sub GrabarCadena(ByVal stRuta As String, ByVal stValorRegistro As String, ByVal stDato As String, Optional ByVal byDireccion As Direcs = Direcs.CURRENT_USER)
        Dim rk As RegistryKey = Nothing
        If byDireccion = Direcs.CLASSES_ROOT Then
            rk = Registry.ClassesRoot.CreateSubKey(stRuta)
        ElseIf byDireccion = Direcs.CURRENT_USER Then
            rk = Registry.CurrentUser.CreateSubKey(stRuta)
        ElseIf byDireccion = Direcs.LOCAL_MACHINE Then
            rk = Registry.LocalMachine.CreateSubKey(stRuta)
        ElseIf byDireccion = Direcs.USERS Then
            rk = Registry.Users.CreateSubKey(stRuta)
        Else
            rk = Registry.CurrentConfig.CreateSubKey(stRuta)
        End If

        Try
            ' An unset value, such as an empty password, is written empty.
            rk.SetValue(stValorRegistro, stDato & "")
        Catch ex As Exception
            MsgBox("Error " & ex.Message)
        End Try
        rk.Close()
    End Sub
    Public Sub GuardaDatosP0W(ByVal stDato As String, ByVal stValor As String)

        If p0wSubllave <> Nothing Then
            ' Writes to the same HKEY_LOCAL_MACHINE subkey that the search found.
            GrabarCadena(p0wSubllave, stDato, stValor, Direcs.LOCAL_MACHINE)
        End If
    End Sub


End Class
