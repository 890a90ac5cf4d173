Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Logic
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessEvents
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessEvents.BookEventsFacade
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.Controles
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.COMERCIAL

Partial Public Class BookEventHandlers

    ''' <summary>
    ''' Evento para actualizar las matrículas en los campos de la factura
    ''' </summary>
    Public Shared Function UpdateMatriculaFol(ByVal eBookEdit As Object, ByVal InParameters As String, ByVal OutParameters As String) As Boolean
        ' Runs only while the form has no document number yet. The input parameters name the form
        ' field that holds the folio source, and the output parameters name the header column that
        ' receives the numeric folio.
        Try
            With eBookEdit
                ' A non-empty document number skips all work, and the function still returns True.
                If .txtNumDoc.Text.Trim = String.Empty Then
                    Dim sTabla As String
                    Dim sCampo As String
                    Dim sFolio As String
                    Dim sQuery As String
                    Dim SysParameters As Hashtable = GetParameters(InParameters)

                    sCampo = SysParameters("Campos").ToString

                    ' sFolio is the current form value of the field named under "Campos" in the
                    ' input parameters.
                    sFolio = .objDocumentUI.GetFieldValue(sCampo)

                    If Not SysParameters Is Nothing AndAlso SysParameters.Count <> 0 Then
                        Dim mat As New CLS_MatriculaBAL
                        Dim iFolio As Integer

                        ' Only a folio above zero continues, so a result of 0 or below writes
                        ' nothing.
                        iFolio = mat.GetFolio(sFolio)

                        If iFolio > 0 Then
                            ' The same hashtable variable is reused for the output parameters,
                            ' replacing the input set.
                            SysParameters = GetParameters(OutParameters)
                            If Not SysParameters Is Nothing AndAlso SysParameters.Count <> 0 Then
                                sCampo = SysParameters("Campos")
                                Dim iBookId As Integer
                                Dim iNumDocIndex As Integer


                                iBookId = .BookId

                                Dim objBook As New CLS_Book

                                ' The target table is the header table configured for the form's
                                ' own book id.
                                sTabla = objBook.GetBook(iBookId).HeaderTableName

                                ' The row key comes from the first header row of the form's
                                ' dataset, so that row must exist.
                                iNumDocIndex = .BookDataset.dtEnc.Rows(0).Item("Num_Doc")


                                ' The trailing select @@RowCount makes ExecuteScalar return how
                                ' many rows the update touched. For example, folio 15, Num_Doc 42
                                ' and column X give "Update T set X = 15 where num_doc = 42 select
                                ' @@RowCount".
                                sQuery = String.Format("Update {0} set {3} = {1} where num_doc = {2} select @@RowCount", sTabla, iFolio, iNumDocIndex, sCampo)

                                Dim result As Integer

                                result = SqlHelper.ExecuteScalar(sQuery, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                                ' UpdateFol is called only when at least one header row was
                                ' updated, so it is not called when no row matched.
                                If result > 0 Then
                                    mat.UpdateFol(sFolio)
                                End If
                            End If
                        End If
                    End If
                End If
            End With

            ' Every path that reaches here returns True, including the skipped ones. On an
            ' exception the message is shown and the function ends without a Return, which yields
            ' False.
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copia los datos del evento a sus eventos hijos
    ''' </summary>
    Public Shared Function UpdateChildrenEvent(ByVal eBookEdit As Object) As Boolean
        ' Copies the header of an event in the BANQ_EVENTOS book to related events. It copies
        ' first to the event's children, then, if the event has a parent, to the parent and the
        ' parent's other children.
        Try
            With eBookEdit
                If .txtNumDoc.Text.Trim <> String.Empty Then
                    Dim bookInfo As CLS_BookInfo
                    Dim bookDocument As CLS_Book_Document
                    Dim fields As CLS_Template_Field_Collection
                    Dim childEvents As CLS_BookDataset
                    ' CInt throws on non-numeric text. That lands in the Catch, so the function
                    ' returns False.
                    Dim iNumDoc As Integer = CInt(.txtNumDoc.Text.Trim)

                    bookInfo = New CLS_Book().GetBook("BANQ_EVENTOS")
                    bookDocument = New CLS_Book_Document(bookInfo)
                    ' SetNumDocto positions the document on this number, and dtEnc is then checked
                    ' for a row before any copying.
                    bookDocument.SetNumDocto(iNumDoc)

                    If bookDocument.dtEnc IsNot Nothing AndAlso bookDocument.dtEnc.Rows.Count > 0 Then
                        ' The field list comes from this book's template of kind "E". Each field
                        ' name must also exist as a column in the related rows.
                        fields = CLS_Template_Field_Collection.getTemplateFields(bookInfo.Id, "E")

                        'Eventos hijos del evento actual
                        childEvents = New CLS_BookDataset("BANQ_EVENTOS", String.Format("EVENTOPADRE = {0}", iNumDoc))
                        ' An event with no children skips straight to the parent check.
                        If childEvents.HeaderTable IsNot Nothing AndAlso childEvents.HeaderTable.Rows.Count > 0 Then
                            For Each dr As DataRow In childEvents.HeaderTable.Rows
                                For Each field As CLS_Template_Fields In fields
                                    ' NUM_DOC, FHAEVENTO and EVENTOPADRE are compared
                                    ' case-insensitively and skipped, so each related row keeps
                                    ' its own values for these three columns.
                                    If String.Compare(field.FieldName, "NUM_DOC", True) <> 0 AndAlso String.Compare(field.FieldName, "FHAEVENTO", True) <> 0 AndAlso String.Compare(field.FieldName, "EVENTOPADRE", True) <> 0 Then
                                        dr(field.FieldName) = bookDocument.dtEnc.Rows(0)(field.FieldName)
                                    End If
                                Next
                            Next
                            ' Update is called once, after every child row has been filled.
                            childEvents.Update()
                        End If

                        'Evento padre y sus demás eventos hijos
                        If Not IsDBNull(bookDocument.dtEnc.Rows(0)("EVENTOPADRE")) AndAlso IsNumeric(bookDocument.dtEnc.Rows(0)("EVENTOPADRE")) AndAlso CInt(bookDocument.dtEnc.Rows(0)("EVENTOPADRE")) > 0 Then
                            ' The filter picks the parent row plus its other children and excludes
                            ' the current event. For example, parent 7 and event 12 give "(num_doc
                            ' = 7) or (EVENTOPADRE = 7 AND NUM_DOC <> 12)".
                            childEvents = New CLS_BookDataset("BANQ_EVENTOS", String.Format("(num_doc = {0}) or (EVENTOPADRE = {0} AND NUM_DOC <> {1})", CInt(bookDocument.dtEnc.Rows(0)("EVENTOPADRE")), iNumDoc))
                            If childEvents.HeaderTable IsNot Nothing AndAlso childEvents.HeaderTable.Rows.Count > 0 Then
                                For Each dr As DataRow In childEvents.HeaderTable.Rows
                                    For Each field As CLS_Template_Fields In fields
                                        If String.Compare(field.FieldName, "NUM_DOC", True) <> 0 AndAlso String.Compare(field.FieldName, "FHAEVENTO", True) <> 0 AndAlso String.Compare(field.FieldName, "EVENTOPADRE", True) <> 0 Then
                                            dr(field.FieldName) = bookDocument.dtEnc.Rows(0)(field.FieldName)
                                        End If
                                    Next
                                Next
                                ' The parent and its other children receive the same values as the
                                ' direct children, using the same field list and the same three
                                ' exclusions.
                                childEvents.Update()
                            End If
                        End If
                    End If
                End If
            End With
            ' True is returned whether or not any related rows existed.
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Devuelve un valor que determina si se puede confirmar o cancelar un evento
    ''' </summary>
    Public Shared Function PuedeConfirmarOCancelarEvento(ByVal eBookEdit As Object) As Boolean
        ' Only the statuses Confirmado and Cancelado, compared case-insensitively, need a
        ' permission check. Any other status returns True directly.
        Try
            Dim sEstatus As String
            sEstatus = eBookEdit.objDocumentUI.GetFieldValue("Estatus")

            If String.Compare(sEstatus, "Confirmado", True) = 0 OrElse String.Compare(sEstatus, "Cancelado", True) = 0 Then
                Dim fachada As New CLS_System
                Dim mySys As CLS_SystemInfo
                Dim perms As CLS_PERMISOS

                ' If the EVENTOS system entity is missing, its id is not positive, or no
                ' permissions come back, the change is allowed.
                mySys = fachada.GetEntityObject("EVENTOS")
                If Not mySys Is Nothing AndAlso mySys.Id > 0 Then
                    perms = CLS_PERMISOS.GetAllPerms_(mySys.Id, gUsuario.ID, gUsuario.Puesto, gUsuario.GroupId)
                    If Not perms Is Nothing Then
                        ' Permission entry 0 decides. When it is False the user sees a message and
                        ' the caller gets False.
                        If Not perms(0) Then
                            MessageBox.Show("Usted no tiene permiso para confirmar o cancelar un evento.")
                            Return False
                        End If
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            ' This path ends without a Return, so the function yields False.
            MessageBox.Show(String.Format("PermitirConfirmarOCancelar: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' DESHABILITA LA CLAVE CUANDO SOLO HAY UN ARTICULO PARA HACER MAS RAPIDA LA CAPTURA DEL MOVIMIENTO
    ''' TTRAVEZ DEL CODIGO DE BARRAS
    ''' </summary>
    Public Shared Sub InventariosDeshabilitarClaveArticulo(ByVal eBookForm As Object)
        Try
            If Not eBookForm Is Nothing Then
                ' Only the header control Clave is made read-only, and nothing in this handler
                ' turns it back on.
                eBookForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("Clave", True)
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("InventariosDeshabilitarClaveArticulo: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Validar que si ya no hay entradas de un rececpcion suspendida entonces deshabilitar esta.
    ''' </summary>
    Public Shared Sub comprasdeshabilitaoc(ByVal eBookForm As Object)
      Try
        Dim dt As New DataTable
        Dim encontrocampo As Boolean = False
        ' This looks up the header table of the active COM_DocumentoGeneral block with fol_init
        ' above zero. Only whether a non-empty name exists matters, because it sets encontrocampo,
        ' and the name itself is not used later.
        dt = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'COM_DocumentoGeneral' and bloq.estatus = 'A' and bloq.fol_init > 0;", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim EstatusEncabezado As String = eBookForm.objDocumentUI.GetFieldValue("Estatus").ToString.Trim
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Rows(0).Item("TAB_ENC").ToString.Trim() <> String.Empty Then
         encontrocampo = True
        End If

        If encontrocampo = True AndAlso EstatusEncabezado <> "C" Then
        ' Sets status 'A' on purchasing headers whose status is not 'F', whose type is the first
        ' configured ID_OC, and whose order appears in an inventory document not in status 'C'. It
        ' is skipped when the current header's status is 'C'.
        SqlHelper.ExecuteNonQuery("update  COM_DocumentoGeneralENC set estatus = 'A' where estatus <> 'F' and num_doc > 0 and tipodedocumento = (select top(1) ID_OC from COM_Config_GeneralENC where num_doc > 0) and ordendecompra in (select ordendecompra from INV_DocumentoGeneralENC where num_doc > 0 and isnull(ordendecompra,'') <> '' and estatus<>'C')", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End If

        Dim sOrdendeCompra As String = eBookForm.objDocumentUI.GetFieldValue("OrdendeCompra").ToString.Trim
        If Not eBookForm Is Nothing AndAlso Not String.IsNullOrEmpty(sOrdendeCompra) Then
         ' A filled purchase order field is locked even when the later checks do not run.
         eBookForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("OrdendeCompra", True)
         Dim iOrdendeCompra As Long
         ' Long.TryParse keeps the order number numeric before it is placed unquoted in the
         ' queries below. For example, "12A" skips the check.
         If sOrdendeCompra <> "" And encontrocampo AndAlso Long.TryParse(sOrdendeCompra, iOrdendeCompra) Then
                ''Validamos que ya no existan entradas suspendidas
                Dim existen As Boolean = False
                Dim squery As String = String.Format("select FueFaltante from com_documentogeneralenc where num_doc>0 and ordendecompra={0} and estatus<>'C'", iOrdendeCompra)
                Dim dtFueFaltante As DataTable = SqlHelper.ExecuteDatatable(squery, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If dtFueFaltante IsNot Nothing AndAlso dtFueFaltante.Rows.Count > 0 Then
                   ' Only the first returned row's FueFaltante is examined, and "S" counts as a
                   ' pending entry that prevents the update.
                   If dtFueFaltante.Rows(0).Item(0).ToString() = "S" Then
                    existen = True
                   End If
                End If
                If Not existen AndAlso EstatusEncabezado <> "C" Then
                 ' With no pending entry and a current header not in status 'C', the order's
                 ' documents whose status is not 'F' are set to 'N'.
                 SqlHelper.ExecuteNonQuery(String.Format("update COM_DocumentoGeneralENC set estatus = 'N' where estatus <> 'F' and OrdendeCompra = {0}", iOrdendeCompra), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End If
             End If
        End If
      Catch ex As Exception
          MessageBox.Show(String.Format("comprasdeshabilitaoc: {0}", ex.Message))
      End Try
    End Sub

    Public Shared Sub inventariosafectaordencompra(ByVal eBookForm As Object)
        ' Marks the purchasing document linked to the form's purchase order with status 'A' and
        ' ProcesadaOC 'S', but only when the COM_DocumentoGeneral block is active.
        Try
            Dim sOrdendeCompra As String = eBookForm.objDocumentUI.GetFieldValue("OrdendeCompra").ToString.Trim
            If sOrdendeCompra <> String.Empty AndAlso sOrdendeCompra <> "" Then
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'COM_DocumentoGeneral' and bloq.estatus = 'A' and bloq.fol_init > 0;", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Rows(0).Item("TAB_ENC").ToString.Trim() <> String.Empty Then
                    ' Single quotes are doubled so the order stays inside the literal.
                    ' ExecuteScalar yields the number of the first matching document not in status
                    ' 'C'.
                    Dim inumdoc As Integer = SqlHelper.ExecuteScalar(String.Format("select num_doc from COM_DocumentoGeneralENC where OrdenDeCompra = '{0}' and isnull(OrdenDeCompra,'') <> '' and Estatus <> 'C' ", sOrdendeCompra.Replace("'", "''")), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    ' When the number is 0, the num_doc > 0 condition makes the update touch no
                    ' rows.
                    SqlHelper.ExecuteNonQuery(String.Format("update COM_DocumentoGeneralENC set Estatus='A', ProcesadaOC='S' where Estatus <> 'F' and num_doc > 0 and num_doc= {0}", inumdoc), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("comprasdeshabilitaoc: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' 1.- Validar SI SE LLENO EL FOLIO AQUI
    ''' 2.- VALIDAR QUE NO SE LLENE CON MUCHO EL TOTAL
    ''' </summary>
    Public Shared Function GarberexValidaNotaCredito(ByVal eBookForm As Object) As Boolean
        ' Rejects a credit note whose total exceeds the total of the invoice it references. The
        ' series (Observaciones8) finds the invoice book through the EFACT_FOLIOS table, and the
        ' number (Extranumerico4) finds the generated, non-cancelled invoice.
        Try
            ' Starting at True means a note with an empty series or a non-numeric number passes.
            GarberexValidaNotaCredito = True
            'Obtenemos la serie de la nota del menú
            Dim SerieNC As String
            Dim NumDocto As String
            Dim TotalAPagar As String
            SerieNC = eBookForm.objDocumentUI.GetFieldValue("Observaciones8").ToString.Trim
            NumDocto = eBookForm.objDocumentUI.GetFieldValue("Extranumerico4").ToString.Trim
            TotalAPagar = eBookForm.objDocumentUI.GetFieldValue("TotalAPagar").ToString.Trim

            'Verificamos la serie y el numero del documento
            If Not eBookForm Is Nothing AndAlso (IsNumeric(NumDocto) And SerieNC <> "") Then
                'Buscamos la cve bloque de generación de factura para la serie de la nota
                Dim dt As DataTable
                ' Row 0 gives the header table of the EFACT_FOLIOS block, whose rows map each
                ' series to a book id.
                dt = SqlHelper.ExecuteDatatable("SELECT dbMAESTRA.id, dbMAESTRA.CVE_BLOQ, dbMAESTRA.ID_DOC, dbMAESTRA.TAB_ENC, dbMAESTRA.TAB_DET FROM dbMAESTRA INNER JOIN dbCONF_BLOQ ON dbMAESTRA.CVE_BLOQ = dbCONF_BLOQ.CVE_BLOQ where dbCONF_BLOQ.des_bloq= 'EFACT_FOLIOS'", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim dtFAC As DataTable
                ' Only active series rows count, and row 0 of the result gives the header table
                ' that holds the invoices.
                dtFAC = SqlHelper.ExecuteDatatable(String.Format("sELECT dbMAESTRA.id, dbMAESTRA.CVE_BLOQ, dbMAESTRA.ID_DOC, dbMAESTRA.TAB_ENC, dbMAESTRA.TAB_DET FROM DBMAESTRA WHERE dbMAESTRA.CVE_BLOQ IN (SELECT bOOKID FROM {0} WHERE SERIES = '{1}' AND ACTIVE = 1)", dt.Rows(0).Item("TAB_ENC").ToString(), SerieNC.Replace("'", "''")), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim dtTOTALFAC As DataTable
                ' NumDocto goes in unquoted, which relies on the IsNumeric check above.
                dtTOTALFAC = SqlHelper.ExecuteDatatable(String.Format("select TotalAPagar from {0} WHERE FOLIOSERIE = '{1}' AND FOLIONUMBER ={2} AND ISGENERATED = 1 AND ISCANCELLED = 0", dtFAC.Rows(0).Item("TAB_ENC").ToString(), SerieNC.Replace("'", "''"), NumDocto), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                ' The comparison is late-bound between the form's total text and the stored
                ' invoice total. For example, a note of 1200 against an invoice of 1000 fails, and
                ' the message shows the invoice total.
                If TotalAPagar > dtTOTALFAC.Rows(0).Item("TotalAPagar") Then
                    GarberexValidaNotaCredito = False
                    MessageBox.Show(String.Format("El Total de esta nota es mayor a la Factura {0}-{1} : ${2} ", SerieNC, NumDocto, dtTOTALFAC.Rows(0).Item("TotalAPagar").ToString()))
                End If
            End If
            ' Returns True unless the total check above set it to False.
            Return GarberexValidaNotaCredito
        Catch ex As Exception

        End Try
    End Function

    Public Shared Function GarberexValidaFolioFactura(ByVal eBookForm As Object) As Boolean
        ' Makes two passes over the detail rows. The first clears Extranumericodet10 and
        ' ObservacionesDET10 on rows with no folio in ObservacionesDET8. The second is skipped
        ' when NoDeOrden is filled, and otherwise blocks saving if any row lacks that folio.
        Try

            Dim valorBase As String
            Dim datarowOBS8 As DataRow()
            ' Select with an empty filter returns the current rows of the grid's source table,
            ' excluding deleted ones.
            datarowOBS8 = DirectCast(DirectCast(eBookForm.dgvdetail, DataGridView).DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)
            If Not datarowOBS8 Is Nothing AndAlso datarowOBS8.Length > 0 Then
                For Each dr As DataRow In datarowOBS8
                    Try
                        ' CStr on DBNull throws, so the inner Catch turns a null folio into an
                        ' empty one.
                        valorBase = CStr(dr.Item("ObservacionesDET8"))
                    Catch ex As Exception
                        valorBase = ""
                    End Try
                    If valorBase = "" Then
                        ' These resets happen even when a filled NoDeOrden later lets the method
                        ' return True.
                        dr.Item("Extranumericodet10") = 0
                        dr.Item("ObservacionesDET10") = ""
                    End If
                Next
            End If
            ' A filled order number exempts the rows from the folio requirement.
            If Not String.IsNullOrEmpty(eBookForm.objDocumentUI.GetFieldValue("NoDeOrden").ToString.Trim) Then
                Return True
            End If
            If Not datarowOBS8 Is Nothing AndAlso datarowOBS8.Length > 0 Then
                For Each dr As DataRow In datarowOBS8
                    Try
                        valorBase = CStr(dr.Item("ObservacionesDET8"))
                    Catch ex As Exception
                        valorBase = ""
                    End Try
                    If valorBase = "" Then
                        ' The first row without a folio stops the check with a message.
                        MessageBox.Show("Es necesario capturar el folio en cada registro.")
                        Return False
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            ' After the message the function ends without a Return, which yields False.
            MsgBox(String.Format("GarberexValidaFolioFactura: {0}", ex.Message))
        End Try
    End Function

End Class
