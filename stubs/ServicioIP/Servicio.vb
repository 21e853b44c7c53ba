' Stand-in for the public-IP service that Equipo.IPpublica asks (http://servicio.example/ip/ip.php).
' It answers that path with the caller's address. A hosts entry points servicio.example at this
' machine, and setup.sh starts it.
Module Servicio
    Sub Main()
        Dim Oyente As New System.Net.HttpListener
        Oyente.Prefixes.Add("http://*:80/ip/")
        Oyente.Start()
        Do
            Dim Contexto As System.Net.HttpListenerContext = Oyente.GetContext()
            If Contexto.Request.Url.AbsolutePath = "/ip/ip.php" Then
                Dim Respuesta() As Byte = System.Text.Encoding.ASCII.GetBytes(Contexto.Request.RemoteEndPoint.Address.ToString)
                Contexto.Response.OutputStream.Write(Respuesta, 0, Respuesta.Length)
            Else
                Contexto.Response.StatusCode = 404
            End If
            Contexto.Response.Close()
        Loop
    End Sub
End Module
