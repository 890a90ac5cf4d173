' Stand-in for the mail server: a small SMTP server on 127.0.0.1 that stores each message it
' receives as a file (mensaje-N.eml) in a folder.
' Use: SmtpSink.exe [port (2525)] [folder (correo)]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class Servidor
    Private ReadOnly _escucha As TcpListener
    Private ReadOnly _carpeta As String
    Private _mensajes As Integer

    Public Sub New(puerto As Integer, carpeta As String)
        _escucha = New TcpListener(IPAddress.Loopback, puerto)
        _carpeta = carpeta
        Directory.CreateDirectory(carpeta)
    End Sub

    Public ReadOnly Property Puerto As Integer
        Get
            Return CType(_escucha.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub Iniciar()
        _escucha.Start()
        Dim hilo As New Thread(Sub()
                                   Do
                                       Dim cliente = _escucha.AcceptTcpClient()
                                       Dim sesion As New Thread(Sub() Atender(cliente)) With {.IsBackground = True}
                                       sesion.Start()
                                   Loop
                               End Sub) With {.IsBackground = True}
        hilo.Start()
    End Sub

    Private Sub Atender(cliente As TcpClient)
        Dim flujo = cliente.GetStream()
        Using lector As New StreamReader(flujo), escritor As New StreamWriter(flujo) With {.AutoFlush = True, .NewLine = vbCrLf}
            escritor.WriteLine("220 localhost SmtpSink")
            Dim sobre As New List(Of String)
            Do
                Dim linea = lector.ReadLine()
                If linea Is Nothing Then Exit Do
                Dim orden = linea.Split(" "c)(0).ToUpperInvariant
                Select Case orden
                    Case "EHLO", "HELO" : escritor.WriteLine("250 localhost")
                    Case "MAIL", "RCPT" : sobre.Add(linea) : escritor.WriteLine("250 OK")
                    ' DATA is taken even with no MAIL or RCPT before it, where an SMTP server
                    ' answers 503, and the envelope lines are stored without any check.
                    Case "DATA"
                        escritor.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                        Dim texto As New Text.StringBuilder
                        For Each l In sobre : texto.AppendLine("X-Envelope: " & l) : Next
                        Do
                            Dim l = lector.ReadLine()
                            ' Text is stored even when the connection closes before the final dot,
                            ' whereas SMTP treats such a message as not delivered.
                            If l Is Nothing OrElse l = "." Then Exit Do
                            texto.AppendLine(If(l.StartsWith(".."), l.Substring(1), l))
                        Loop
                        Dim n = Interlocked.Increment(_mensajes)
                        File.WriteAllText(Path.Combine(_carpeta, $"mensaje-{n}.eml"), texto.ToString)
                        sobre.Clear()
                        escritor.WriteLine("250 OK stored")
                    Case "QUIT" : escritor.WriteLine("221 Bye") : Exit Do
                    Case "RSET" : sobre.Clear() : escritor.WriteLine("250 OK")
                    Case "NOOP" : escritor.WriteLine("250 OK")
                    Case Else : escritor.WriteLine("502 Command not implemented")
                End Select
            Loop
        End Using
        cliente.Close()
    End Sub
End Class

Module Programa
    Sub Main(args As String())
        Dim servidor As New Servidor(If(args.Length > 0, CInt(args(0)), 2525), If(args.Length > 1, args(1), "correo"))
        servidor.Iniciar()
        Console.WriteLine($"SmtpSink en 127.0.0.1:{servidor.Puerto}")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
