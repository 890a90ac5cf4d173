' Stand-in for SQL Server: a small listener on 127.0.0.1 that speaks the part of its wire protocol
' (TDS 7.4) that System.Data.SqlClient uses for a login, a query without parameters (SQLBatch) and
' sp_executesql with parameters (RPC). Each statement runs through the host stand-in's
' SqlHelper.ExecuteDatatable (T-SQL rewriting and database functions included) on the SQLite file
' that the login names (Initial Catalog); the rows go back with their column types, a failure as an
' error message. No encryption, no MARS, no transactions.
' Use: SqlServer.exe [port (14330)], from the folder that holds the database file.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports LORVAVEX.PROCNASA.DataAccess

Public Class Servidor
    Private ReadOnly _escucha As TcpListener
    Private Shared ReadOnly Intercalacion As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New(puerto As Integer)
        _escucha = New TcpListener(IPAddress.Loopback, puerto)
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
        Dim base As String = Nothing
        Using cliente
            Dim flujo = cliente.GetStream()
            Try
                Do
                    Dim tipo As Byte
                    Dim mensaje = Leer(flujo, tipo)
                    If mensaje Is Nothing Then Exit Do
                    ' Other message types, such as the attention a client sends to cancel a
                    ' command, get no reply here, while SQL Server acknowledges them.
                    Select Case tipo
                        Case &H12 : Enviar(flujo, {0, 0, &HB, 0, 6, 1, 0, &H11, 0, 1, &HFF, &HF, 0, 7, &HD0, 0, 0, 2})
                        ' Any login is accepted: user and password are never read, only the
                        ' database name, where SQL Server rejects a wrong login.
                        Case &H10 : base = Cadena(mensaje, BitConverter.ToUInt16(mensaje, 68), BitConverter.ToUInt16(mensaje, 70)) : Enviar(flujo, Acceso())
                        Case &H1 : Enviar(flujo, Responder(Cadena(mensaje, BitConverter.ToInt32(mensaje, 0), (mensaje.Length - BitConverter.ToInt32(mensaje, 0)) \ 2), base, {}))
                        Case &H3 : Enviar(flujo, Procedimiento(mensaje, base))
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ''' <summary>One message of the client (its packets joined), without headers; Nothing at the end.</summary>
    Private Shared Function Leer(flujo As Stream, ByRef tipo As Byte) As Byte()
        Dim mensaje As New MemoryStream
        Dim cabecera(7) As Byte
        Do
            If Not LeerTodo(flujo, cabecera) Then Return Nothing
            tipo = cabecera(0)
            Dim cuerpo(cabecera(2) * 256 + cabecera(3) - 9) As Byte
            If Not LeerTodo(flujo, cuerpo) Then Return Nothing
            mensaje.Write(cuerpo, 0, cuerpo.Length)
        Loop Until (cabecera(1) And 1) = 1
        Return mensaje.ToArray
    End Function

    Private Shared Function LeerTodo(flujo As Stream, buffer As Byte()) As Boolean
        Dim leidos = 0
        While leidos < buffer.Length
            Dim n = flujo.Read(buffer, leidos, buffer.Length - leidos)
            If n = 0 Then Return False
            leidos += n
        End While
        Return True
    End Function

    ''' <summary>Sends a reply (type 4) in packets of at most 4096 bytes.</summary>
    Private Shared Sub Enviar(flujo As Stream, datos As Byte())
        Dim posicion = 0, id = 1
        Do
            Dim n = Math.Min(4088, datos.Length - posicion)
            Dim ultimo = posicion + n >= datos.Length
            Dim paquete(n + 7) As Byte
            paquete(0) = 4 : paquete(1) = If(ultimo, 1, 0) : paquete(2) = CByte((n + 8) >> 8) : paquete(3) = CByte((n + 8) And &HFF)
            paquete(6) = CByte(id And &HFF)
            Array.Copy(datos, posicion, paquete, 8, n)
            flujo.Write(paquete, 0, paquete.Length)
            posicion += n : id += 1
            If ultimo Then Exit Do
        Loop
    End Sub

    Private Shared Function Cadena(datos As Byte(), inicio As Integer, caracteres As Integer) As String
        Return Encoding.Unicode.GetString(datos, inicio, caracteres * 2)
    End Function

    ''' <summary>LOGINACK, the collation ENVCHANGE and DONE.</summary>
    Private Shared Function Acceso() As Byte()
        Dim r As New BinaryWriter(New MemoryStream)
        Dim programa = Encoding.Unicode.GetBytes("SqlServer")
        r.Write(CByte(&HAD)) : r.Write(CUShort(10 + programa.Length)) : r.Write(CByte(1))
        r.Write(New Byte() {&H74, 0, 0, 4}) : r.Write(CByte(programa.Length \ 2)) : r.Write(programa) : r.Write(New Byte() {&HF, 0, 7, &HD0})
        r.Write(New Byte() {&HE3, 8, 0, 7, 5}) : r.Write(Intercalacion) : r.Write(CByte(0))
        Fin(r, 0, 0)
        Return CType(r.BaseStream, MemoryStream).ToArray
    End Function

    Private Shared Sub Fin(r As BinaryWriter, estado As UShort, renglones As Long)
        r.Write(CByte(&HFD)) : r.Write(estado) : r.Write(CUShort(&HC1)) : r.Write(renglones)
    End Sub

    ''' <summary>sp_executesql: the statement, the declarations, then each parameter's name and value.</summary>
    Private Function Procedimiento(m As Byte(), base As String) As Byte()
        Dim p = BitConverter.ToInt32(m, 0) + 2 + 2 + 2
        Dim consulta As String = Nothing
        Dim parametros As New List(Of SqlParameter)
        Dim i = 0
        While p < m.Length
            Dim nombre = Cadena(m, p + 1, m(p)) : p += 1 + m(p) * 2 + 1
            Dim tipo = m(p) : p += 1
            Dim valor As Object = DBNull.Value
            Select Case tipo
                Case &HE7
                    ' NVARCHAR: maximum length, collation, then the value (FFFF: NULL).
                    p += 2 + 5
                    Dim largo = BitConverter.ToUInt16(m, p) : p += 2
                    If largo <> &HFFFF Then valor = Cadena(m, p, largo \ 2) : p += largo
                Case &H26
                    ' INTN: maximum length, then the value's length (0: NULL) and bytes.
                    p += 1
                    Dim largo = m(p) : p += 1
                    If largo = 4 Then valor = BitConverter.ToInt32(m, p)
                    If largo = 8 Then valor = BitConverter.ToInt64(m, p)
                    p += largo
                Case Else
                    ' A parameter of any type other than NVARCHAR or INTN ends the call with an
                    ' error here; SQL Server takes every type.
                    Return Falla("Tipo de parámetro no soportado: 0x" & tipo.ToString("X2"))
            End Select
            If i = 0 Then consulta = valor.ToString
            ' The second value, the declarations, is skipped, so no value is converted to its
            ' declared type as SQL Server does.
            If i > 1 Then parametros.Add(New SqlParameter(nombre, valor))
            i += 1
        End While
        Return Responder(consulta, base, parametros.ToArray)
    End Function

    ''' <summary>Runs the statement and answers its rows (COLMETADATA, ROWs, DONE) or its error.</summary>
    Private Function Responder(consulta As String, base As String, parametros As SqlParameter()) As Byte()
        Dim tabla As DataTable
        Try
            tabla = SqlHelper.ExecuteDatatable(consulta, $"Data Source={base};Version=3", parametros)
        Catch ex As Exception
            Return Falla(ex.Message)
        End Try
        Dim r As New BinaryWriter(New MemoryStream)
        If tabla.Columns.Count > 0 Then
            Dim tipos = tabla.Columns.Cast(Of DataColumn).Select(Function(c) Tipo(tabla, c)).ToArray
            Dim escalas = tabla.Columns.Cast(Of DataColumn).Select(Function(c) tabla.Rows.Cast(Of DataRow).Where(Function(f) TypeOf f(c) Is Decimal).Select(Function(f) (Decimal.GetBits(CDec(f(c)))(3) >> 16) And &HFF).DefaultIfEmpty(0).Max).ToArray
            r.Write(CByte(&H81)) : r.Write(CUShort(tabla.Columns.Count))
            For c = 0 To tabla.Columns.Count - 1
                r.Write(0) : r.Write(CUShort(1))
                Select Case tipos(c)
                    Case "I4" : r.Write(New Byte() {&H26, 4})
                    Case "I8" : r.Write(New Byte() {&H26, 8})
                    Case "F8" : r.Write(New Byte() {&H6D, 8})
                    Case "D" : r.Write(New Byte() {&H6A, &H11, &H26, CByte(escalas(c))})
                    ' Every other column, dates and binary ones included, travels as NVARCHAR
                    ' text, so the client reads a string where SQL Server sends the column's own
                    ' type.
                    Case Else : r.Write(New Byte() {&HE7, &H40, &H1F}) : r.Write(Intercalacion)
                End Select
                Dim nombre = Encoding.Unicode.GetBytes(tabla.Columns(c).ColumnName)
                r.Write(CByte(nombre.Length \ 2)) : r.Write(nombre)
            Next
            For Each fila As DataRow In tabla.Rows
                r.Write(CByte(&HD1))
                For c = 0 To tabla.Columns.Count - 1
                    Dim v = fila(c)
                    If IsDBNull(v) Then
                        r.Write(If(tipos(c) = "S", New Byte() {&HFF, &HFF}, New Byte() {0}))
                        Continue For
                    End If
                    Select Case tipos(c)
                        Case "I4" : r.Write(CByte(4)) : r.Write(Convert.ToInt32(v))
                        Case "I8" : r.Write(CByte(8)) : r.Write(Convert.ToInt64(v))
                        Case "F8" : r.Write(CByte(8)) : r.Write(Convert.ToDouble(v))
                        Case "D"
                            ' Adding a zero of the column's scale brings the value to that scale.
                            Dim bits = Decimal.GetBits(CDec(v) + New Decimal(0, 0, 0, False, CByte(escalas(c))))
                            r.Write(CByte(&H11)) : r.Write(CByte(If(bits(3) < 0, 0, 1)))
                            r.Write(bits(0)) : r.Write(bits(1)) : r.Write(bits(2)) : r.Write(0)
                        Case Else
                            Dim texto = Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                            r.Write(CUShort(texto.Length)) : r.Write(texto)
                    End Select
                Next
            Next
        End If
        ' For a statement without result columns the count is 0, so a client's ExecuteNonQuery
        ' gets 0 here, where SQL Server reports the rows changed.
        Fin(r, &H10, tabla.Rows.Count)
        Return CType(r.BaseStream, MemoryStream).ToArray
    End Function

    ''' <summary>How a column travels: I4, I8, F8, D (decimal) or S (string), by its type or its first value's.</summary>
    Private Shared Function Tipo(tabla As DataTable, columna As DataColumn) As String
        Dim t = columna.DataType
        If t Is GetType(Object) Then
            Dim primero = tabla.Rows.Cast(Of DataRow).Select(Function(f) f(columna)).FirstOrDefault(Function(v) Not IsDBNull(v))
            If primero IsNot Nothing Then t = primero.GetType
        End If
        ' Byte and Int16 travel as int here, where SQL Server sends tinyint and smallint.
        If t Is GetType(Int32) OrElse t Is GetType(Int16) OrElse t Is GetType(Byte) Then Return "I4"
        If t Is GetType(Int64) Then Return "I8"
        If t Is GetType(Double) OrElse t Is GetType(Single) Then Return "F8"
        If t Is GetType(Decimal) Then Return "D"
        Return "S"
    End Function

    ''' <summary>An ERROR token with the message and a DONE that marks the error.</summary>
    Private Shared Function Falla(mensaje As String) As Byte()
        Dim r As New BinaryWriter(New MemoryStream)
        Dim texto = Encoding.Unicode.GetBytes(mensaje)
        Dim servidor = Encoding.Unicode.GetBytes("SqlServer")
        r.Write(CByte(&HAA)) : r.Write(CUShort(4 + 1 + 1 + 2 + texto.Length + 1 + servidor.Length + 1 + 4))
        ' The error number is fixed at 50000 whatever failed, so SqlException.Number never shows
        ' SQL Server's own number for the error.
        r.Write(50000) : r.Write(CByte(1)) : r.Write(CByte(16))
        r.Write(CUShort(texto.Length \ 2)) : r.Write(texto)
        r.Write(CByte(servidor.Length \ 2)) : r.Write(servidor) : r.Write(CByte(0)) : r.Write(1)
        Fin(r, 2, 0)
        Return CType(r.BaseStream, MemoryStream).ToArray
    End Function
End Class

Module Programa
    Sub Main(args As String())
        Dim servidor As New Servidor(If(args.Length > 0, CInt(args(0)), 14330))
        servidor.Iniciar()
        Console.WriteLine($"SqlServer en 127.0.0.1,{servidor.Puerto}")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
