' Looks up database rows from a value typed or chosen in a document field and copies the results
' into the document's header or detail fields. Every function takes the document as Book and the
' triggering field or form as Sender, both as Object, so all member access is late bound. Table
' names for some lookups are resolved at run time from dbMaestra and dbconf_bloq, and all queries
' run against CONFIG.SystemConnectionString. Most functions return True when they finish, even
' when nothing was found. Errors are shown to the user and not rethrown, so the function then
' returns False by default.
Imports LORVAVEX.MINETRA.CoreFoundation.xBook.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Partial Public Class xBook

#Region "08. BANQUETES"

    ''' <summary>
    ''' The three steps run in this order on every call; the result is True only when all three
    ''' succeed.
    ''' </summary>
    Public Shared Function VillBanqEventoDuracPrecio(ByVal Book As Object, ByVal sender As Object) As Boolean
        Return DuracionEvento(Book, sender) And RentaSalon(Book, sender) And Totales(Book, sender)
    End Function

#End Region


#Region "FUNCIONES"

    ''' <summary>
    ''' Returns True once the prefacture's data is handled, False after an error. Errors are shown
    ''' in a message box and not rethrown.
    ''' </summary>
    Public Shared Function ObtenPaisEstadoDePrefactura(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            Dim IdPrefactura As String
            ' The prefacture number is read from the editor's Tag, not from its visible text. An
            ' empty or non-numeric tag skips every lookup and still returns True.
            IdPrefactura = CType(Sender.Editor.Tag, String)

            If Not String.IsNullOrEmpty(IdPrefactura) Then
                If IsNumeric(IdPrefactura) = True Then
                    ' The header table is resolved at run time: dbMaestra gives the table of the
                    ' block described as 'eFact_SAAA09' with status 'A', so nothing is read when
                    ' that block is missing or inactive.
                    Dim TabEnc As String = SqlHelper.ExecuteScalar("select m.tab_enc from dbMaestra m left outer join dbconf_bloq b on (m.cve_bloq = b.cve_bloq) where b.des_Bloq = 'eFact_SAAA09' and b.estatus = 'A';", CONFIG.SystemConnectionString)
                    If Not String.IsNullOrEmpty(TabEnc) Then
                        Dim dtPrefact As DataTable = SqlHelper.ExecuteDatatable($"select IdCountrySF, CountrySF, IdStateSF, StateSF, IdCountryST, CountryST, IdStateSt, StateST from {TabEnc} where NUM_DOC = {IdPrefactura}", CONFIG.SystemConnectionString)
                        If IsNothing(dtPrefact) = False Then
                            If dtPrefact.Rows.Count > 0 Then
                                ' Each selected column goes to the header field of the same name,
                                ' so the query's column list decides which fields are filled. Only
                                ' the first row is used.
                                For Each iColumn As DataColumn In dtPrefact.Columns
                                    Book.objDocumentUI.WriteinHeaderField(iColumn.ColumnName, dtPrefact.Rows.Item(0).Item(iColumn.ColumnName).ToString.Trim)
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show($"ObtePaisEstadoDePrefactura: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Unlike the prefacture lookup, the key here is the editor's text. An empty or non-numeric
    ''' client id leaves the fields untouched and returns True.
    ''' </summary>
    Public Shared Function ObtenerCuentasReferenciadas(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            Dim IdCliente As String
            IdCliente = CType(Sender.Editor.text, String)

            If Not String.IsNullOrEmpty(IdCliente) Then
                If IsNumeric(IdCliente) = True Then
                    ' Only the first matching row is read. When no client matches, both account
                    ' fields keep their current values.
                    Dim dtTabla As DataTable = SqlHelper.ExecuteDatatable("select ClientId, NumeroSANTANDER, NumeroBANAMEX from dbenc346 where ClientId = " & IdCliente, CONFIG.SystemConnectionString)

                    If IsNothing(dtTabla) = False Then
                        If dtTabla.Rows.Count > 0 Then
                            Book.objDocumentUI.WriteinHeaderField("NumeroSANTANDER", dtTabla.Rows.Item(0).Item("NumeroSANTANDER").ToString.Trim)
                            Book.objDocumentUI.WriteinHeaderField("NumeroBANAMEX", dtTabla.Rows.Item(0).Item("NumeroBANAMEX").ToString.Trim)
                        End If
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show($"ObtenerCuentasReferenciadas: {ex.Message}")
        End Try
    End Function

    Public Shared Function GetProjectOrderDescription(ByVal Book As Object, ByVal Sender As Object) As Boolean

        Try
            If Not Sender Is Nothing Then
                If Not Sender.EditValue Is Nothing Then
                    If Not String.IsNullOrEmpty(Sender.EditValue.ToString) Then
                        ' CInt throws on text that is not a number, and the error ends in the
                        ' message box with a False result. A folio of 0 or below skips the lookup
                        ' and returns True.
                        Dim Folio As Integer = CInt(Sender.EditValue.ToString.Trim)
                        If Folio > 0 Then
                            Dim FieldName As String = Sender.Field.FieldName
                            If Not String.IsNullOrEmpty(FieldName) Then
                                ' The trimmed, upper-cased field name picks the source table.
                                ' Every case fills the same three header fields (IdEmpresa,
                                ' RazonSocial, Descripcion) from differently named columns. A
                                ' field name not listed writes nothing and still returns True.
                                Select Case FieldName.Trim.ToUpper
                                    Case "ORDSERVVENTAS"
                                        ' This source names its columns idEmpresa, RaznSocial and
                                        ' Observaciones, so each is mapped onto the common header
                                        ' field names.
                                        Dim dtOV As DataTable = SqlHelper.ExecuteDatatable($"select idEmpresa, RaznSocial, Observaciones from dbenc135 where NUM_DOC = {Folio}", CONFIG.SystemConnectionString)
                                        If IsNothing(dtOV) = False Then
                                            If dtOV.Rows.Count > 0 Then
                                                Book.objDocumentUI.WriteinHeaderField("IdEmpresa", dtOV.Rows.Item(0).Item("IdEmpresa").ToString.Trim)
                                                Book.objDocumentUI.WriteinHeaderField("RazonSocial", dtOV.Rows.Item(0).Item("RaznSocial").ToString.Trim)
                                                Book.objDocumentUI.WriteinHeaderField("Descripcion", dtOV.Rows.Item(0).Item("Observaciones").ToString.Trim)
                                            End If
                                        End If
                                    Case "PROYECTOINTERNO"
                                        ' This case and the next two share one column layout
                                        ' (Empresa, RazonSocial, Titulo) and differ only in the
                                        ' table they read.
                                        Dim dtPRI As DataTable = SqlHelper.ExecuteDatatable($"select Empresa, RazonSocial, Titulo from dbenc393 where NUM_DOC = {Folio}", CONFIG.SystemConnectionString)
                                        If IsNothing(dtPRI) = False Then
                                            If dtPRI.Rows.Count > 0 Then
                                                Book.objDocumentUI.WriteinHeaderField("IdEmpresa", dtPRI.Rows.Item(0).Item("Empresa").ToString.Trim)
                                                Book.objDocumentUI.WriteinHeaderField("RazonSocial", dtPRI.Rows.Item(0).Item("RazonSocial").ToString.Trim)
                                                Book.objDocumentUI.WriteinHeaderField("Descripcion", dtPRI.Rows.Item(0).Item("Titulo").ToString.Trim)
                                            End If
                                        End If
                                    Case "SOPORTETECNICO"
                                        Dim dtPST As DataTable = SqlHelper.ExecuteDatatable($"select Empresa, RazonSocial, Titulo from dbenc394 where NUM_DOC = {Folio}", CONFIG.SystemConnectionString)
                                        If IsNothing(dtPST) = False Then
                                            If dtPST.Rows.Count > 0 Then
                                                Book.objDocumentUI.WriteinHeaderField("IdEmpresa", dtPST.Rows.Item(0).Item("Empresa").ToString.Trim)
                                                Book.objDocumentUI.WriteinHeaderField("RazonSocial", dtPST.Rows.Item(0).Item("RazonSocial").ToString.Trim)
                                                Book.objDocumentUI.WriteinHeaderField("Descripcion", dtPST.Rows.Item(0).Item("Titulo").ToString.Trim)
                                            End If
                                        End If
                                    Case "OTROS"
                                        Dim dtOT As DataTable = SqlHelper.ExecuteDatatable($"select Empresa, RazonSocial, Titulo from dbenc403 where NUM_DOC = {Folio}", CONFIG.SystemConnectionString)
                                        If IsNothing(dtOT) = False Then
                                            If dtOT.Rows.Count > 0 Then
                                                Book.objDocumentUI.WriteinHeaderField("IdEmpresa", dtOT.Rows.Item(0).Item("Empresa").ToString.Trim)
                                                Book.objDocumentUI.WriteinHeaderField("RazonSocial", dtOT.Rows.Item(0).Item("RazonSocial").ToString.Trim)
                                                Book.objDocumentUI.WriteinHeaderField("Descripcion", dtOT.Rows.Item(0).Item("Titulo").ToString.Trim)
                                            End If
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End If
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show($"Error en GetProjectOrderDescription: {ex.Message}")
        End Try


    End Function

#Region "FINANZAS 02. CUENTAS POR COBRAR"

    Public Shared Function cxcObtenerFacturasDelCliente(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            ' A book linked to an accounting system (id above zero) leaves at once with the
            ' default False, without querying or showing anything.
            If Book.AccountingSystemId > 0 Then Exit Function
            Dim CtaCont As String = ""
            If Not Book.HeaderDetail_Editor.objDocumentUI_Det Is Nothing Then
                ' The account key comes from the detail editor's cveCtaContable. Without a detail
                ' UI it stays empty, and the user is asked to enter an account.
                CtaCont = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("cveCtaContable").ToString.Trim
            End If
            If Not String.IsNullOrEmpty(CtaCont) AndAlso IsNumeric(CtaCont) = True Then
                ' The pending balance of each movement comes from the database function
                ' FNT_SEMAFOROSALDOCXCFACTURA, per account and reference. FechaDcto shows the
                ' document date for charges (Cargo > 0) and the policy date otherwise, as text in
                ' SQL style 106.
                Dim dtPoliza As DataTable = SqlHelper.ExecuteDatatable("SELECT numReferencia, Cargo, Credito," &
                                                                        " CASE WHEN Cargo > 0 THEN convert(varchar,FechaDocumento,106) ELSE convert(varchar,FechaPoliza,106) END AS FechaDcto," &
                                                                        " ReferenciaMovto, CveCtaContable, NumPoliza, FechaDocumento," &
                                                                        " DBO.FNT_SEMAFOROSALDOCXCFACTURA(CVECTACONTABLE, NumReferencia) AS SALDO_PENDIENTE" &
                                                                        " FROM ePoliza" &
                                                                        " WHERE(CveCtaContable = '" + CtaCont + "')" &
                                                                        " And num_Doc > 0" &
                                                                        " Order by numReferencia", CONFIG.SystemConnectionString)

                ' Clone copies only the schema, so dtSaldos starts empty with the same columns and
                ' ImportRow can fill it with the chosen rows.
                Dim dtSaldos As DataTable = dtPoliza.Clone
                Dim dvrCXC As DataRow()
                ' Balances within one unit of zero count as settled. A SALDO_PENDIENTE of 0.5 or
                ' -1 is dropped, while 1.01 or -2 is kept. The kept rows are ordered by
                ' numReferencia.
                dvrCXC = dtPoliza.Select("SALDO_PENDIENTE > 1 OR SALDO_PENDIENTE < -1", "numReferencia")
                If Not dvrCXC Is Nothing Then
                    If dvrCXC.Count > 0 Then
                        For Each drRow As DataRow In dvrCXC
                            dtSaldos.ImportRow(drRow)
                        Next
                    End If
                End If

                ' The open movements are offered for selection with captions for five columns. The
                ' row that comes back is used below.
                Dim dr As DataRow = Funciones.ayudaF4x__CxC(dtSaldos, "", "Movimientos de la Cuenta", True, dtSaldos.Columns.Item("numReferencia").ColumnName,
                                                                                                        "Num.Ref",
                                                                                                        dtSaldos.Columns.Item("FechaDcto").ColumnName,
                                                                                                        "Fha.Docto",
                                                                                                        dtSaldos.Columns.Item("Cargo").ColumnName,
                                                                                                        "$ Cargos",
                                                                                                        dtSaldos.Columns.Item("Credito").ColumnName,
                                                                                                        "$ Créditos",
                                                                                                        dtSaldos.Columns.Item("ReferenciaMovto").ColumnName,
                                                                                                        "Referencia",
                                                                                                        "",
                                                                                                        "")

                ' Only a returned row writes back. FechaDocumento is taken from the raw date
                ' column, not from the formatted FechaDcto shown in the list.
                If Not dr Is Nothing Then
                    Book.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("NumReferencia", dr.Item("numReferencia").ToString.Trim)
                    Book.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("FechaDocumento", dr.Item("FechaDocumento").ToString.Trim)
                End If
            Else
                MessageBox.Show("Favor de capturar una Cuenta Contable para poder ver sus Movimientos.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show($"cxcObtenerFacturasDelCliente: {ex.Message}")
        End Try

    End Function


#End Region
#Region "MINETRA"
    Private Shared Function MinetraMatricula(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            ' The counter is drawn only for an empty editor. A field that already holds a value is
            ' left alone, and the function returns True.
            If Sender Is Nothing OrElse Sender.Editor.Text Is Nothing OrElse String.IsNullOrEmpty(Sender.Editor.Text.ToString) Then
                ' The variables table is found through the active block 'iProjectVariables', the
                ' same way the prefacture lookup finds its table.
                Dim TabEnc As String = SqlHelper.ExecuteScalar("select m.tab_enc from dbMaestra m left outer join dbconf_bloq b on (m.cve_bloq = b.cve_bloq) where b.des_Bloq = 'iProjectVariables' and b.estatus = 'A';", CONFIG.SystemConnectionString)
                If Not String.IsNullOrEmpty(TabEnc) Then

                    Dim dtVariables As DataTable = Nothing
                    ' The query is kept in a variable so the retry loop below can reread the same
                    ' counter row.
                    Dim sqlVariables As String = "SELECT *" &
                                  " FROM " + TabEnc &
                                  " WHERE (ProgramName = 'Minetra') AND (SectionName = 'Minetra') AND (VariableName = 'Matricula')" &
                                  " And num_Doc > 0"
                    dtVariables = SqlHelper.ExecuteDatatable(sqlVariables, CONFIG.SystemConnectionString)
                    If Not dtVariables Is Nothing AndAlso dtVariables.Rows.Count > 0 Then
                        Dim Matricula As String = ""
                        Matricula = dtVariables.Rows.Item(0).Item("TextoValue").ToString.Trim
                        ' The editor receives the stored number and the table keeps the next one:
                        ' a stored "1500" fills the field with 1500 and leaves "1501" for the next
                        ' document. The stored text must parse as a number or CDbl throws and the
                        ' counter stays unchanged. The update moves the counter only from the value
                        ' read, so when another document took that number first, the stored value
                        ' is read again.
                        Do While SqlHelper.ExecuteNonQuery("UPDATE " + TabEnc & " SET TextoValue = '" & (CDbl(Matricula) + 1) & "'" &
                              " WHERE (ProgramName = 'Minetra') AND (SectionName = 'Minetra') AND (VariableName = 'Matricula')" &
                              " And num_Doc > 0 And TextoValue = @leido", CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@leido", dtVariables.Rows.Item(0).Item("TextoValue"))) = 0
                            ' Rereading picks up the value written by the other document, and the
                            ' next loop test tries to move the counter from that new value. If the
                            ' row is gone, Rows.Item(0) throws and the error message ends the
                            ' call.
                            dtVariables = SqlHelper.ExecuteDatatable(sqlVariables, CONFIG.SystemConnectionString)
                            Matricula = dtVariables.Rows.Item(0).Item("TextoValue").ToString.Trim
                        Loop
                        Sender.Editor.Text = Matricula
                    Else
                        MsgBox("No encuentro variable 'Matricula' en book iProjectVariables")
                    End If
                Else
                    MsgBox("No encuentro book: iProjectVariables")
                End If
            End If
            ' Assigning to the function name sets the result. The branches that only show a
            ' missing book or variable also reach this line and return True.
            MinetraMatricula = True
        Catch ex As Exception
            MessageBox.Show("MinetraMatricula: " & ex.Message)

        End Try

    End Function

#End Region

#End Region

    Private Shared Function Inventarios_ValidaEntradaTraspaso(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try
            Dim dgvTmp As DataGridView
            dgvTmp = ClientForm.dgvdetail

            Dim _CargaBookTraspaso As CLS_Book_Document
            ' Document number 1 of the general inventory configuration supplies ID_EC, which is
            ' used as the TipodeDocumento filter when the entry document is looked up.
            _CargaBookTraspaso = New CLS_Book_Document(New CLS_Book().GetBook("INV_Config_General"))
            _CargaBookTraspaso.SetNumDocto(1)
            Dim IdDocEntrada As String
            IdDocEntrada = ClientForm.objDocumentUI.GetFieldValue("DocEntada").ToString.Trim
            Dim _DocEnt As CLS_BookDataset

            ' An empty DocEntada field skips everything and returns True. The user must also
            ' answer Yes before the grid's rows are replaced.
            If IdDocEntrada.Trim <> "" Then
                If MsgBox($"Desa Cargar los registros del documento: {IdDocEntrada.Trim} S/N?", vbYesNo) = vbYes Then
                    ' CDec throws on non-numeric text, which ends in the error message. The number
                    ' is formatted with the invariant culture, so the filter uses a dot as the
                    ' decimal separator whatever the user's locale.
                    Dim NumDocEntrada As Decimal = CDec(IdDocEntrada.Trim)
                    _DocEnt = New CLS_BookDataset("INV_DocumentoGeneral", String.Format("{0}={1} AND {2}={3}", "Documento", NumDocEntrada.ToString(System.Globalization.CultureInfo.InvariantCulture), "TipodeDocumento", _CargaBookTraspaso.dtEnc.Rows(0).Item("ID_EC")))
                    Dim _CargaBookDocEntrada As CLS_Book_Document
                    _CargaBookDocEntrada = New CLS_Book_Document(New CLS_Book().GetBook("INV_DocumentoGeneral"))

                    ' The matching header row's num_doc loads the entry document. When no header
                    ' matches, Rows(0) throws before any grid row is touched.
                    _CargaBookDocEntrada.SetNumDocto(_DocEnt.HeaderTable.Rows(0).Item("num_doc"))

                    Dim dtE As DataTable
                    dtE = CType(dgvTmp.DataSource, DataTable)
                    ' Delete removes rows added since the last AcceptChanges outright, and marks
                    ' the other rows as Deleted while leaving them in the table.
                    Dim Filas As DataRow() = dtE.Select("", "", DataViewRowState.CurrentRows)
                    If Filas IsNot Nothing AndAlso Filas.Length > 0 Then
                        For Each item In Filas
                            item.Delete()
                        Next
                    End If


                    ' Each detail line of the entry document becomes a new grid row. Quantity,
                    ' code and description are copied, and stock and average price come from the
                    ' product record.
                    For Each Elemento As DataRow In _CargaBookDocEntrada.dtDet.Rows
                        Dim _Row As DataRow = dtE.NewRow
                        _Row.Item("Unidades") = Elemento.Item("Cantidad")
                        _Row.Item("Articulo") = Elemento.Item("Codigo")
                        _Row.Item("Descripcion") = Elemento.Item("Descripcion")
                        ' Single quotes in the code are doubled so the filter stays a valid string
                        ' literal, e.g. A'1 becomes 'A''1'. A code with no product record makes
                        ' Rows(0) throw and stops the loading part way through.
                        Dim _Producto As CLS_BookDataset = New CLS_BookDataset("eProduct", String.Format("{0}='{1}'", "Clave", Elemento.Item("Codigo").ToString.Replace("'", "''")))
                        _Row.Item("Existencia") = _Producto.HeaderTable.Rows(0).Item("Exis_TeorU")
                        Dim PrecioPromedio As Double = 0
                        ' The average price is Exis_TeorC divided by Exis_TeorU, rounded to 5
                        ' decimals: 123.456789 over 10 units gives 12.34568. With zero or negative
                        ' units it stays 0, and no division happens.
                        If _Producto.HeaderTable.Rows(0).Item("Exis_TeorU") > 0 Then
                            PrecioPromedio = Math.Round(_Producto.HeaderTable.Rows(0).Item("Exis_TeorC") / _Producto.HeaderTable.Rows(0).Item("Exis_TeorU"), 5)
                        End If
                        _Row.Item("PrecioPromedio") = PrecioPromedio
                        dtE.Rows.Add(_Row)
                    Next


                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidaEntradaTraspaso. Error : {0} ", ex.Message))

        End Try
    End Function


End Class
