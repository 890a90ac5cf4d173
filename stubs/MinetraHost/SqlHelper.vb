' Stand-in for the MINETRA host's data access (SqlHelper of PROCNASA and EVRERA): it runs the
' plug-in's SQL on SQLite through Mono.Data.Sqlite, after rewriting the few T-SQL constructs
' that the plug-in sends into SQLite's dialect. It is no general T-SQL parser.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace LORVAVEX.PROCNASA.DataAccess

    Public Class SqlHelper

        Public Shared Function ExecuteDatatable(sql As String, conn As String, ParamArray parametros As SqlParameter()) As DataTable
            Return CType(Ejecutar(sql, conn, parametros, 0), DataTable)
        End Function

        ''' <summary>First column of the first row; Nothing when no row comes back.</summary>
        Public Shared Function ExecuteScalar(sql As String, conn As String, ParamArray parametros As SqlParameter()) As Object
            Return Ejecutar(sql, conn, parametros, 1)
        End Function

        Public Shared Function ExecuteNonQuery(sql As String, conn As String, ParamArray parametros As SqlParameter()) As Integer
            Return CInt(Ejecutar(sql, conn, parametros, 2))
        End Function

        ''' <summary>The SQLite connection for a setting in SQL Server form: the file that Initial
        ''' Catalog names. A SQLite connection string stays as it is.</summary>
        Public Shared Function CadenaSqlite(conn As String) As String
            Dim m = Regex.Match(conn, "Initial Catalog\s*=\s*([^;]+)", RegexOptions.IgnoreCase)
            Return If(m.Success, $"Data Source={m.Groups(1).Value.Trim};Version=3", conn)
        End Function

        ''' <summary>mode 0: table, 1: scalar, 2: rows changed.</summary>
        Private Shared Function Ejecutar(sql As String, conn As String, parametros As SqlParameter(), mode As Integer) As Object
            conn = CadenaSqlite(conn)
            FntSaldoCxC.Conexion = conn
            Using cn As New SqliteConnection(conn)
                cn.Open()
                Return Lote(sql.Trim, cn, parametros, mode)
            End Using
        End Function

        ''' <summary>Runs an IF EXISTS (...) stmt|BEGIN..END [ELSE stmt|BEGIN..END] batch, or a plain one.</summary>
        Private Shared Function Lote(sql As String, cn As SqliteConnection, parametros As SqlParameter(), mode As Integer) As Object
            Dim m = Regex.Match(sql, "^if\s+exists\s*\(", RegexOptions.IgnoreCase)
            ' Only a batch that begins with IF EXISTS is branched here; any other IF goes to
            ' SQLite as written, and text after the chosen block or the ELSE block is not run,
            ' where SQL Server runs it.
            If Not m.Success Then Return Comando(ToSqlite(sql), cn, parametros, mode)
            Dim fin = CierreParentesis(sql, m.Length - 1)
            Dim condicion = sql.Substring(m.Length - 1, fin - m.Length + 2)
            Dim existe = CLng(Comando(ToSqlite("SELECT EXISTS" & condicion), cn, parametros, 1)) <> 0
            Dim resto = sql.Substring(fin + 1).Trim
            Dim entonces = Bloque(resto)
            resto = resto.Substring(entonces.Length).Trim
            Dim sino As String = Nothing
            If Regex.IsMatch(resto, "^else\b", RegexOptions.IgnoreCase) Then sino = Bloque(resto.Substring(4).Trim)
            Dim elegido = If(existe, entonces, sino)
            If elegido Is Nothing Then Return If(mode = 0, New DataTable, If(mode = 1, Nothing, CObj(0)))
            elegido = elegido.Trim
            If Regex.IsMatch(elegido, "^begin\b", RegexOptions.IgnoreCase) Then elegido = elegido.Substring(5, elegido.Length - 8)
            Return Lote(elegido.Trim, cn, parametros, mode)
        End Function

        ''' <summary>The leading BEGIN..END block, or the statement up to a top-level ELSE.</summary>
        Private Shared Function Bloque(sql As String) As String
            Dim profundidad = 0, nivel = 0
            For Each p As Match In Regex.Matches(sql, "'[^']*'|\(|\)|\b(begin|case|end|else)\b", RegexOptions.IgnoreCase)
                Select Case p.Value.ToLower
                    Case "(" : profundidad += 1
                    Case ")" : profundidad -= 1
                    Case "begin", "case" : If profundidad = 0 Then nivel += 1
                    Case "end"
                        If profundidad = 0 Then
                            nivel -= 1
                            If nivel = 0 AndAlso Regex.IsMatch(sql, "^begin\b", RegexOptions.IgnoreCase) Then Return sql.Substring(0, p.Index + 3)
                        End If
                    Case "else" : If profundidad = 0 AndAlso nivel = 0 Then Return sql.Substring(0, p.Index)
                End Select
            Next
            Return sql
        End Function

        Private Shared Function Comando(sql As String, cn As SqliteConnection, parametros As SqlParameter(), mode As Integer) As Object
            Using cmd As New SqliteCommand(sql, cn)
                If parametros IsNot Nothing Then
                    For Each p In parametros
                        ' A parameter whose Value is Nothing goes to SQLite as NULL, whereas
                        ' SqlClient leaves it out and SQL Server then reports it as not supplied.
                        cmd.Parameters.AddWithValue(p.ParameterName, If(p.Value, DBNull.Value))
                    Next
                End If
                Select Case mode
                    Case 0
                        Dim dt As New DataTable
                        Using rd = cmd.ExecuteReader()
                            dt.Load(rd)
                        End Using
                        Return dt
                    Case 1
                        Using rd = cmd.ExecuteReader()
                            Do
                                If rd.FieldCount > 0 Then Return If(rd.Read(), rd.GetValue(0), Nothing)
                            Loop While rd.NextResult()
                        End Using
                        Return Nothing
                    Case Else
                        Return cmd.ExecuteNonQuery()
                End Select
            End Using
        End Function

        ''' <summary>Index of the parenthesis that closes the one at abre (quotes skipped).</summary>
        Private Shared Function CierreParentesis(sql As String, abre As Integer) As Integer
            Dim profundidad = 0, enCadena = False
            For i = abre To sql.Length - 1
                Dim c = sql(i)
                If c = "'"c Then enCadena = Not enCadena
                If enCadena Then Continue For
                If c = "("c Then profundidad += 1
                If c = ")"c Then
                    profundidad -= 1
                    If profundidad = 0 Then Return i
                End If
            Next
            Return sql.Length - 1
        End Function

        ''' <summary>Splits the arguments of a call whose parenthesis opens at abre.</summary>
        Private Shared Function Argumentos(sql As String, abre As Integer, cierra As Integer) As List(Of String)
            Dim lista As New List(Of String), profundidad = 0, enCadena = False, inicio = abre + 1
            For i = abre + 1 To cierra - 1
                Dim c = sql(i)
                If c = "'"c Then enCadena = Not enCadena
                If enCadena Then Continue For
                If c = "("c Then profundidad += 1
                If c = ")"c Then profundidad -= 1
                If c = ","c AndAlso profundidad = 0 Then lista.Add(sql.Substring(inicio, i - inicio).Trim) : inicio = i + 1
            Next
            lista.Add(sql.Substring(inicio, cierra - inicio).Trim)
            Return lista
        End Function

        ''' <summary>Rewrites the T-SQL constructs that the plug-in uses into SQLite's dialect.</summary>
        Public Shared Function ToSqlite(sql As String) As String
            Const op = RegexOptions.IgnoreCase
            sql = Regex.Replace(sql, "\bdbo\.", "", op)
            sql = Regex.Replace(sql, "\bisnull\s*\(", "IFNULL(", op)
            ' SQL Server's GETDATE gives a datetime with milliseconds; SQLite's datetime gives
            ' text with whole seconds only.
            sql = Regex.Replace(sql, "\bgetdate\s*\(\s*\)", "datetime('now','localtime')", op)
            ' SQLite's LENGTH counts trailing spaces, which SQL Server's LEN leaves out.
            sql = Regex.Replace(sql, "\blen\s*\(", "LENGTH(", op)
            ' changes() counts only the rows of the last INSERT, UPDATE or DELETE, while SQL
            ' Server's @@ROWCOUNT also counts the rows a SELECT returned.
            sql = Regex.Replace(sql, "\s*;?\s*\bselect\s+@@rowcount", "; SELECT changes()", op)
            ' SQL Server reads such a literal by the session's date format; here it is always
            ' taken as month first.
            sql = Regex.Replace(sql, "'(\d{2})/(\d{2})/(\d{4})'", "'$3-$1-$2'")
            sql = Regex.Replace(sql, "cast\s*\(\s*floor\s*\(\s*cast\s*\(\s*([^()]+?)\s+as\s+float\s*\)\s*\)\s+as\s+datetime\s*\)", "date($1)", op)
            ' CONVERT(type, x[, style])
            Dim m = Regex.Match(sql, "\bconvert\s*\(", op)
            While m.Success
                Dim abre = m.Index + m.Length - 1, cierra = CierreParentesis(sql, abre)
                Dim args = Argumentos(sql, abre, cierra)
                Dim nuevo As String
                If args.Count > 2 AndAlso args(2) = "106" Then
                    nuevo = $"(strftime('%d',{args(1)})||' '||substr('JanFebMarAprMayJunJulAugSepOctNovDec',strftime('%m',{args(1)})*3-2,3)||' '||strftime('%Y',{args(1)}))"
                ElseIf args.Count > 2 AndAlso args(2) = "114" Then
                    ' SQL Server's style 114 gives the actual milliseconds, where this always
                    ' writes 000.
                    nuevo = $"(strftime('%H:%M:%S',{args(1)})||':000')"
                Else
                    ' Styles other than 106 and 114 are ignored here, and SQLite does not cut a
                    ' value to a length such as varchar(10), as SQL Server does.
                    nuevo = $"CAST({args(1)} AS {args(0)})"
                End If
                sql = sql.Substring(0, m.Index) & nuevo & sql.Substring(cierra + 1)
                m = Regex.Match(sql, "\bconvert\s*\(", op)
            End While
            ' TOP n / TOP(n): LIMIT n at the end of that select (its parenthesis, or the statement).
            m = Regex.Match(sql, "\btop\s*(\(\s*(\d+)\s*\)|(\d+))", op)
            While m.Success
                Dim n = If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value)
                Dim profundidad = 0, enCadena = False, fin = sql.Length
                For i = m.Index + m.Length To sql.Length - 1
                    Dim c = sql(i)
                    If c = "'"c Then enCadena = Not enCadena
                    If enCadena Then Continue For
                    If c = "("c Then profundidad += 1
                    If c = ")"c Then profundidad -= 1
                    If profundidad < 0 OrElse (c = ";"c AndAlso profundidad = 0) Then fin = i : Exit For
                Next
                Dim cuerpo = sql.Substring(m.Index + m.Length, fin - m.Index - m.Length).TrimEnd
                sql = sql.Substring(0, m.Index) & cuerpo & " LIMIT " & n & sql.Substring(fin)
                m = Regex.Match(sql, "\btop\s*(\(\s*(\d+)\s*\)|(\d+))", op)
            End While
            Return sql
        End Function

    End Class

    ''' <summary>The database's FNT_SEMAFOROSALDOCXCFACTURA(cuenta, referencia): the pending
    ''' balance (charges less credits) of an invoice reference in ePoliza.</summary>
    <SqliteFunction(Name:="FNT_SEMAFOROSALDOCXCFACTURA", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class FntSaldoCxC
        Inherits SqliteFunction

        <ThreadStatic> Friend Shared Conexion As String

        Public Overrides Function Invoke(args() As Object) As Object
            Using cn As New SqliteConnection(Conexion)
                cn.Open()
                Using cmd As New SqliteCommand("SELECT IFNULL(SUM(Cargo),0) - IFNULL(SUM(Credito),0) FROM ePoliza WHERE num_doc > 0 AND CveCtaContable = @c AND NumReferencia = @r", cn)
                    cmd.Parameters.AddWithValue("@c", args(0))
                    cmd.Parameters.AddWithValue("@r", args(1))
                    Return cmd.ExecuteScalar()
                End Using
            End Using
        End Function
    End Class

    ''' <summary>The database's fnt_CXP_SaldoXFactura(cuenta, referencia): the pending balance of a
    ''' supplier invoice, credits less charges of that reference in ePoliza.</summary>
    <SqliteFunction(Name:="fnt_CXP_SaldoXFactura", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class FntSaldoCxP
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            Return 0 - CDbl(New FntSaldoCxC().Invoke(args))
        End Function
    End Class

End Namespace

Namespace LORVAVEX.EVRERA.DataAccess
    Public Class SqlHelper
        Inherits LORVAVEX.PROCNASA.DataAccess.SqlHelper
    End Class
End Namespace
