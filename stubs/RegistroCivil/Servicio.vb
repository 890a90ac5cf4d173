' Stand-in for Ecuador's civil-registry web service: a small SOAP service on 127.0.0.1 that
' answers BusquedaPorNui from the citizens file it ships (ciudadanos.csv), CodigoError 000 when
' the NUI is found and 001 when it is not.
' Use: RegistroCivil.exe [port (8733)] [citizens file (ciudadanos.csv beside the program)]
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class Servicio
    Private Const Espacio As String = "http://www.registrocivil.gob.ec"
    Private ReadOnly _escucha As New HttpListener
    Private ReadOnly _ciudadanos As New Dictionary(Of String, Dictionary(Of String, String))

    Public Sub New(puerto As Integer, archivo As String)
        _escucha.Prefixes.Add($"http://127.0.0.1:{puerto}/")
        Dim lineas = File.ReadAllLines(archivo)
        Dim columnas = lineas(0).Split(";"c)
        For Each linea In lineas.Skip(1).Where(Function(l) l.Trim <> "")
            Dim valores = linea.Split(";"c)
            _ciudadanos(valores(0)) = columnas.Select(Function(c, i) New KeyValuePair(Of String, String)(c, valores(i))).ToDictionary(Function(p) p.Key, Function(p) p.Value)
        Next
    End Sub

    Public Sub Iniciar()
        _escucha.Start()
        Dim hilo As New Thread(Sub()
                                   Do
                                       Dim contexto = _escucha.GetContext()
                                       ThreadPool.QueueUserWorkItem(Sub()
                                                                        Try
                                                                            Responder(contexto)
                                                                        Catch ex As Exception
                                                                            contexto.Response.StatusCode = 500
                                                                            contexto.Response.Close()
                                                                        End Try
                                                                    End Sub)
                                   Loop
                               End Sub) With {.IsBackground = True}
        hilo.Start()
    End Sub

    Private Sub Responder(contexto As HttpListenerContext)
        Dim peticion = New StreamReader(contexto.Request.InputStream).ReadToEnd()
        Dim nui = Regex.Match(peticion, "<(?:\w+:)?NUI[^>]*>([^<]*)<").Groups(1).Value.Trim
        Dim campos As New Dictionary(Of String, String)
        If _ciudadanos.ContainsKey(nui) Then
            campos = New Dictionary(Of String, String)(_ciudadanos(nui))
            campos("CodigoError") = "000"
        Else
            campos("CodigoError") = "001"
        End If
        ' The citizen's elements carry no namespace and come in the order of their names.
        Dim cuerpo = String.Join("", campos.Where(Function(c) c.Key <> "NUI").OrderBy(Function(c) c.Key, StringComparer.Ordinal).Select(Function(c) $"<{c.Key}>{SecurityElement.Escape(c.Value)}</{c.Key}>"))
        Dim respuesta = "<?xml version=""1.0"" encoding=""utf-8""?><s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body>" &
                        $"<r:BusquedaPorNuiResponse xmlns:r=""{Espacio}""><r:return>{cuerpo}</r:return></r:BusquedaPorNuiResponse></s:Body></s:Envelope>"
        Dim datos = Text.Encoding.UTF8.GetBytes(respuesta)
        contexto.Response.ContentType = "text/xml; charset=utf-8"
        contexto.Response.KeepAlive = False
        contexto.Response.ContentLength64 = datos.Length
        contexto.Response.OutputStream.Write(datos, 0, datos.Length)
        contexto.Response.Close()
    End Sub
End Class

Module Programa
    Sub Main(args As String())
        Dim puerto = If(args.Length > 0, CInt(args(0)), 8733)
        Dim archivo = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ciudadanos.csv"))
        Dim servicio As New Servicio(puerto, archivo)
        servicio.Iniciar()
        Console.WriteLine($"RegistroCivil en http://127.0.0.1:{puerto}/RegistroCivil")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
