' Stand-in del servidor de actualizaciones que consulta el lanzador; no es el servidor real.
' Uso: UpdateServer.exe [puerto (8888)] [ruta del AplicativoSEC.exe que sirve el FTP].
' Escucha en 127.0.0.1, también con el nombre cytelor.com.ar que el proxy pone en Host.
' /ultimoversion responde "rspmsj" y la versión de archivo de ese AplicativoSEC.exe; otra ruta, 404.
' Escribe una línea por pedido: método, ruta, cabecera Via (la agrega el proxy) y cuerpo.

Module Program
    Sub Main(args As String())
        Dim puerto As String = If(args.Length > 0, args(0), "8888")
        Dim exe As String = If(args.Length > 1, args(1), "AplicativoSEC.exe")
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & puerto & "/")
        listener.Prefixes.Add("http://cytelor.com.ar:" & puerto & "/")
        listener.Start()
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Dim cuerpo As String = New IO.StreamReader(ctx.Request.InputStream).ReadToEnd()
            Console.WriteLine("{0} {1} via={2} {3}", ctx.Request.HttpMethod, ctx.Request.Url.AbsolutePath, ctx.Request.Headers("Via"), cuerpo)
            Dim respuesta As String = ""
            If ctx.Request.Url.AbsolutePath = "/ultimoversion" Then
                respuesta = "rspmsj" & FileVersionInfo.GetVersionInfo(exe).FileVersion
            Else
                ctx.Response.StatusCode = 404
            End If
            Dim datos As Byte() = Text.Encoding.ASCII.GetBytes(respuesta)
            ctx.Response.OutputStream.Write(datos, 0, datos.Length)
            ctx.Response.Close()
        Loop
    End Sub
End Module
