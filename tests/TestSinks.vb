Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The SMTP server of the mail tests: a listener on 127.0.0.1 that speaks enough SMTP for
''' System.Net.Mail and records each message it is sent (envelope lines and data).
''' </summary>
Public Class SmtpSink
    Implements IDisposable
    Private ReadOnly objListener As TcpListener
    ''' <summary>
    ''' This list is shared between the serving thread and the test: Serve adds to it under SyncLock
    ''' on the list itself, so a test reading it while mail may still arrive should lock it too.
    ''' Each entry holds one transaction: its MAIL FROM and RCPT TO lines, then its data lines.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Port As Integer

    ''' <summary>
    ''' The listener binds port 0 on the loopback address, so the system picks a free port, and Port
    ''' records that port so tests can point the mail settings at it.
    ''' </summary>
    Public Sub New()
        objListener = New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Port = CType(objListener.LocalEndpoint, IPEndPoint).Port
        Dim objThread As New Thread(AddressOf Serve)
        ' A background thread neither blocks the constructor nor keeps the test process alive
        ' after the tests finish.
        objThread.IsBackground = True
        objThread.Start()
    End Sub

    ''' <summary>
    ''' Handles one connection at a time, in order. The outer loop ends only when an exception
    ''' leaves the Try, for example AcceptTcpClient failing once Dispose stops the listener, and the
    ''' empty Catch lets the thread end quietly.
    ''' </summary>
    Private Sub Serve()
        Try
            While True
                Using objClient As TcpClient = objListener.AcceptTcpClient()
                    Dim objReader As New StreamReader(objClient.GetStream(), Text.Encoding.ASCII)
                    Dim objWriter As New StreamWriter(objClient.GetStream(), Text.Encoding.ASCII)
                    ' The client waits for each reply before it sends its next command, so every
                    ' reply must go out at once. SMTP lines end in CRLF, which NewLine sets.
                    objWriter.AutoFlush = True
                    objWriter.NewLine = vbCrLf
                    objWriter.WriteLine("220 sink ready")
                    Dim sbMessage As New Text.StringBuilder
                    Do
                        Dim strLine As String = objReader.ReadLine()
                        If strLine Is Nothing Then Exit Do
                        ' Commands match case-insensitively on an upper-cased copy, while the line
                        ' as received is what gets recorded.
                        Dim strCommand As String = strLine.ToUpperInvariant()
                        If strCommand.StartsWith("MAIL FROM") OrElse strCommand.StartsWith("RCPT TO") Then
                            sbMessage.AppendLine(strLine)
                            objWriter.WriteLine("250 OK")
                        ElseIf strCommand = "DATA" Then
                            objWriter.WriteLine("354 end with <CRLF>.<CRLF>")
                            Do
                                strLine = objReader.ReadLine()
                                ' Data lines are read until a line holding only "." or the end of
                                ' the stream. The terminating dot itself is not recorded.
                                If strLine Is Nothing OrElse strLine = "." Then Exit Do
                                sbMessage.AppendLine(strLine)
                            Loop
                            ' The message is stored only once its data is complete. Clearing the
                            ' builder afterwards means a second transaction on the same connection
                            ' starts empty.
                            SyncLock Messages
                                Messages.Add(sbMessage.ToString())
                            End SyncLock
                            sbMessage.Clear()
                            objWriter.WriteLine("250 OK")
                        ElseIf strCommand.StartsWith("QUIT") Then
                            objWriter.WriteLine("221 bye")
                            Exit Do
                        Else
                            ' Any other command, such as the greeting or RSET, gets a generic 250
                            ' so the client carries on.
                            objWriter.WriteLine("250 sink")
                        End If
                    Loop
                End Using
            End While
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes the pending AcceptTcpClient throw, which ends Serve.
        objListener.Stop()
    End Sub
End Class

''' <summary>
''' The SMS gateway of the SMS tests: an HTTP listener on 127.0.0.1 that answers 200 and records
''' each request's target (path and query, unescaped).
''' </summary>
Public Class GatewaySink
    Implements IDisposable
    Private ReadOnly objListener As TcpListener
    ''' <summary>
    ''' This list is shared with the serving thread, which adds to it under SyncLock on the list
    ''' itself.
    ''' </summary>
    Public ReadOnly Requests As New List(Of String)
    Public ReadOnly Port As Integer

    Public Sub New()
        objListener = New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Port = CType(objListener.LocalEndpoint, IPEndPoint).Port
        Dim objThread As New Thread(AddressOf Serve)
        objThread.IsBackground = True
        objThread.Start()
    End Sub

    Public ReadOnly Property Url As String
        Get
            ' Url has no trailing slash, so callers append the path and query themselves.
            Return "http://127.0.0.1:" & Port
        End Get
    End Property

    ''' <summary>
    ''' Each connection carries one request. The request line is kept, the header lines are skipped
    ''' up to the blank line or the end of the stream, and any body is left unread.
    ''' </summary>
    Private Sub Serve()
        Try
            While True
                Using objClient As TcpClient = objListener.AcceptTcpClient()
                    Dim objReader As New StreamReader(objClient.GetStream(), Text.Encoding.ASCII)
                    Dim strRequestLine As String = objReader.ReadLine()
                    Dim strLine As String = strRequestLine
                    While strLine IsNot Nothing AndAlso strLine <> ""
                        strLine = objReader.ReadLine()
                    End While
                    If strRequestLine IsNot Nothing Then
                        SyncLock Requests
                            ' The target is the second space-separated field of the request line.
                            ' For example, "GET /send?to=1%202 HTTP/1.1" is recorded as
                            ' "/send?to=1 2".
                            Requests.Add(Uri.UnescapeDataString(strRequestLine.Split(" "c)(1)))
                        End SyncLock
                    End If
                    ' Content-Length 2 matches the "OK" body. Connection: close tells the client
                    ' not to reuse the socket, since the Using closes it right after this write.
                    Dim bytResponse As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 2" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & "OK")
                    objClient.GetStream().Write(bytResponse, 0, bytResponse.Length)
                End Using
            End While
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        objListener.Stop()
    End Sub
End Class
