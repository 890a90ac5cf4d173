' Checks an article code just typed into the current row of an inventory document's detail grid,
' then fills in that row's description, tax rates and unit price, capping its quantity from
' warehouse stock and from earlier inventory documents. The header fields come from the form's
' late-bound objDocumentUI. The document type's EntradaSalida flag picks the outgoing ("S") or
' incoming ("E") branch, and a configuration query supplies the warehouse table that every
' per-code lookup reads. Outgoing rows are limited to stock on hand plus what this document
' already holds, and return types are also limited by the source document less earlier returns.
' ValorNumerico turns header numbers into invariant text before they go into SQL.
Imports System.Globalization
Imports System.ServiceModel.Description
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class xBook

#Region "Book Events"

#Region "Inventarios - Documentos"
#Region "Documento"

    ''' <summary>
    ''' Returns True when the row is accepted or when no check applies. Each rejection shows a
    ''' message and returns False. A blank code cell, a form without objDocumentUI and any exception
    ''' caught at the end also give False, because those paths reach End Function without a Return
    ''' and a Boolean function then yields its default.
    ''' </summary>
    Private Shared Function Inventarios_ValidaClave(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim Codigo As String
        Dim CodigoSql As String
        ' CantidadCapturada is the typed quantity, and Exist_TeorU holds the units available in
        ' the warehouse. CantidadDocAnt is the quantity this same saved document already holds for
        ' the code; it is added back so that editing a document does not count its own units
        ' against the stock twice.
        Dim CantidadCapturada As Double = 0
        Dim Exist_TeorU As Double = 0
        Dim CantidadDocAnt As Double = 0
        Dim Descripcion As String = ""
        Dim Impuesto As Double = 0
        Dim ieps As Double = 0
        Dim dgvDetalle As DataGridView
        Dim TipoDoc As String, Documento As String
        Dim NumDocEntrada As Integer
        Dim IdDocDev As Integer


        Dim valorFiltro As String = ""
        Dim sql As String = ""
        Dim _tableNameAlmacen As String = ""
        Dim sqlTable As DataTable
        Dim Details As DataTable
        Dim Row As DataRow
        Dim RowAnt As DataRow
        Dim objConfig As CoreFoundation.eBook.BusinessLayer.CLS_Book_Document
        Dim EntradaSalida As String

        Try
            ' The Object is converted to DataGridView at run time. Anything that is not a grid
            ' throws here, and the validator then accepts the cell without checking it.
            dgvDetalle = ClaveControl
        Catch ex As Exception
            Return True
        End Try
        ' The general inventory configuration supplies, through its header row dtEnc, the
        ' document-type ids ID_SD, ID_EC, ID_ED, ID_EDI and ID_SC that are compared with TipoDoc
        ' below. It is set to document number 1 before dtEnc is read.
        objConfig = New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("INV_Config_General"))
        objConfig.SetNumDocto(1)

        ' The document type must be captured before any code can be checked. Returning True
        ' here leaves the cell as typed. A form with no objDocumentUI goes on to the message
        ' below.
        Dim TipoDD = If(ClientForm.objDocumentUI Is Nothing, "", ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString().Trim())
        If ClientForm.objDocumentUI IsNot Nothing AndAlso (TipoDD = "" Or TipoDD = "0") Then
            MessageBox.Show("Primero debe capturar Tipo de Documento", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End If
        Try

            ' The first test catches Nothing and an empty string, and the second catches a code
            ' made only of spaces.
            If Not String.IsNullOrEmpty(dgvDetalle.CurrentRow.Cells.Item("Codigo").Value) Then
                If dgvDetalle.CurrentRow.Cells.Item("Codigo").Value.ToString.Trim <> "" Then

                    ' Codigo keeps the raw text for the duplicate check against other grid cells.
                    ' CodigoSql doubles single quotes so the code can sit inside a quoted SQL
                    ' literal; for example, AB'1 becomes AB''1.
                    Codigo = dgvDetalle.CurrentRow.Cells.Item("Codigo").Value
                    CodigoSql = Codigo.Replace("'", "''")
                    Try
                        ' A blank or non-numeric quantity cell fails the conversion to Double and
                        ' counts as 0, so the stock and return checks below see nothing requested.
                        CantidadCapturada = dgvDetalle.CurrentRow.Cells.Item("Cantidad").Value
                    Catch ex As Exception
                        CantidadCapturada = 0
                    End Try
                    If Not (ClientForm.objDocumentUI Is Nothing) Then
                        TipoDoc = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString().Trim()
                        Documento = ClientForm.objDocumentUI.GetFieldValue("Documento").ToString().Trim()
                        If Documento = "" Then
                            Documento = "0"
                        End If
                        ' The two header values are normalised so they can be placed unquoted in
                        ' SQL. A blank Documento was already replaced with "0" because
                        ' ValorNumerico throws on empty text. TipoDoc stays a String and is later
                        ' compared with Integer ids, which VB converts numerically.
                        TipoDoc = ValorNumerico(TipoDoc)
                        Documento = ValorNumerico(Documento)
                        valorFiltro = String.Format("{0} = {1}", "TipodeDocumento", TipoDoc)

                        Try
                            ' EntradaSalida selects the branch further down: "S" runs the outgoing
                            ' checks, "E" the incoming ones, and any other value skips both after
                            ' the common lookups. A type with no row fails at Rows(0), shows its
                            ' own message and returns False.
                            Dim resultQuery = New CLS_BookDataset("INV_TipoDocumento", valorFiltro).HeaderTable
                            EntradaSalida = resultQuery.Rows(0).Item("EntradaSalida")
                        Catch ex As Exception
                            MsgBox(String.Format("Inventarios_ValidaClave. Error al obtener tipo de documento : {0} Filtro: {1}", ex.Message, valorFiltro))
                            Return False
                        End Try
                        ' The warehouse table is the header table of the active 'eProduct'
                        ' configuration block. When no such row exists, _tableNameAlmacen stays
                        ' empty, the queries below have no table name, and the outer Catch reports
                        ' the resulting error.
                        sql = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"
                        sqlTable = SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        If Not sqlTable Is Nothing Then
                            If sqlTable.Rows.Count > 0 Then
                                If sqlTable.Rows(0).Item("TAB_ENC").ToString().Trim() <> String.Empty Then
                                    _tableNameAlmacen = sqlTable.Rows(0).Item("TAB_ENC").ToString().Trim()
                                End If
                            End If
                        End If

                        ' The lookup matches this document's own number and type. For an unsaved
                        ' document Documento is "0", which normally matches nothing. ExecuteScalar
                        ' returning Nothing converts to 0 when assigned to a Double.
                        sql = String.Format("SELECT isnull(INV_DOCUMENTOGENERALDET.Cantidad,0) as cantidad  FROM INV_DOCUMENTOGENERALENC INNER JOIN  INV_DOCUMENTOGENERALDET ON INV_DOCUMENTOGENERALENC.CVE_ENC = INV_DOCUMENTOGENERALDET.CVE_ENC  WHERE(INV_DOCUMENTOGENERALENC.Documento = {0})  and INV_DOCUMENTOGENERALDET.codigo = '{1}'  AND INV_DOCUMENTOGENERALENC.TIPODEDOCUMENTO = {2} ", Documento, CodigoSql, TipoDoc)
                        CantidadDocAnt = SqlHelper.ExecuteScalar(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)


                        ' Each of the four lookups reads the warehouse row for this code
                        ' separately and ignores rows with num_doc of 0 or less. An unknown code
                        ' leaves the description empty and both tax rates at 0. The Exist_TeorU
                        ' read here is replaced on the outgoing path.
                        sql = String.Format("select isnull(Exis_TeorU,0) as Exis_TeorU from " & _tableNameAlmacen & " where num_doc > 0 and CLAVE = '{0}';", CodigoSql)
                        Exist_TeorU = SqlHelper.ExecuteScalar(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        sql = String.Format("select descripcion from " & _tableNameAlmacen & " where num_doc > 0 and CLAVE = '{0}';", CodigoSql)
                        Descripcion = SqlHelper.ExecuteScalar(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        dgvDetalle.CurrentRow.Cells("descripcion").Value = Descripcion
                        sql = String.Format("select isnull(impuesto,0) from " & _tableNameAlmacen & " where num_doc > 0 and CLAVE = '{0}';", CodigoSql)
                        Impuesto = SqlHelper.ExecuteScalar(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        sql = String.Format("select isnull(ieps,0) from " & _tableNameAlmacen & " where num_doc > 0 and CLAVE = '{0}';", CodigoSql)
                        ieps = SqlHelper.ExecuteScalar(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                        Dim _tableName, _ordenDeCompra As String
                        ' Tax rates are copied into the row unless a purchasing header table
                        ' exists and the document carries an OrdendeCompra. In that case PorcIVA
                        ' and PorcIEPS keep whatever values they already hold.
                        _tableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName("COM_DocumentoGeneral")
                        _ordenDeCompra = ClientForm.objDocumentUI.GetFieldValue("OrdendeCompra").ToString().Trim()
                        If String.IsNullOrEmpty(_tableName) Then
                            dgvDetalle.CurrentRow.Cells("PorcIVA").Value = Impuesto
                            dgvDetalle.CurrentRow.Cells("PorcIEPS").Value = ieps
                        Else
                            If _ordenDeCompra.Length = 0 Then
                                dgvDetalle.CurrentRow.Cells("PorcIVA").Value = Impuesto
                                dgvDetalle.CurrentRow.Cells("PorcIEPS").Value = ieps
                            End If
                        End If


                        'Validar que no se capture clave repetida 09032024
                        Try
                            ' Every other row is compared with the typed code, and any match
                            ' rejects the entry. A new row's empty cell holds Nothing rather than
                            ' DBNull. It passes the IsDBNull test but compares as an empty string,
                            ' which never equals a non-blank code.
                            For Each fila As System.Windows.Forms.DataGridViewRow In dgvDetalle.Rows
                                If fila.Index <> dgvDetalle.CurrentRow.Index Then
                                    If Not IsDBNull(fila.Cells("Codigo").Value) Then
                                        If fila.Cells("Codigo").Value = Codigo Then
                                            MsgBox(String.Format("Codigo de Articulo ya fue capturado : {0} ", Codigo))
                                            Return False

                                        End If
                                    End If
                                End If
                            Next
                        Catch ex As Exception
                            MsgBox(String.Format("Inventarios_ValidaClave. Error al buscar clave repetida : {0} sql: {1}", ex.Message, sql))
                            Return False
                        End Try

                        ' For outgoing types the requested quantity must fit what is available.
                        ' Return documents are then also checked against the entry they give back.
                        If EntradaSalida.ToUpper = "S" Then



                            'Obtener existencia en almacen
                            sql = String.Format("select isnull(Exis_TeorC,0) as Exis_TeorC, isnull(Exis_TeorU,0) as Exis_TeorU from " & _tableNameAlmacen & " where num_doc > 0 and CLAVE = '{0}';", CodigoSql)
                            ' Available units are the stored units plus CantidadDocAnt. For
                            ' example, with 8 in stock and 3 already saved on this document, 11
                            ' are available: typing 10 passes, while typing 12 shows the message,
                            ' puts 11 in the cell and rejects the row.
                            Details = SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                            If Not Details Is Nothing Then
                                If Details.Rows.Count > 0 Then
                                    Row = Details.Rows(0)
                                    Exist_TeorU = Row("Exis_TeorU") + CantidadDocAnt
                                    'Validar exitencia
                                    If CantidadCapturada > Exist_TeorU Then
                                        MessageBox.Show(String.Format("Articulo {0} su existencia en almacen es de: {1}.", Codigo, Exist_TeorU), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        dgvDetalle.CurrentRow.Cells.Item("Cantidad").Value = Exist_TeorU
                                        ' A zero or negative availability puts 0 in the cell
                                        ' instead of a negative quantity.
                                        If Exist_TeorU <= 0 Then
                                            dgvDetalle.CurrentRow.Cells.Item("Cantidad").Value = 0
                                        End If
                                        ' The quantity has already been corrected, but False still
                                        ' tells the caller that the typed value was refused.
                                        Return False
                                    Else
                                        ' This proposes an average unit cost of total cost
                                        ' over units, rounded to 5 places. For example, 250
                                        ' over 10 gives 25. With no stored units the price is
                                        ' left as it is.
                                        If Row("Exis_TeorU") > 0 Then dgvDetalle.CurrentRow.Cells.Item("PrecioUnitario").Value = Math.Round(Row("Exis_TeorC") / Row("Exis_TeorU"), 5)
                                        ' Taking the whole available quantity prices the line
                                        ' at the unrounded average, so with nothing held by
                                        ' this document the subtotal equals the stored cost.
                                        ' For example, cost 100 for 3 units gives 33.33333…,
                                        ' where the rounded 33.33333 times 3 would give 99.99999.
                                        If Exist_TeorU = CantidadCapturada AndAlso Row("Exis_TeorU") > 0 Then
                                            dgvDetalle.CurrentRow.Cells.Item("PrecioUnitario").Value = Row("Exis_TeorC") / Row("Exis_TeorU")
                                        End If
                                        ' The totals are recomputed only after the price has been
                                        ' set, so they use the proposed price.
                                        Inventarios_ValidaTotalesDet(ClientForm, ClaveControl)
                                    End If
                                Else
                                    ' A code missing from the warehouse table is rejected here,
                                    ' before any return check runs.
                                    Return False
                                End If
                            End If
                            ' ID_SD is converted to Integer directly. An empty value makes the
                            ' conversion throw, which ends in the outer Catch; the incoming ids
                            ' below are defaulted to 0 instead.
                            IdDocDev = objConfig.dtEnc.Rows(0).Item("ID_SD").ToString() 'traemos cve de salida de devolucion
                            If TipoDoc = IdDocDev Then '-- Si el tipo de doc es de Devolucion a Proveedirios
                                ' DocumentoEntrad names the entry document being returned. A blank
                                ' value makes CInt throw, which ends in the outer Catch.
                                NumDocEntrada = CInt(ClientForm.objDocumentUI.GetFieldValue("DocumentoEntrad").ToString.Trim) 'traemos el numero de documento EntradaSalida
                                'Validar que los articulos no sean mayores a la compra
                                sql = String.Format("SELECT INV_DOCUMENTOGENERALENC.Documento, INV_DOCUMENTOGENERALDET.Codigo, INV_DOCUMENTOGENERALDET.Cantidad, " &
                                        " INV_DOCUMENTOGENERALDET.PrecioUnitario, INV_DOCUMENTOGENERALDET.SubTotal, INV_DOCUMENTOGENERALDET.num_doc" &
                                        " FROM INV_DOCUMENTOGENERALENC " &
                                        " INNER JOIN  INV_DOCUMENTOGENERALDET ON INV_DOCUMENTOGENERALENC.CVE_ENC = INV_DOCUMENTOGENERALDET.CVE_ENC " &
                                        " WHERE(INV_DOCUMENTOGENERALENC.DOCUMENTO = {0} AND INV_DOCUMENTOGENERALENC.TIPODEDOCUMENTO = {2}) " &
                                        " and INV_DOCUMENTOGENERALDET.codigo = '{1}' ", NumDocEntrada.ToString, CodigoSql, objConfig.dtEnc.Rows(0).Item("ID_EC")) 'traemos las salidas que hicimos
                                ' The source line is looked up in the entry document of type
                                ' ID_EC. Only Rows(0) is used, so if the code appears on two lines
                                ' there, only the first line's quantity and price count.
                                Details = SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                                If Not Details Is Nothing Then
                                    If Details.Rows.Count > 0 Then
                                        Dim CantidadSalAnt As Double = 0.0
                                        Dim CantidadEntrada As Double = 0.0
                                        Dim CantidadDisponibleADevolver As Double = 0.0
                                        Row = Details.Rows(0)
                                        CantidadEntrada = Row("Cantidad")
                                        'Verificar cuantos se han regresado y restar a cantidadEntrada
                                        sql = String.Format("SELECT sum(INV_DOCUMENTOGENERALDET.Cantidad) As Cantidad " &
                                                            " FROM INV_DOCUMENTOGENERALENC " &
                                                            " INNER JOIN  INV_DOCUMENTOGENERALDET On INV_DOCUMENTOGENERALENC.CVE_ENC = INV_DOCUMENTOGENERALDET.CVE_ENC " &
                                                            " WHERE(INV_DOCUMENTOGENERALENC.DocumentoEntrad = {0}) " &
                                                            " And INV_DOCUMENTOGENERALDET.codigo = '{1}' and INV_DOCUMENTOGENERALENC.TipodeDocumento = {2} " &
                                                            " and INV_DOCUMENTOGENERALENC.num_doc > 0 and INV_DOCUMENTOGENERALENC.documento <> {3} ", NumDocEntrada.ToString, CodigoSql, IdDocDev.ToString, Documento)
                                        'CacntidadDocAnt = Cifras del documento en edicion hacia la devolucion
                                        Dim tabla = SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                                        ' SUM over no matching rows still returns one row, holding
                                        ' NULL. Reading that NULL into a Double throws, and the
                                        ' Catch turns it into 0. The documento <> filter leaves
                                        ' this document out, so re-editing a saved return does not
                                        ' subtract its own quantity.
                                        If Not tabla Is Nothing Then
                                            If tabla.Rows.Count > 0 Then
                                                RowAnt = tabla.Rows(0)
                                                Try
                                                    CantidadSalAnt = RowAnt("Cantidad")
                                                Catch ex As Exception
                                                    CantidadSalAnt = 0
                                                End Try
                                            End If
                                        End If

                                        ' For example, 10 received and 4 already returned
                                        ' elsewhere leaves 6. Typing 8 shows the message, puts 6
                                        ' in the cell and goes on to set the price, so the row is
                                        ' accepted with the reduced quantity.
                                        CantidadDisponibleADevolver = CantidadEntrada - CantidadSalAnt
                                        If CantidadCapturada > CantidadDisponibleADevolver Then
                                            If CantidadDisponibleADevolver > 0 Then
                                                MsgBox(String.Format("Solo se puede regresar {0} articulos.", CantidadDisponibleADevolver.ToString))
                                                dgvDetalle.CurrentRow.Cells.Item("Cantidad").Value = CantidadDisponibleADevolver
                                            Else
                                                ' When nothing is left to return, the quantity is
                                                ' not changed and the row is rejected.
                                                MsgBox("Los artículos han sido devueltos en otro documento.")
                                                Return False
                                            End If
                                        End If
                                        ' The source document's price replaces the average
                                        ' cost set above, and the totals follow it.
                                        dgvDetalle.CurrentRow.Cells.Item("PrecioUnitario").Value = Math.Round(Row("PrecioUnitario"), 5)
                                        Inventarios_ValidaTotalesDet(ClientForm, ClaveControl)
                                    Else
                                        MsgBox("El articulo no se encuentra en el documento de Entrada.")
                                        Return False
                                    End If
                                End If
                            End If

                        End If

                        If EntradaSalida.ToUpper = "E" Then
                            ' A blank configuration id becomes 0. Since a type of "0" was refused
                            ' at the start, an id of 0 matches no document here. IIf evaluates
                            ' both arms, which is harmless because both only read the same field.
                            Dim IdDocDev2 As Integer = IIf(objConfig.dtEnc.Rows(0).Item("ID_ED").ToString.Trim() = "", 0, objConfig.dtEnc.Rows(0).Item("ID_ED").ToString) 'traemos cve de entrada por devolucion
                            Dim IdDocEnt As Integer = IIf(objConfig.dtEnc.Rows(0).Item("ID_EC").ToString.Trim() = "", 0, objConfig.dtEnc.Rows(0).Item("ID_EC").ToString)  'traemos cve de entrada 
                            Dim IdDocSal As Integer = IIf(objConfig.dtEnc.Rows(0).Item("ID_EDI").ToString.Trim() = "", 0, objConfig.dtEnc.Rows(0).Item("ID_EDI").ToString)
                            Dim IdDocDev3 As Integer = 14 'traemos cve de entrada sin cargo
                            Dim IdDocDev4 As Integer = 15 'traemos cve de entrada sin cargo
                            If TipoDoc = IdDocDev2 Then
                                Dim NumDocDevolucion As Integer
                                ' docdevolucion names the earlier outgoing document whose goods
                                ' come back, and it must hold a whole number or CInt throws.
                                NumDocDevolucion = CInt(ClientForm.objDocumentUI.GetFieldValue("docdevolucion").ToString.Trim) ' el documento qelegimos en salida docdevolucion
                                'Validar que los articulos no sean mayores a la compra
                                sql = String.Format("SELECT INV_DOCUMENTOGENERALENC.Documento, INV_DOCUMENTOGENERALDET.Codigo, INV_DOCUMENTOGENERALDET.Cantidad, " &
                                        " INV_DOCUMENTOGENERALDET.PrecioUnitario, INV_DOCUMENTOGENERALDET.SubTotal, INV_DOCUMENTOGENERALDET.num_doc" &
                                        " FROM INV_DOCUMENTOGENERALENC " &
                                        " INNER JOIN  INV_DOCUMENTOGENERALDET ON INV_DOCUMENTOGENERALENC.CVE_ENC = INV_DOCUMENTOGENERALDET.CVE_ENC " &
                                        " WHERE(INV_DOCUMENTOGENERALENC.Documento = {0}) " &
                                        " and INV_DOCUMENTOGENERALDET.codigo = '{1}' " &
                                        " and INV_DOCUMENTOGENERALENC.TIPODEDOCUMENTO = {2}", NumDocDevolucion.ToString, CodigoSql, objConfig.dtEnc.Rows(0).Item("ID_SC")) 'traemos las salidas que hicimos
                                ' The source line is read from a document of type ID_SC, and its
                                ' quantity is the most that can come back for this code.
                                Details = SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                                If Not Details Is Nothing Then
                                    If Details.Rows.Count > 0 Then
                                        Dim CantidadDevAnt As Double = 0.0
                                        Dim CantidadSalida As Double = 0.0
                                        Dim CantidadDisponibleADevolver As Double = 0.0
                                        Row = Details.Rows(0)
                                        CantidadSalida = Row("Cantidad")
                                        ' The document number is re-read here, with the same "0"
                                        ' default used above for an unsaved document.
                                        Documento = ClientForm.objDocumentUI.GetFieldValue("documento").ToString.Trim
                                        Documento = ValorNumerico(If(Documento = "", "0", Documento))
                                        'Verificar cuantos se han regresado y restar a cantidadEntrada
                                        sql = String.Format("SELECT sum(INV_DOCUMENTOGENERALDET.Cantidad) as Cantidad " &
                                                " FROM INV_DOCUMENTOGENERALENC " &
                                                " INNER JOIN  INV_DOCUMENTOGENERALDET ON INV_DOCUMENTOGENERALENC.CVE_ENC = INV_DOCUMENTOGENERALDET.CVE_ENC " &
                                                " WHERE(INV_DOCUMENTOGENERALENC.DOCDEVOLUCION = {0}) " &
                                                " and INV_DOCUMENTOGENERALDET.codigo = '{1}' and INV_DOCUMENTOGENERALENC.TipodeDocumento = {2} " &
                                                " and INV_DOCUMENTOGENERALENC.num_doc > 0 and INV_DOCUMENTOGENERALENC.documento <> {3} ", NumDocDevolucion.ToString, CodigoSql, IdDocDev2.ToString, Documento.ToString)
                                        'CacntidadDocAnt = Cifras del documento en edicion hacia la devolucion
                                        Dim tabla = SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                                        ' As on the outgoing path, a NULL sum from no earlier
                                        ' returns becomes 0 through the Catch. The documento <>
                                        ' filter keeps this document's own saved lines out of the
                                        ' count.
                                        If Not tabla Is Nothing Then
                                            If tabla.Rows.Count > 0 Then
                                                RowAnt = tabla.Rows(0)
                                                Try
                                                    CantidadDevAnt = RowAnt("Cantidad")
                                                Catch ex As Exception
                                                    CantidadDevAnt = 0
                                                End Try
                                            End If
                                        End If

                                        ' When nothing is left, the cell is set to that value and
                                        ' the row is still accepted. For example, 5 shipped and 5
                                        ' already returned leaves 0, so typing 2 puts 0 in the
                                        ' cell.
                                        CantidadDisponibleADevolver = CantidadSalida - CantidadDevAnt
                                        If CantidadCapturada > CantidadDisponibleADevolver Then

                                            MsgBox(String.Format("Solo se puede regresar {0} articulos.", CantidadDisponibleADevolver.ToString))
                                            dgvDetalle.CurrentRow.Cells.Item("Cantidad").Value = CantidadDisponibleADevolver
                                        End If
                                        ' The source document's price replaces any price on the
                                        ' row, rounded to 5 decimal places.
                                        dgvDetalle.CurrentRow.Cells.Item("PrecioUnitario").Value = Math.Round(Row("PrecioUnitario"), 5)
                                    Else
                                        MsgBox("El articulo no se encuentra en el documento de Salida.")
                                        Return False
                                    End If
                                End If
                            End If

                            'si seleccione por proveedor o traslados entonces mandare el costo del ultimo
                            If TipoDoc = IdDocEnt Or TipoDoc = IdDocSal Then
                                ' For these entry types the last price from the warehouse table
                                ' fills the price cell only when it is blank, so a price the user
                                ' typed is kept. A code with no warehouse row is rejected.
                                sql = String.Format("SELECT isnull(ULT_PREC,0) from " & _tableNameAlmacen & " where clave= '{0}' and num_doc>0", CodigoSql)
                                Details = SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                                Dim precio As Double = 0.0
                                If Not Details Is Nothing Then
                                    If Details.Rows.Count > 0 Then
                                        If dgvDetalle.CurrentRow.Cells.Item("PrecioUnitario").Value.ToString().Trim() = "" Then
                                            precio = Details.Rows(0).Item(0).ToString()
                                            dgvDetalle.CurrentRow.Cells.Item("PrecioUnitario").Value = precio
                                        End If
                                    Else
                                        Return False
                                    End If
                                End If
                            End If

                            ' The sources for these two fixed types are read from documents of
                            ' type "13". Quantities are capped the same way as above, and earlier
                            ' returns are counted across both types.
                            If TipoDoc = IdDocDev3 Or TipoDoc = IdDocDev4 Then 'traemos cve de entrada sin cargo
                                Dim NumDocDevolucion As Integer
                                NumDocDevolucion = CInt(ClientForm.objDocumentUI.GetFieldValue("docdevolucion").ToString.Trim) ' el documento qelegimos en salida docdevolucion
                                'Validar que los articulos no sean mayores a la compra
                                sql = String.Format("SELECT INV_DOCUMENTOGENERALENC.Documento, INV_DOCUMENTOGENERALDET.Codigo, INV_DOCUMENTOGENERALDET.Cantidad, " &
                                        " INV_DOCUMENTOGENERALDET.PrecioUnitario, INV_DOCUMENTOGENERALDET.SubTotal, INV_DOCUMENTOGENERALDET.num_doc" &
                                        " FROM INV_DOCUMENTOGENERALENC " &
                                        " INNER JOIN  INV_DOCUMENTOGENERALDET ON INV_DOCUMENTOGENERALENC.CVE_ENC = INV_DOCUMENTOGENERALDET.CVE_ENC " &
                                        " WHERE(INV_DOCUMENTOGENERALENC.Documento = {0}) " &
                                        " and INV_DOCUMENTOGENERALDET.codigo = '{1}' " &
                                        " and INV_DOCUMENTOGENERALENC.TIPODEDOCUMENTO = {2}", NumDocDevolucion.ToString, CodigoSql, "13") 'traemos las salidas que hicimos
                                ' Only the first matching source line gives the quantity received
                                ' and the price copied to the row.
                                Details = SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                                If Not Details Is Nothing Then
                                    If Details.Rows.Count > 0 Then
                                        Dim CantidadSalAnt As Double = 0.0
                                        Dim CantidadEntrada As Double = 0.0
                                        Dim CantidadDisponibleADevolver As Double = 0.0
                                        Row = Details.Rows(0)
                                        CantidadEntrada = Row("Cantidad")
                                        Documento = ClientForm.objDocumentUI.GetFieldValue("documento").ToString.Trim
                                        Documento = ValorNumerico(If(Documento = "", "0", Documento))
                                        'Verificar cuantos se han regresado y restar a cantidadEntrada
                                        sql = String.Format("SELECT sum(INV_DOCUMENTOGENERALDET.Cantidad) as Cantidad " &
                                                " FROM INV_DOCUMENTOGENERALENC " &
                                                " INNER JOIN  INV_DOCUMENTOGENERALDET ON INV_DOCUMENTOGENERALENC.CVE_ENC = INV_DOCUMENTOGENERALDET.CVE_ENC " &
                                                " WHERE(INV_DOCUMENTOGENERALENC.DOCDEVOLUCION = {0}) " &
                                                " and INV_DOCUMENTOGENERALDET.codigo = '{1}' and INV_DOCUMENTOGENERALENC.TipodeDocumento in ({2}) " &
                                                " and INV_DOCUMENTOGENERALENC.num_doc > 0 and INV_DOCUMENTOGENERALENC.documento <> {3} ", NumDocDevolucion.ToString, CodigoSql, IdDocDev3 & "," & IdDocDev4, Documento.ToString)
                                        'CacntidadDocAnt = Cifras del documento en edicion hacia la devolucion
                                        Dim tabla = SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                                        ' No earlier returns yields a NULL sum, which the Catch
                                        ' turns into 0.
                                        If Not tabla Is Nothing Then
                                            If tabla.Rows.Count > 0 Then
                                                RowAnt = tabla.Rows(0)
                                                Try
                                                    CantidadSalAnt = RowAnt("Cantidad")
                                                Catch ex As Exception
                                                    CantidadSalAnt = 0
                                                End Try
                                            End If
                                        End If

                                        ' Earlier returns of both types, IdDocDev3 and IdDocDev4,
                                        ' are summed, whichever the current type is.
                                        CantidadDisponibleADevolver = CantidadEntrada - CantidadSalAnt
                                        ' Exceeding what is left caps the cell at the remaining
                                        ' amount without rejecting the row, and the source price
                                        ' is then copied in.
                                        If CantidadCapturada > CantidadDisponibleADevolver Then
                                            MsgBox(String.Format("Solo se puede regresar {0} articulos.", CantidadDisponibleADevolver.ToString))
                                            dgvDetalle.CurrentRow.Cells.Item("Cantidad").Value = CantidadDisponibleADevolver
                                        End If
                                        dgvDetalle.CurrentRow.Cells.Item("PrecioUnitario").Value = Math.Round(Row("PrecioUnitario"), 5)
                                    Else
                                        MsgBox("El articulo no se encuentra en el documento de Salida.")
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                        ' Reached when no branch rejected the row, including types that are
                        ' neither returns nor priced entries.
                        Return True
                    Else
                        ' Shown when the form has no objDocumentUI. The method then ends without a
                        ' Return and gives False.
                        MessageBox.Show(String.Format("Inventarios_ValidaClave: {0}", "No se puede evaluar Valor Null"))
                    End If
                End If
            End If
        Catch ex As Exception
            ' The message includes the last SQL text built, which may belong to an earlier step
            ' than the one that failed.
            MsgBox(String.Format("Inventarios_ValidaClave. Error : {0}: {1}", ex.Message, sql))
        End Try

    End Function

    ''' <summary>
    ''' NumberStyles.Number accepts surrounding spaces, a sign, a decimal point and group separators
    ''' of the current culture, and the result is written in invariant form. For example, in a
    ''' culture using commas for decimals, "12,5" becomes "12.5". Empty or non-numeric text throws a
    ''' FormatException.
    ''' </summary>
    Private Shared Function ValorNumerico(ByVal valor As String) As String
        Return Decimal.Parse(valor, NumberStyles.Number, CultureInfo.CurrentCulture).ToString(CultureInfo.InvariantCulture)
    End Function

#End Region

#End Region

#End Region

End Class
