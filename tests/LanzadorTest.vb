' Los trabajos del lanzador contra los stand-ins de stubs/ (stubs/servers start antes de las pruebas).
Public Class LanzadorTest
    ''' <summary>
    ''' Shared folder whose update.log and ftp.log PedidosDurante reads; Servido is the
    ''' AplicativoSEC.exe that downloaded copies are compared against byte by byte.
    ''' </summary>
    Private Const Stubs As String = "/tmp/zuwerfen-stubs/"
    Private Const Servido As String = Stubs & "ftp/AplicativoSEC.exe"
    ''' <summary>
    ''' Passed as conexion, it replaces the copied ConectaSEC-Pna.xml so requests go through the
    ''' proxy on port 8899 with this user and password.
    ''' </summary>
    Private Const ConProxy As String = "<ConectionData><name><proxy>http://127.0.0.1:8899</proxy>" &
        "<Credentials_usr>lanzador</Credentials_usr><Credentials_pass>clave</Credentials_pass></name></ConectionData>"

    ' Copia el lanzador a una carpeta propia (con el AplicativoSEC.exe dado) y lo inicia allí como su usuario.
    Private Function Iniciar(carpeta As String, cytelorDir As String, aplicativo As String, Optional conexion As String = Nothing) As Process
        Directory.CreateDirectory(carpeta)
        Dim origen As String = AppDomain.CurrentDomain.BaseDirectory
        For Each archivo In Directory.GetFiles(origen, "System.*.dll").Concat({Path.Combine(origen, "Zuwerfen.exe"), Path.Combine(origen, "ConectaSEC-Pna.xml")})
            File.Copy(archivo, Path.Combine(carpeta, Path.GetFileName(archivo)))
        Next
        If cytelorDir IsNot Nothing Then File.WriteAllText(Path.Combine(carpeta, "cytelor.dir"), cytelorDir)
        If conexion IsNot Nothing Then File.WriteAllText(Path.Combine(carpeta, "ConectaSEC-Pna.xml"), conexion)
        If aplicativo IsNot Nothing Then
            File.Copy(aplicativo, Path.Combine(carpeta, "AplicativoSEC.exe"))
            ' An old write time marks the copy, so a test can tell whether the launcher replaced
            ' it: an untouched file keeps this time.
            File.SetLastWriteTime(Path.Combine(carpeta, "AplicativoSEC.exe"), New Date(2000, 1, 1))
        End If
        Dim inicio As New ProcessStartInfo("mono", "Zuwerfen.exe") With {.WorkingDirectory = carpeta, .UseShellExecute = False}
        ' MONO_IOMAP=all makes Mono tolerate case and backslash differences in file paths.
        inicio.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(inicio)
    End Function

    ' Inicia el lanzador en una carpeta nueva y espera que se cierre y que AplicativoSEC.exe se haya iniciado.
    Private Function Lanzar(cytelorDir As String, aplicativo As String, Optional conexion As String = Nothing) As String
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Using p As Process = Iniciar(carpeta, cytelorDir, aplicativo, conexion)
            Assert.True(p.WaitForExit(60000), "el lanzador no se cerró")
        End Using
        ' El lanzador se cierra apenas inicia AplicativoSEC.exe, que puede tardar un poco en dejar su línea.
        Dim espera As Integer = 0
        ' Polls up to 100 times at 200 ms, about 20 s, before failing.
        Do Until File.Exists(Path.Combine(carpeta, "AplicativoSEC.log")) OrElse espera = 100
            Threading.Thread.Sleep(200)
            espera += 1
        Loop
        Assert.True(File.Exists(Path.Combine(carpeta, "AplicativoSEC.log")), "AplicativoSEC.exe no se inició")
        Return carpeta
    End Function

    ' Lo que el servidor de actualizaciones (o el FTP, con registro ftp.log) registró mientras corría la acción.
    Private Function PedidosDurante(accion As Action, Optional registro As String = "update.log") As String
        ' Takes the log's length before the action, so the Substring holds only the lines added
        ' while it ran.
        Dim antes As Integer = File.ReadAllText(Stubs & registro).Length
        accion()
        Return File.ReadAllText(Stubs & registro).Substring(antes)
    End Function

    <Fact>
    Public Sub SinAplicativoLoBajaPorFtpLoIniciaYSeCierra()
        ' With no AplicativoSEC.exe in the folder, the downloaded file must match Servido exactly.
        Dim carpeta As String = Lanzar("http://127.0.0.1|8888", Nothing)
        Assert.Equal(File.ReadAllBytes(Servido), File.ReadAllBytes(Path.Combine(carpeta, "AplicativoSEC.exe")))
    End Sub

    <Fact>
    Public Sub ConAplicativoLoIniciaSinBajarloSalvoQueSeaDeOtraVersion()
        ' The same version keeps the old write time; the older copy from viejo must be replaced by
        ' the served bytes.
        Dim carpeta As String = Lanzar("http://127.0.0.1|8888", Servido)
        Assert.Equal(New Date(2000, 1, 1), File.GetLastWriteTime(Path.Combine(carpeta, "AplicativoSEC.exe")))
        carpeta = Lanzar("http://127.0.0.1|8888", Stubs & "viejo/AplicativoSEC.exe")
        Assert.Equal(File.ReadAllBytes(Servido), File.ReadAllBytes(Path.Combine(carpeta, "AplicativoSEC.exe")))
    End Sub

    <Fact>
    Public Sub SiFallaLaBajadaAvisaYNoReintentaSolo()
        ' Moving the served file away makes the download fail; the Finally block moves it back for
        ' the other tests.
        File.Move(Servido, Stubs & "servido.exe")
        Try
            ' Splitting the FTP log on "logged in" gives one more piece than there are logins, so
            ' the count must be 1.
            Dim ftp As String = PedidosDurante(
                Sub()
                    Using p As Process = Iniciar(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()), "http://127.0.0.1|1", Nothing)
                        ' Waits 8 s, then kills the launcher, since it stays open while the
                        ' warning is shown.
                        Threading.Thread.Sleep(8000)
                        p.Kill()
                    End Using
                End Sub, "ftp.log")
            ' El aviso queda abierto hasta que el usuario lo cierra: un solo intento, no uno cada 500 ms.
            Assert.Equal(1, Split(ftp, "logged in").Length - 1)
        Finally
            File.Move(Stubs & "servido.exe", Servido)
        End Try
    End Sub

    <Fact>
    Public Sub PreguntaAlSiguienteServidorYSinCytelorDirAlPorDefecto()
        ' The first server, on port 1, gets no answer, so a GET in the 8888 log shows the launcher
        ' moved on; the second call only needs Lanzar's checks.
        Assert.Contains("GET /ultimoversion", PedidosDurante(Sub() Lanzar("http://127.0.0.1|1;http://127.0.0.1|8888", Servido)))
        Lanzar(Nothing, Servido)
    End Sub

    <Fact>
    Public Sub WRequestDevuelveElCuerpoEnviaElFormularioOElError()
        ' "noproxy" sends requests directly, which matches the empty via= in the expected log
        ' line.
        Dim f As New FormLaunch() With {.Xml_proxy = "noproxy"}
        Dim version As String = FileVersionInfo.GetVersionInfo(Servido).FileVersion
        Assert.Equal("rspmsj" & version, f.WRequest("http://127.0.0.1:8888/ultimoversion", "GET"))
        ' The server logs the POST body after the empty Via value.
        Assert.Contains("POST /ultimoversion via= a=1&b=2", PedidosDurante(Sub() f.WRequest("http://127.0.0.1:8888/ultimoversion", "POST", "a=1&b=2")))
        ' A 404 comes back as a message string, not an exception.
        Dim fallo As String = f.WRequest("http://127.0.0.1:8888/otra", "GET")
        Assert.StartsWith("Ha ocurrido un error : ", fallo)
        Assert.Contains("404", fallo)
    End Sub

    <Fact>
    Public Sub ConProxyPreguntaAtravesDeElConSuUsuario()
        ' A proxied request carries a Via value starting with "1."; without ConProxy the value is
        ' empty, so "via=" is followed by a space.
        Assert.Contains("GET /ultimoversion via=1.", PedidosDurante(Sub() Lanzar("http://cytelor.com.ar|8888", Servido, ConProxy)))
        Assert.Contains("GET /ultimoversion via= ", PedidosDurante(Sub() Lanzar("http://cytelor.com.ar|8888", Servido)))
    End Sub
End Class
