' One test a job of shared/jobs.md, then the error paths, each through the ReadMac form as the
' program runs it. The peer is the Winlic stand-in from stubs/, on a free port of this machine.
Public Class ReadMacTests
    Implements IDisposable

    Private Shared ReadOnly puertoPlano As Integer = Winlic(False)
    Private Shared ReadOnly puertoMD5 As Integer = Winlic(True)
    ''' <summary>
    ''' Every form that Abrir creates is kept here so that Dispose can close it. xUnit builds a new
    ''' instance of the class for each test and disposes it afterwards.
    ''' </summary>
    Private formas As New List(Of Global.ReadMac.ReadMac)

    Private Shared Function Winlic(ByVal md5 As Boolean) As Integer
        ' Port 0 lets the system pick a free port. The chosen port can be read from LocalEndpoint
        ' only after Start, which is why Start comes first.
        Dim listener As New TcpListener(IPAddress.Any, 0)
        listener.Start()
        ' Servir never returns, so it runs on a background thread that does not keep the test
        ' process alive.
        Dim hilo As New Thread(Sub() Global.Winlic.Winlic.Servir(listener, md5))
        hilo.IsBackground = True
        hilo.Start()
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    ' A new form, shown, querying the given port; with nuevo, the saved settings go first.
    Private Function Abrir(ByVal puerto As Integer, Optional ByVal nuevo As Boolean = True) As Global.ReadMac.ReadMac
        ' Deleting the key tree makes the form start without saved settings, and False means no
        ' error if the key is absent. Job10 and Job11 pass nuevo as False so that a reopened form
        ' reads what the previous one saved.
        If nuevo Then Registry.CurrentUser.DeleteSubKeyTree("Software\LordaTec\ReadMac", False)
        Dim f As New Global.ReadMac.ReadMac
        formas.Add(f)
        f.Show()
        f.txbPort.Text = puerto.ToString
        Return f
    End Function

    Private Shared Function Lineas(ByVal f As Global.ReadMac.ReadMac) As List(Of String)
        ' Cast(Of String) needs every list item to be a string; any other item throws
        ' InvalidCastException.
        Return f.ListBox1.Items.Cast(Of String).ToList()
    End Function

    ' Pumps messages, so that the timer ticks, until the condition holds or the seconds pass.
    Private Shared Sub Esperar(ByVal condicion As Func(Of Boolean), ByVal segundos As Integer)
        ' Called as Esperar(Function() False, n), this is a plain n-second pause that still pumps
        ' messages.
        Dim fin As Date = Now.AddSeconds(segundos)
        ' Or, unlike OrElse, evaluates both sides on each pass. The condition is tested before the
        ' first DoEvents, so a condition that already holds returns at once.
        Do Until condicion() Or Now > fin
            ' DoEvents processes this thread's message queue, which is how a Windows Forms timer
            ' can tick while the test is blocked here.
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ' The lines of a query that succeeded against the stand-in, which replies with the number sent.
    Private Shared Sub Correcta(ByVal f As Global.ReadMac.ReadMac, ByVal servidor As String)
        Dim l As List(Of String) = Lineas(f)
        ' Correcta expects fixed positions: index 1 is the server, 2 its IP, 3 the number sent, 4
        ' the same number received and 5 the success line. Index 0 is not checked.
        Assert.Equal("Servidor:     " & servidor, l(1))
        Assert.StartsWith("IP Servidor:  ", l(2))
        ' The sent number is cut out after the fixed-width label, so "Enviado:    5" gives "5".
        ' The padding here must match the form's output exactly.
        Dim enviado As String = l(3).Substring("Enviado:    ".Length)
        Assert.Equal("Recibido:   " & enviado, l(4))
        Assert.Equal("Conexion Correcta!", l(5))
        Dim campos As String() = l.Last(Function(s) s.StartsWith("String: ")).Substring(8).Split(";"c)
        Assert.Equal(enviado, campos(0))
        Assert.Equal(Dns.GetHostName(), campos(1))
        Assert.Equal(campos, l.Skip(6).Take(campos.Length).ToArray())
    End Sub

    ' The lines of a query that failed: the exception, then "Servicio No Disponible", then the time.
    Private Shared Sub NoDisponible(ByVal f As Global.ReadMac.ReadMac, ByVal excepcion As String)
        Dim l As List(Of String) = Lineas(f)
        ' Count - 3 and Count - 2 require the failure block to be the last three lines, with the
        ' time last. StartsWith lets the exception message after the type name vary.
        Assert.StartsWith(excepcion, l(l.Count - 3))
        Assert.Equal("Servicio No Disponible", l(l.Count - 2))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Global.ReadMac.ReadMac In formas
            f.Close()
            f.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub Job01_Inicio_CreaRegistro()
        ' The startup check expects the title, a running timer, an empty list after one second of
        ' pumping (so no query ran by itself) and exactly three saved values.
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        Assert.Equal("Lee Mac", f.Text)
        Assert.True(f.Timer1.Enabled)
        Esperar(Function() False, 1)
        Assert.Empty(Lineas(f))
        Dim clave As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\LordaTec\ReadMac")
        ' Sorting the names by their lower-case form fixes the expected order as iNet, Server,
        ' time whatever their case.
        Assert.Equal({"iNet", "Server", "time"}, clave.GetValueNames().OrderBy(Function(s) s.ToLower()).ToArray())
    End Sub

    <Fact>
    Public Sub Job02_ServicioLocal()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        ' The assertions that follow rely on the query being finished before PerformClick returns.
        f.Button1.PerformClick()
        Correcta(f, Dns.GetHostName())
    End Sub

    <Fact>
    Public Sub Job03_ServicioRed()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        ' Button3 queries the host typed in TextBox1, which is expected back as the server line.
        f.TextBox1.Text = "localhost"
        f.Button3.PerformClick()
        Correcta(f, "localhost")
    End Sub

    <Fact>
    Public Sub Job04_ArchivoEvento()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        f.Button2.PerformClick()
        ' The expected server line is this fixed name, not this machine's. Correcta still needs a
        ' successful reply that carries this machine's host name.
        Correcta(f, "licserver.example")
    End Sub

    <Fact>
    Public Sub Job05_MD5_Descifra()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoMD5)
        ' With the box checked, the "String Dec : " line, read past its 13-character prefix, must
        ' hold the decrypted reply starting with the number sent and the host name. No "String: "
        ' line may show that plain text.
        f.chkMD5.Checked = True
        f.Button1.PerformClick()
        Dim l As List(Of String) = Lineas(f)
        Assert.Equal("Conexion Correcta!", l(5))
        Dim plano As String = l.Single(Function(s) s.StartsWith("String Dec : ")).Substring(13)
        Assert.StartsWith(l(3).Substring("Enviado:    ".Length) & ";" & Dns.GetHostName() & ";", plano)
        Assert.DoesNotContain("String: " & plano, l)
    End Sub

    <Fact>
    Public Sub Job06_Zip_CopiaArchivo()
        Dim dir As String = Environment.CurrentDirectory
        Dim tmp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' The folder is made under tmp and the current directory moved there, so paths resolved
        ' against the current directory land inside tmp. Path.Combine keeps "C:/Winlic" as a
        ' subfolder only where that string is not a rooted path.
        Directory.CreateDirectory(Path.Combine(tmp, "C:/Winlic"))
        Try
            Environment.CurrentDirectory = tmp
            Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
            f.TextBox2.Text = "zip"
            f.Button1.PerformClick()
            ' With "zip" in TextBox2 the sent number is expected to be 2. A missing test.zip gives
            ' a copy error; once the file exists, a second click must copy its content to
            ' get_test.zip.
            Assert.Equal("Enviado:    2", Lineas(f)(3))
            Assert.Contains("Error al Copiar Archivo: C:\Winlic\test.zip", Lineas(f))
            File.WriteAllText(Path.Combine(tmp, "C:/Winlic/test.zip"), "zip de prueba")
            f.Button1.PerformClick()
            Assert.Equal("Conexion Correcta!", Lineas(f)(5))
            Assert.Contains("Archivo copiado correctamente!", Lineas(f))
            Assert.Equal("zip de prueba", File.ReadAllText(Path.Combine(tmp, "C:/Winlic/get_test.zip")))
        Finally
            ' The directory is restored before tmp is deleted, since deleting the current
            ' directory can fail.
            Environment.CurrentDirectory = dir
            Directory.Delete(tmp, True)
        End Try
    End Sub

    <Fact>
    Public Sub Job07_Error_Validacion()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        ' With chkError checked, the received number is expected to be 54 and validation to fail.
        ' A one-shot peer replying "7;otro" then shows that a different leading number also fails
        ' validation.
        f.chkError.Checked = True
        f.Button1.PerformClick()
        Assert.Equal("Recibido:   54", Lineas(f)(4))
        Assert.Equal("Error de Validacion!", Lineas(f)(5))
        ' Without the box, a reply that starts with another number fails the same way.
        Dim otro As New TcpListener(IPAddress.Any, 0)
        otro.Start()
        Dim hilo As New Thread(Sub()
                                   Dim c As TcpClient = otro.AcceptTcpClient()
                                   ' This peer serves exactly one connection: it reads up to 100
                                   ' bytes of request, then writes the reply, whose 6 bytes match
                                   ' the length of "7;otro".
                                   c.GetStream().Read(New Byte(99) {}, 0, 100)
                                   c.GetStream().Write(System.Text.Encoding.ASCII.GetBytes("7;otro"), 0, 6)
                               End Sub)
        hilo.IsBackground = True
        hilo.Start()
        f.chkError.Checked = False
        f.txbPort.Text = CType(otro.LocalEndpoint, IPEndPoint).Port.ToString
        f.Button1.PerformClick()
        Assert.Equal("Recibido:   7", Lineas(f)(4))
        Assert.Equal("Error de Validacion!", Lineas(f)(5))
    End Sub

    <Fact>
    Public Sub Job08_Pausa()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        ' With the pause box, the click must block for at least 30 seconds and add "Wait..." at
        ' index 4, pushing the success line from 5 to 6.
        f.chkPausa.Checked = True
        Dim inicio As Date = Now
        f.Button1.PerformClick()
        Assert.True(Now - inicio >= TimeSpan.FromSeconds(30))
        Assert.Equal("Wait...", Lineas(f)(4))
        Assert.Equal("Conexion Correcta!", Lineas(f)(6))
    End Sub

    <Fact>
    Public Sub Job09_Puerto_TextoNoNumericoLoDeja()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        ' Port text "abc" is expected not to stop the query, which still succeeds against the port
        ' that Abrir set.
        f.txbPort.Text = "abc"
        f.Button1.PerformClick()
        Correcta(f, Dns.GetHostName())
    End Sub

    <Fact>
    Public Sub Job10_ConsultaProgramada()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        f.TextBox1.Text = "localhost"
        ' A query is scheduled four seconds ahead, then the form is reopened without clearing
        ' settings, so the schedule must survive in the registry. Esperar gives the timer 15
        ' seconds to run it, uncheck the picker and add more than six lines.
        f.DateTimePicker1.Value = Now.AddSeconds(4)
        f.DateTimePicker1.Checked = True
        f.Close()
        f = Abrir(puertoPlano, False)
        Assert.True(f.DateTimePicker1.Checked)
        Esperar(Function() Not f.DateTimePicker1.Checked And Lineas(f).Count > 6, 15)
        Correcta(f, "localhost")
        Assert.False(f.DateTimePicker1.Checked)
        ' After the scheduled run, the saved iNet value is expected to be the string "False".
        Assert.Equal("False", Registry.CurrentUser.OpenSubKey("Software\LordaTec\ReadMac").GetValue("iNet"))
    End Sub

    <Fact>
    Public Sub Job11_Ajustes_GuardadosYLeidos()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        ' Only TimeOfDay is compared, so the date part of hora does not matter. The one-second
        ' pump gives timer code a chance to change the fields before they are checked.
        Dim hora As New Date(2026, 1, 2, 3, 4, 5)
        f.TextBox1.Text = "servidor1"
        f.DateTimePicker1.Value = hora
        Esperar(Function() False, 1)
        Assert.Equal("servidor1", f.TextBox1.Text)
        Assert.Equal(hora.TimeOfDay, f.DateTimePicker1.Value.TimeOfDay)
        f.DateTimePicker1.Checked = True
        f.Close()
        f = Abrir(puertoPlano, False)
        Assert.Equal("servidor1", f.TextBox1.Text)
        Assert.Equal(hora.TimeOfDay, f.DateTimePicker1.Value.TimeOfDay)
        Assert.True(f.DateTimePicker1.Checked)
    End Sub

    <Fact>
    Public Sub Job12_DobleClic_MuestraLinea()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        f.Button1.PerformClick()
        Dim mostrado As String = Nothing
        ' This timer treats every open form other than f as the message box, reads its private
        ' msgbox_text field by reflection and closes it, so the double-click call can return.
        Dim cierre As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler cierre.Tick, Sub()
                                    For Each caja As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If caja IsNot f Then
                                            mostrado = caja.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(caja)
                                            caja.Close()
                                        End If
                                    Next
                                End Sub
        cierre.Start()
        ' OnDoubleClick is protected, so reflection calls it to raise DoubleClick as a user would.
        Dim dobleClic As Reflection.MethodInfo = GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        dobleClic.Invoke(f.ListBox1, {EventArgs.Empty})
        Esperar(Function() False, 1)
        ' With nothing selected the double-click must show nothing; after index 1 is selected, the
        ' shown text must equal that line.
        Assert.Null(mostrado)
        f.ListBox1.SelectedIndex = 1
        dobleClic.Invoke(f.ListBox1, {EventArgs.Empty})
        cierre.Stop()
        Assert.Equal("Servidor:     " & Dns.GetHostName(), mostrado)
    End Sub

    <Fact>
    Public Sub Job13_SinServicio_SigueFuncionando()
        ' A loopback port that was bound and then released has nothing listening, so connecting to
        ' it is refused.
        Dim libre As New TcpListener(IPAddress.Loopback, 0)
        libre.Start()
        Dim f As Global.ReadMac.ReadMac = Abrir(CType(libre.LocalEndpoint, IPEndPoint).Port)
        libre.Stop()
        f.TextBox1.Text = "localhost"
        f.Button3.PerformClick()
        NoDisponible(f, "System.Net.Sockets.SocketException")
        f.TextBox1.Text = "no..existe"
        f.Button3.PerformClick()
        ' A refused connection and a name that does not resolve must both end in SocketException
        ' and "Servicio No Disponible". The last query then shows that the form still works after
        ' these failures.
        NoDisponible(f, "System.Net.Sockets.SocketException")
        f.txbPort.Text = puertoPlano.ToString
        f.TextBox1.Text = "localhost"
        f.Button3.PerformClick()
        Correcta(f, "localhost")
    End Sub

    ' The MD5 box and the service's encryption disagree: DecryptPassword throws on a plain reply,
    ' and an encrypted reply read as plain has no number in its first field.
    <Fact>
    Public Sub Respuesta_IlegibleNoSeValida()
        Dim f As Global.ReadMac.ReadMac = Abrir(puertoPlano)
        f.chkMD5.Checked = True
        f.Button1.PerformClick()
        ' A plain reply is not Base64, so Convert.FromBase64String throws FormatException.
        NoDisponible(f, "System.FormatException")
        f.txbPort.Text = puertoMD5.ToString
        f.chkMD5.Checked = False
        f.Button1.PerformClick()
        NoDisponible(f, "System.InvalidCastException")
    End Sub
End Class
