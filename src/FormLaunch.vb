Imports System.Diagnostics
Imports System.IO
Imports System.Xml
Imports System.Net
Imports System.Xml.XPath
Imports System.Text


Public Class FormLaunch
    ''' <summary>
    ''' Folder the launcher runs from, set on load; both the application path and the server list
    ''' file are built from it.
    ''' </summary>
    Private PathDescargar As String
    Private NombreAplicativo As String = "AplicativoSEC.exe"
    ''' <summary>
    ''' One Process object is reused, and each attempt in Timer1_Tick only sets its file name and
    ''' starts it.
    ''' </summary>
    Private p As New Process()
    Public Xml_proxy As String
    Public Xml_Credentials_usr As String
    Public Xml_Credentials_pass As String
    ''' <summary>
    ''' Holds "host|port" entries, either taken from the first line of the server list file split on
    ''' ";" or the single default entry; BuscarCambiosVersion splits each entry again on "|".
    ''' </summary>
    Public Dir_Array

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' UBound over same-named processes is 0 when only this copy runs and 1 when a second copy
        ' exists, so any value above 0 makes this new instance kill itself.
        Dim Existe As Integer = UBound(Diagnostics.Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName))
        If Existe > 0 Then
            Process.GetCurrentProcess.Kill()
        Else
            PathDescargar = Application.StartupPath
            VerificarDatosConexion()
            ' The config reading and version check run from Timer2's first tick, after Load has
            ' returned.
            Timer2.Interval = 200
            Timer2.Enabled = True
        End If
    End Sub
    Private Sub BuscarCambiosVersion()
        Dim campos As Object, Ultima_Version As String, fvi As System.Diagnostics.FileVersionInfo
        ' Servers are tried in order; the first reply starting with "rspmsj" decides, and later
        ' servers are skipped. If no server answers that way, the current local copy is launched
        ' unchanged.
        For index As Integer = 0 To UBound(Dir_Array)
            campos = Split(Dir_Array(index), "|")
            Ultima_Version = WRequest(campos(0) & ":" & campos(1) & "/ultimoversion", "GET")
            If Mid(Ultima_Version, 1, 6) = "rspmsj" Then
                Try
                    ' GetVersionInfo throws when the application file is absent, so the catch
                    ' downloads it and schedules the launch right away.
                    fvi = FileVersionInfo.GetVersionInfo(PathDescargar + "\" + NombreAplicativo)
                Catch
                    BajarNuevaVersion()
                    Timer1.Interval = 500
                    Timer1.Enabled = True
                    Exit Sub
                End Try
                ' Any difference triggers a download, whether the server version is newer or
                ' older.
                If fvi.FileVersion <> Mid(Ultima_Version, 7) Then BajarNuevaVersion()
                Exit For
            End If
        Next
        Timer1.Interval = 500
        Timer1.Enabled = True
    End Sub
    Private Sub BajarNuevaVersion()
        Dim PathFichero As String = PathDescargar + "\" + NombreAplicativo
        Dim Nombre As String = "AplicativoSEC.exe"
        Dim uri As String = "ftp://cytelor.com.ar/" & Nombre
        Dim ftpRequest As FtpWebRequest = DirectCast(WebRequest.Create(uri), FtpWebRequest)
        Dim credentials As New NetworkCredential("ftp_user", "<FTP_PASSWORD>")
        ftpRequest.Credentials = credentials
        ftpRequest.KeepAlive = False
        ftpRequest.UseBinary = True
        ftpRequest.Method = WebRequestMethods.Ftp.DownloadFile
        Try
            Using ftpResponse As FtpWebResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
                Using ftpStream As Stream = ftpResponse.GetResponseStream()
                    ' FileMode.Create truncates any existing copy, so a failed transfer can leave
                    ' a partial file behind.
                    Using fs As New FileStream(PathFichero, FileMode.Create)
                        Dim buffer As Byte() = New Byte(100000) {}
                        Dim read As Integer = 0
                        ' Chunks are copied until Read returns 0; that last pass writes zero
                        ' bytes.
                        Do
                            read = ftpStream.Read(buffer, 0, buffer.Length)
                            fs.Write(buffer, 0, read)
                        Loop While read <> 0
                        ftpStream.Close()
                        fs.Flush()
                        fs.Close()
                    End Using
                    ftpStream.Close()
                End Using
                ftpResponse.Close()
            End Using
        Catch ex As Exception
            ' The error is only shown; callers still go on to start whatever file is on disk.
            MsgBox("Ha ocurrido un error : " & ex.Message)
        End Try

    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the tick cannot fire again while Start runs.
        Timer1.Enabled = False
        p.StartInfo.FileName = PathDescargar + "\" + NombreAplicativo
        Try
            ' When Start fails, the file is downloaded again and the launch is retried every 500
            ' ms until it succeeds and the launcher closes.
            p.Start()
        Catch
            BajarNuevaVersion()
            Timer1.Interval = 500
            Timer1.Enabled = True
            Exit Sub
        End Try
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the body on status 200, an empty string on other statuses, or "Ha ocurrido un error
    ''' : " plus the message on an exception; callers tell these apart by prefix.
    ''' </summary>
    Public Function WRequest(ByVal URL As String, ByVal method As String, Optional ByVal POSTdata As String = "") As String
        Dim responseData As String = ""
        Try
            Dim hwrequest As HttpWebRequest
            Dim hwresponse As HttpWebResponse
            Dim px As New WebProxy(Xml_proxy)
            ' The value "noproxy" means a direct connection; any other value is used as the proxy
            ' address, with credentials taken from the XML config.
            If Xml_proxy <> "noproxy" Then
                px.Credentials = New NetworkCredential(Xml_Credentials_usr, Xml_Credentials_pass)
            End If

            hwrequest = DirectCast(WebRequest.Create(URL), HttpWebRequest)
            If Xml_proxy <> "noproxy" Then
                hwrequest.Proxy = px
            End If

            hwrequest.Accept = "*/*"
            hwrequest.AllowAutoRedirect = True
            hwrequest.UserAgent = "http_requester/0.1"
            ' Timeout in milliseconds, so 20000 is 20 seconds.
            hwrequest.Timeout = 20000
            hwrequest.Method = method
            If hwrequest.Method = "POST" Then
                hwrequest.ContentType = "application/x-www-form-urlencoded"
                Dim encoding As New ASCIIEncoding() 'Use UTF8Encoding for XML data
                Dim postByteArray() As Byte = encoding.GetBytes(POSTdata)
                hwrequest.ContentLength = postByteArray.Length
                Dim postStream As Stream = hwrequest.GetRequestStream()
                postStream.Write(postByteArray, 0, postByteArray.Length)
                postStream.Close()
            End If
            hwresponse = DirectCast(hwrequest.GetResponse(), HttpWebResponse)
            If hwresponse.StatusCode = HttpStatusCode.OK Then
                Dim responseStream As StreamReader = New StreamReader(hwresponse.GetResponseStream())
                responseData = responseStream.ReadToEnd()
            End If
            hwresponse.Close()
        Catch e As Exception
            responseData = "Ha ocurrido un error : " & e.Message
        End Try
        Return responseData
    End Function
    Private Sub LeerConexion()
        Try
            Dim xmlDoc As New System.Xml.XmlDocument
            xmlDoc.XmlResolver = Nothing
            ' The file name is relative, so it resolves against the current working directory, not
            ' PathDescargar.
            xmlDoc.Load("ConectaSEC-Pna.xml")
            Dim node As XmlNode
            Dim root As XmlNode = xmlDoc.DocumentElement
            ' Only grandchildren of the root element are examined; if a setting repeats, the last
            ' one read wins.
            For Each cnode In root.ChildNodes
                For Each node In cnode.ChildNodes
                    Select Case node.Name
                        Case "proxy"
                            Xml_proxy = node.InnerText
                        Case "Credentials_usr"
                            Xml_Credentials_usr = node.InnerText
                        Case "Credentials_pass"
                            Xml_Credentials_pass = node.InnerText
                    End Select
                Next
            Next
        Catch e As Exception
            ' A missing or bad config is only printed, leaving the proxy fields unset.
            Console.Write(e.ToString())
        End Try
    End Sub
    Private Sub VerificarDatosConexion()
        Try
            ' File number 1 is fixed, and only the first line is read.
            FileOpen(1, PathDescargar & "\cytelor.dir", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            Dir_Array = Split(LineInput(1), ";")
        Catch ex As Exception
            Dir_Array = Split("http://updates.example|8888", ";")
        Finally
            ' Runs even when FileOpen failed, so the handle is always released.
            FileClose(1)
        End Try

    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        ' Proxy settings must be loaded before BuscarCambiosVersion, because WRequest reads them.
        LeerConexion()
        BuscarCambiosVersion()
    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        ' One-shot: disabling first keeps Close from running on repeated ticks.
        Timer3.Enabled = False
        Me.Close()
    End Sub
End Class
