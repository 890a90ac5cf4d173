' The start: does the ERP's part around the plug-in. It opens a document of a book in the host's
' edit form, applies the field values and grid cells given on the command line, calls one
' dispatcher of the plug-in (or a catalogue) and prints the result, each dialog shown and how it
' was answered, and everything on the form that changed.
Imports System.Configuration
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.MINETRA.xBook
Imports LORVAVEX.PROCNASA.DataAccess

Module Programa

    ''' <summary>
    ''' Arguments are read as "--name value" pairs, and the method returns 0 on success or 1 after
    ''' any exception.
    ''' </summary>
    Function Main(args As String()) As Integer
        Dim opciones As New List(Of KeyValuePair(Of String, String))
        ' The loop steps two at a time and stops at Length - 2, so a trailing name with no value
        ' is ignored.
        For i = 0 To args.Length - 2 Step 2
            opciones.Add(New KeyValuePair(Of String, String)(args(i).TrimStart("-"c).ToLower, args(i + 1)))
        Next
        ' When an option repeats, Valor returns its last value. A missing option yields a default
        ' pair whose Value is Nothing, so the fallback is used.
        Dim Valor = Function(nombre As String, omision As String) If(opciones.LastOrDefault(Function(o) o.Key = nombre).Value, omision)
        Dim Todos = Function(nombre As String) opciones.Where(Function(o) o.Key = nombre).Select(Function(o) o.Value).ToList

        Try
            ' The database file must exist before the --sql statements below run against it.
            CrearBaseDeDatos()
            ' The ERP hands the plug-in its connection settings.
            Mod_Global.gConfig = LORVAVEX.PROCNASA.GLOBAL.CONFIG
            For Each sentencia In Todos("sql")
                SqlHelper.ExecuteNonQuery(sentencia, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Next

            Dim catalogo = Valor("catalog", Nothing)
            If catalogo IsNot Nothing Then
                ' The --catalog value has the form "kind:argument". The argument defaults to an
                ' empty string, or to the LicenseCode app setting for handlers.
                Dim partes = catalogo.Split(":"c)
                Dim tabla As DataTable = Nothing
                ' With an unrecognised kind, tabla stays Nothing and the Rows access below throws
                ' into the Catch, which returns 1.
                Select Case partes(0).ToLower
                    Case "validaciones" : tabla = xBook.Get_Validacion_Avanzada_(If(partes.Length > 1, partes(1), ""))
                    Case "funciones" : tabla = xBook.Get_Funcion_Avanzada_(If(partes.Length > 1, partes(1), ""))
                    Case "handlers" : tabla = BookEventHandlers.GetAvailableHandlers(CInt(If(partes.Length > 1, partes(1), ConfigurationManager.AppSettings("LicenseCode"))))
                End Select
                For Each r As DataRow In tabla.Rows
                    ' Only the first three columns of each row are printed.
                    Console.WriteLine(String.Join(" | ", r.ItemArray.Take(3)))
                Next
                Console.WriteLine($"{tabla.Rows.Count} renglones")
                Return 0
            End If

            ' The book defaults to "General" and the document number to 0.
            Dim forma = BookEditForm.Abrir(Valor("book", "General"), CInt(Valor("doc", "0")), Valor("form", Nothing))
            Dim cita = Valor("cita", Nothing)
            ' The --cita value is "start/end", and each half is parsed by CDate.
            If cita IsNot Nothing Then forma.CustomObject = New Appointment With {.Start = CDate(cita.Split("/"c)(0)), .End = CDate(cita.Split("/"c)(1))}
            For Each p In Todos("prop")
                ' The text before the first "=" names the property. Everything after that "=" is
                ' its value, so the value itself may contain "=".
                CallByName(forma, p.Split("="c)(0), CallType.Let, p.Substring(p.IndexOf("="c) + 1))
            Next
            For Each s In Todos("set")
                forma.objDocumentUI.WriteinHeaderField(s.Split("="c)(0), s.Substring(s.IndexOf("="c) + 1))
            Next
            For Each t In Todos("tag")
                forma.objDocumentUI.Campo(t.Split("="c)(0)).Editor.Tag = t.Substring(t.IndexOf("="c) + 1)
            Next
            For Each c In Todos("cell")
                ' A --cell value such as "2:Cantidad=5" writes "5" into column Cantidad of detail
                ' row 2. An empty value after "=" writes DBNull.
                Dim renglon = c.Split(":"c)(0), resto = c.Substring(c.IndexOf(":"c) + 1)
                Dim celda = resto.Substring(resto.IndexOf("="c) + 1)
                forma.BookDataset.dtDet.Rows(CInt(renglon))(resto.Split("="c)(0)) = If(celda = "", CObj(DBNull.Value), celda)
            Next

            Dim remitente As Object = Nothing
            ' Accepted forms are "field:name", "grid:row:column" and "det:row:field". Any other
            ' value leaves remitente Nothing.
            Dim origen = Valor("sender", "").Split(":"c)
            Select Case origen(0)
                Case "field" : remitente = forma.objDocumentUI.Campo(origen(1))
                Case "grid"
                    forma.EditarRenglon(CInt(origen(1)), origen(2))
                    remitente = forma.dgvdetail
                Case "det"
                    forma.EditarRenglon(CInt(origen(1)))
                    remitente = forma.HeaderDetail_Editor.objDocumentUI_Det.Campo(origen(2))
            End Select
            If Valor("params", Nothing) IsNot Nothing Then remitente.Field.FunctionInParameters = Valor("params", Nothing)
            ' Pending UI messages are processed before the snapshot, so edits made above are
            ' counted as the starting state.
            Application.DoEvents()

            ' This snapshot is compared with a second one after the calls to report what they
            ' changed.
            Dim antes = forma.Estado()
            Using contestador As New Contestador(Todos("answer").ToArray)
                ' Each --v, --f and --e runs in the order given, as the host calls them.
                For Each llamada In opciones.Where(Function(o) {"v", "f", "e"}.Contains(o.Key))
                    Dim resultado As Boolean
                    Select Case llamada.Key
                        Case "v" : resultado = xBook.Validacion_Avanzada_(forma, remitente, llamada.Value)
                        Case "f" : resultado = xBook.Funcion_Avanzada_(forma, remitente, llamada.Value)
                        ' The --in and --out values go to every --e handler call.
                        Case Else : resultado = BookEventHandlers.ExecuteHandler(forma, llamada.Value, Valor("in", Nothing), Valor("out", Nothing))
                    End Select
                    Application.DoEvents()
                    Console.WriteLine($"Resultado: {resultado}")
                Next
                For Each d In contestador.Dialogos
                    Console.WriteLine($"Diálogo: {d}")
                Next
            End Using
            Dim despues = forma.Estado()
            ' Only keys present after the calls are reported, so a key that disappears is not
            ' printed.
            For Each k In despues.Keys
                If Not antes.ContainsKey(k) Then
                    Console.WriteLine($"Nuevo: {k} = '{despues(k)}'")
                ElseIf antes(k) <> despues(k) Then
                    Console.WriteLine($"Cambio: {k}: '{antes(k)}' -> '{despues(k)}'")
                End If
            Next
            forma.Close()
            Return 0
        Catch ex As Exception
            Console.WriteLine($"Error: {ex.Message}")
            Return 1
        End Try
    End Function

    ''' <summary>Creates the database from schema.sql when its file does not exist.</summary>
    Sub CrearBaseDeDatos()
        Dim cadena = SqlHelper.CadenaSqlite(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        ' The file name is the text after "=" in the Data Source part. For example, "Data
        ' Source=app.db;..." gives "app.db".
        Dim archivo = cadena.Split(";"c).First(Function(p) p.Trim.StartsWith("Data Source", StringComparison.OrdinalIgnoreCase)).Split("="c)(1).Trim
        ' An existing database is kept as it is, and the schema is not applied again.
        If IO.File.Exists(archivo) Then Return
        ' schema.sql is read from the executable's directory.
        Dim esquema = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")
        SqlHelper.ExecuteNonQuery(IO.File.ReadAllText(esquema), cadena)
    End Sub

End Module
