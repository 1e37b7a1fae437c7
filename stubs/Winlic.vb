' Stand-in for the Winlic licence service, so that ReadMac can be tried here: it grants and checks no licence.
' Uso: mono Winlic.exe [puerto (9100)] [md5]
Public Module Winlic
    Private Const clave As String = "LordaTec ReadMac"

    Sub Main(ByVal args() As String)
        Dim puerto As Integer = 9100
        If args.Length > 0 Then puerto = CInt(args(0))
        Dim listener As New TcpListener(IPAddress.Any, puerto)
        listener.Start()
        Console.WriteLine("Winlic escuchando en el puerto " & puerto)
        Servir(listener, args.Length > 1)
    End Sub

    ' Answers each connection with "<number sent>;<host name>;<MAC>;<MAC>...", encrypted when md5 is set.
    Public Sub Servir(ByVal listener As TcpListener, ByVal md5 As Boolean)
        Do
            Using cliente As TcpClient = listener.AcceptTcpClient()
                Dim stream As NetworkStream = cliente.GetStream()
                Dim buffer(1023) As Byte
                Dim n As Integer = stream.Read(buffer, 0, buffer.Length)
                Dim respuesta As String = Encoding.ASCII.GetString(buffer, 0, n) & ";" & Dns.GetHostName()
                For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                    If nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                        respuesta &= ";" & nic.GetPhysicalAddress().ToString()
                    End If
                Next
                If md5 Then respuesta = Cifrar(respuesta)
                Dim bytes As Byte() = Encoding.ASCII.GetBytes(respuesta)
                stream.Write(bytes, 0, bytes.Length)
            End Using
        Loop
    End Sub

    ' The scheme that EncDecMD5.DecryptPassword undoes.
    Private Function Cifrar(ByVal texto As String) As String
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim des As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        des.Key = md5.ComputeHash(Encoding.ASCII.GetBytes(clave))
        des.Mode = System.Security.Cryptography.CipherMode.ECB
        des.Padding = System.Security.Cryptography.PaddingMode.PKCS7
        Dim plano As Byte() = Encoding.ASCII.GetBytes(texto)
        Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(plano, 0, plano.Length))
    End Function
End Module
