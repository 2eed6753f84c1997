' Stand-in for the mail server that SendMail names: a small SMTP receiver that listens on 127.0.0.1
' (port 587 unless told another), holds the SMTP dialogue (no AUTH offered) and, as a server on the
' submission port does, takes a message only after STARTTLS, with the certificate in the PKCS#12 file
' (no password) that SMTP_CERTIFICATE names. It writes each message, as received, into a file of its
' own in the folder it is given.
'   SmtpReceiver.exe FOLDER [PORT]    runs until its process ends
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

Public Class SmtpReceiver
    Implements IDisposable

    Private ReadOnly mListener As TcpListener
    Private ReadOnly mFolder As String
    Private ReadOnly mCertificate As New X509Certificate2(Environment.GetEnvironmentVariable("SMTP_CERTIFICATE"), "")
    Private mCount As Integer = 0

    Public Sub New(strFolder As String, Optional intPort As Integer = 587)
        mFolder = strFolder
        Directory.CreateDirectory(strFolder)
        mListener = New TcpListener(IPAddress.Loopback, intPort)
        mListener.Start()
        Dim objThread As New Thread(AddressOf Listen) With {.IsBackground = True}
        objThread.Start()
    End Sub

    Public Shared Sub Main(args As String())
        Using New SmtpReceiver(args(0), If(args.Length > 1, CInt(args(1)), 587))
            Console.WriteLine("SMTP receiver on 127.0.0.1, writing to " & args(0))
            Thread.Sleep(Timeout.Infinite)
        End Using
    End Sub

    Private Sub Listen()
        Try
            Do
                Dim objClient As TcpClient = mListener.AcceptTcpClient()
                ThreadPool.QueueUserWorkItem(
                    Sub()
                        Try
                            Serve(objClient)
                        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is AuthenticationException
                            ' The sender broke off, or refused the certificate.
                        End Try
                    End Sub)
            Loop
        Catch ex As SocketException
            ' The listener was stopped.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(objClient As TcpClient)
        Dim objEncoding As Encoding = Encoding.GetEncoding("ISO-8859-1")
        Using objClient
            Dim objStream As Stream = objClient.GetStream()
            Dim bolTls As Boolean = False
            Dim objReader As New StreamReader(objStream, objEncoding)
            Dim objWriter As New StreamWriter(objStream, objEncoding) With {.NewLine = vbCrLf, .AutoFlush = True}
            Dim objMessage As StringBuilder = Nothing
            objWriter.WriteLine("220 localhost SMTP receiver")
            Do
                Dim strLine As String = objReader.ReadLine()
                If strLine Is Nothing Then Exit Do
                If objMessage IsNot Nothing Then
                    If strLine = "." Then
                        Dim strFile As String = Path.Combine(mFolder, DateTime.Now.ToString("yyyyMMddHHmmss") & "-" & Interlocked.Increment(mCount).ToString("0000") & ".eml")
                        File.WriteAllText(strFile, objMessage.ToString(), objEncoding)
                        objMessage = Nothing
                        objWriter.WriteLine("250 OK")
                    Else
                        ' A leading dot was doubled by the sender.
                        objMessage.Append(If(strLine.StartsWith(".."), strLine.Substring(1), strLine)).Append(vbCrLf)
                    End If
                    Continue Do
                End If
                Select Case strLine.Split(" "c)(0).ToUpperInvariant()
                    Case "EHLO", "HELO"
                        objWriter.WriteLine(If(bolTls, "250 localhost", "250-localhost" & vbCrLf & "250 STARTTLS"))
                    Case "STARTTLS"
                        objWriter.WriteLine("220 Ready to start TLS")
                        Dim objTls As New SslStream(objStream)
                        objTls.AuthenticateAsServer(mCertificate)
                        objStream = objTls
                        bolTls = True
                        objReader = New StreamReader(objStream, objEncoding)
                        objWriter = New StreamWriter(objStream, objEncoding) With {.NewLine = vbCrLf, .AutoFlush = True}
                    Case "MAIL"
                        objWriter.WriteLine(If(bolTls, "250 OK", "530 Must issue a STARTTLS command first"))
                    Case "DATA"
                        objMessage = New StringBuilder()
                        objWriter.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                    Case "QUIT"
                        objWriter.WriteLine("221 Bye")
                        Exit Do
                    Case Else
                        objWriter.WriteLine("250 OK")
                End Select
            Loop
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mListener.Stop()
    End Sub
End Class
