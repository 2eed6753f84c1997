' Stand-in for the mail server that SendMail names: a small SMTP receiver that listens on 127.0.0.1
' (port 587 unless told another), holds the plain SMTP dialogue (no TLS, no AUTH offered) and writes
' each message, as received, into a file of its own in the folder it is given.
'   SmtpReceiver.exe FOLDER [PORT]    runs until its process ends
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class SmtpReceiver
    Implements IDisposable

    Private ReadOnly mListener As TcpListener
    Private ReadOnly mFolder As String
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
                ThreadPool.QueueUserWorkItem(Sub() Serve(objClient))
            Loop
        Catch ex As SocketException
            ' The listener was stopped.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(objClient As TcpClient)
        Dim objEncoding As Encoding = Encoding.GetEncoding("ISO-8859-1")
        Using objClient
            Dim objStream As NetworkStream = objClient.GetStream()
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
                        objWriter.WriteLine("250 localhost")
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
