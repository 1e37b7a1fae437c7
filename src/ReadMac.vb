' Sends a random number over TCP to a service on a chosen host and checks that the reply echoes it
' back, inside a Windows Forms window. Buttons and the timer set serv and path, then call
' callservice, which resolves the host, writes the number, reads one reply, may decrypt it through
' EncDecMD5 and hands it to strmac for comparison with num1. The server name, scheduled time and
' schedule flag live under a current-user registry key. lee_regs loads them at startup and on
' every timer tick, and the graba_ methods write them back as controls change and when the form
' closes.
Imports System.Net.Sockets
Imports System.Net
Imports System.Text
Imports Microsoft.Win32
Imports System.Threading


Public Class ReadMac
    Dim RandomClass As New Random
    Dim l1, l2 As String
    Dim num1, num3 As Integer
    Dim FILE_NAME3, FILE_NAME2, serv, path As String
    Dim st, st2 As String
    Dim servbool As Boolean = False
    Dim cryp As New EncDecMD5
    Dim tabla(31) As String
    Dim puerto As String = "9100" 'Cambio para Win8
    Dim timenow As String
    Private regDat As RegistryKey
    Dim keyvalue As String
    Dim regval As RegistryKey
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ListBox1.Items.Clear()
        serv = Dns.GetHostName()
        ' Local folder; callservice's zip branch copies test.zip from this path.
        path = "C:\Winlic\"
        callservice()
        FILE_NAME3 = path & "ServLics.dat"

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ListBox1.Items.Clear()
        serv = TextBox1.Text
        ' path is the host's C share, which the zip branch reads from.
        path = "\\" & serv & "\C\Winlic\"
        FILE_NAME3 = path & "ServLics.dat"
        callservice()
    End Sub

    Public Function GetIpV4(ByVal server As String) As String

        Dim entry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(server)
        Dim ipv4 As String = ""

        For Each ip As System.Net.IPAddress In entry.AddressList
            If ip.AddressFamily = AddressFamily.InterNetwork Then
                ipv4 = ip.ToString
                Exit For
            End If
        Next

        If ipv4 = "" Then
            Throw New Exception("No IPv4 found!")
        End If

        Return ipv4
    End Function
    Sub callservice()

        Dim ts As String = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss:ffff tt")

        ' TcpClient instances 
        Dim a_Client As New TcpClient
        Try

            Dim a_NetworkStream As NetworkStream
            Dim ipv4 As String
            ipv4 = GetIpV4(serv)
            ts = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss:ffff tt")
            ListBox1.Items.Add(ts)
            ListBox1.Items.Add("Servidor:     " & serv)
            ListBox1.Items.Add("IP Servidor:  " & ipv4)
            ' puerto is text converted implicitly to the port number; txbPort_TextChanged only
            ' replaces it with text that parses as an integer.
            a_Client.Connect(ipv4, puerto)
            a_NetworkStream = a_Client.GetStream()

            If a_NetworkStream.CanWrite And a_NetworkStream.CanRead Then
                ' Next gives 0 to 999999998, and GetBytes receives the number as its decimal text,
                ' so 4711 goes out as four ASCII bytes. Typing zip in TextBox2 forces the value 2.
                num1 = RandomClass.Next(999999999)
                If TextBox2.Text = "zip" Then
                    num1 = 2
                End If
                Dim sendBytes As [Byte]() = Encoding.ASCII.GetBytes(num1)
                a_NetworkStream.Write(sendBytes, 0, sendBytes.Length)
                ListBox1.Items.Add("Enviado:    " & num1.ToString)
                ' Declare buffer
                Dim receiveBytes(a_Client.ReceiveBufferSize) As Byte
                ' The 30 second sleep runs on the UI thread, so the form stops responding while it
                ' waits.
                If chkPausa.Checked Then
                    ListBox1.Items.Add("Wait...")
                    Thread.Sleep(30000) 'Ojo Activar comentario para pruebas de Timer
                End If
                ' One Read takes whatever has arrived. The buffer is one byte longer than
                ' ReceiveBufferSize, so unused bytes stay zero, and the Trim below strips them.
                a_NetworkStream.Read(receiveBytes, 0, a_Client.ReceiveBufferSize)
                ' Print the read value
                Dim st As String
                st = System.Text.Encoding.ASCII.GetString(receiveBytes)
                st = st.Trim(ControlChars.NullChar)
                ' This local st hides the field of the same name, but st2 is the field that strmac
                ' reads, so it must be set before strmac runs.
                st2 = st
                If chkMD5.Checked Then
                    st2 = cryp.DecryptPassword(st2)
                End If
                ' If the first field of the reply is not a number, strmac throws, and the Catch
                ' below reports the service as unavailable.
                strmac()
                ListBox1.Items.Add("")
                ListBox1.Items.Add("String: " & st)
                If chkMD5.Checked = True Then
                    ListBox1.Items.Add("String Dec : " & st2)
                End If
            End If

            If Not (a_NetworkStream.CanRead) Then
                ListBox1.Items.Add("cannot not write data to this stream")
                a_Client.Close()
            Else
                If Not (a_NetworkStream.CanWrite) Then
                    ListBox1.Items.Add("cannot read data from this stream")
                    a_Client.Close()
                End If
            End If
            ' Close the connection
            a_Client.Close()

        Catch ex As Exception

            a_Client.Close()
            ListBox1.Items.Add(ex.ToString())
            ListBox1.Items.Add("Servicio No Disponible")

        End Try
        ' Runs whether or not the TCP exchange succeeded, because it sits outside the Try.
        If TextBox2.Text = "zip" Then
            Dim sourceFile As String = path & "test.zip"
            Dim destination As String = "c:\winlic\get_test.zip"
            Try
                My.Computer.FileSystem.CopyFile(sourceFile, destination, True)
                ListBox1.Items.Add("Archivo copiado correctamente!")
                ListBox1.Items.Add(sourceFile)
                ListBox1.Items.Add("")
            Catch ex As Exception
                ListBox1.Items.Add(ex.ToString())
                ListBox1.Items.Add("Error al Copiar Archivo: " & sourceFile)
            End Try
        End If
        ts = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss:ffff tt")
        ListBox1.Items.Add(ts)

    End Sub

    ''' <summary>
    ''' Splits the reply on semicolons and compares its first field with the number sent. With 4711
    ''' sent and the reply 4711;AA;BB, num3 is 4711, so it prints Conexion Correcta and all three
    ''' fields. An empty or non-numeric first field makes CInt throw.
    ''' </summary>
    Sub strmac()
        Dim s_array() As String

        s_array = st2.Split(New Char() {";"c})

        num3 = CInt(s_array(0))

        'Error
        If chkError.Checked Then
            num3 = 54
        End If
        ListBox1.Items.Add("Recibido:   " & num3)

        ' num1 is the number sent. With chkError checked, num3 becomes 54, so this comparison
        ' fails unless the number sent was itself 54.
        If num3 = num1 Then
            ListBox1.Items.Add("Conexion Correcta!")
            For Each s As String In s_array
                ListBox1.Items.Add(s)
            Next
        Else
            ListBox1.Items.Add("Error de Validacion!")
        End If


    End Sub

    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        graba_regs()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DateTimePicker1.Checked = False
        lee_regs()
        Timer1.Start()
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' An empty server name skips the schedule check. lee_regs then reloads the controls from
        ' the registry on every tick, so the change handlers below save each edit at once to keep
        ' it from being overwritten.
        If TextBox1.Text <> "" Then
            checktime()
        End If
        lee_regs()
    End Sub

    Sub checktime()
        ' Fires only while the picker is checked and its hour, minute and second equal the current
        ' time. Unchecking it and saving that flag before the call stops the same second from
        ' starting a second run after the next reload.
        If DateTimePicker1.Value.Hour = Now.Hour And DateTimePicker1.Value.Minute = Now.Minute And DateTimePicker1.Value.Second = Now.Second And DateTimePicker1.Checked = True Then
            DateTimePicker1.Checked = False
            graba_regchk()
            ListBox1.Items.Clear()
            serv = TextBox1.Text
            path = "\\" & serv & "\C\Winlic\"
            callservice()
        End If
    End Sub

    Private Sub DateTimePicker1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DateTimePicker1.MouseDown
        graba_regchk()
    End Sub

    Private Sub DateTimePicker1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePicker1.ValueChanged
        graba_regtime()
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        graba_regserver()
    End Sub

    ''' <summary>
    ''' Reads the three saved values into the controls and creates the key with defaults on first
    ''' use. A missing value falls back to 0, and any failure only adds a line to the list.
    ''' </summary>
    Private Sub lee_regs()
        Try
            ' Registry key names are case-insensitive, so this opens the same key Crea_regs
            ' creates even though the case differs; value names must match as written.
            regDat = Registry.CurrentUser.OpenSubKey("Software\Lordatec\ReadMac", False)
            If regDat Is Nothing Then
                Crea_regs()
                regDat = Registry.CurrentUser.OpenSubKey("Software\Lordatec\ReadMac", False)
            End If

            TextBox1.Text = regDat.GetValue("Server", 0)
            ' Date and flag values are kept as registry text and converted back implicitly when
            ' assigned to the picker.
            DateTimePicker1.Value = regDat.GetValue("time", 0)
            DateTimePicker1.Checked = regDat.GetValue("iNet", 0)

            regDat.Close()
        Catch ex As Exception
            ListBox1.Items.Add("Error al Leer Registro")
        End Try
    End Sub

    Private Sub Crea_regs()
        Try
            ' Opens Software for writing, creates the subkey and reopens it writable to store the
            ' defaults: the current server text, the current time and an unchecked schedule.
            regDat = Registry.CurrentUser.OpenSubKey("Software", True)
            regDat.CreateSubKey("LordaTec\ReadMac").Close()
            regDat.Close()
            regDat = Registry.CurrentUser.OpenSubKey("Software\LordaTec\ReadMac", True)
            regDat.SetValue("Server", TextBox1.Text)
            regDat.SetValue("time", Now())
            regDat.SetValue("iNet", "False")
            TextBox1.Text = regDat.GetValue("Server", 0)
            DateTimePicker1.Value = regDat.GetValue("time", 0)
            regDat.Close()
        Catch ex As Exception
            ListBox1.Items.Add("Error al Crear Registro")
        End Try
    End Sub

    ''' <summary>
    ''' Saves all three values when the form closes. Like the other graba_ methods, it swallows
    ''' every exception, so a failed write leaves no message.
    ''' </summary>
    Private Sub graba_regs()
        Try
            regval = Registry.CurrentUser.OpenSubKey("Software\LordaTec\ReadMac", True)
            regval.SetValue("Server", TextBox1.Text)
            regval.SetValue("time", DateTimePicker1.Value)
            regval.SetValue("iNet", DateTimePicker1.Checked)
            regval.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub graba_regserver()
        Try
            regval = Registry.CurrentUser.OpenSubKey("Software\LordaTec\ReadMac", True)
            regval.SetValue("Server", TextBox1.Text)
            regval.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub graba_regtime()
        Try
            regval = Registry.CurrentUser.OpenSubKey("Software\LordaTec\ReadMac", True)
            regval.SetValue("time", DateTimePicker1.Value)
            regval.Close()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub graba_regchk()
        Try
            regval = Registry.CurrentUser.OpenSubKey("Software\LordaTec\ReadMac", True)
            regval.SetValue("iNet", DateTimePicker1.Checked)
            regval.Close()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        ' In VB, Nothing compares equal to an empty string, so a double click with no selection
        ' shows no box.
        If Not (ListBox1.SelectedItem = "") Then
            MsgBox(ListBox1.SelectedItem.ToString)
        End If
    End Sub

    Private Sub txbPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txbPort.TextChanged
        Dim port As Integer
        If Integer.TryParse(txbPort.Text.Trim(), port) Then
            ' Text that does not parse as an integer leaves the previous port in place.
            puerto = port
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ListBox1.Items.Clear()
        ' Targets a fixed host name and that host's share instead of the text box.
        serv = "licserver.example"
        path = "\\" & serv & "\C\Winlic\"
        FILE_NAME3 = path & "ServLics.dat"
        callservice()
    End Sub

End Class
