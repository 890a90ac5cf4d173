' Pre-save validation for eBook documents in the inventory and purchasing modules, plus a helper
' that highlights suspicious grid cells. Each validator reads its document-type ids from record 1
' of a configuration book, compares them with the form's TipodeDocumento field, and runs only the
' checks for the matching type. The inventory validator can also load the linked purchase order
' and recompute each line's shortfall against the received grid. It marks that order F or A and
' saves it, then deletes zero-quantity rows from the grid. Every failure shows a message box and
' returns False, and the caller must not save.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation
Imports System.Math
Imports System.ServiceModel

Partial Public Class BookEventHandlers


    ''' <summary>
    ''' Validates an inventory document held by a late-bound form object that exposes dgvDetalle,
    ''' objDocumentUI and txtnumdoc. It returns True when saving may proceed. For receipts of the
    ''' configured EDI/EC types that carry a purchase order, it also updates and saves the
    ''' purchasing document as a side effect. In every other case it checks only the output unit and
    ''' the unit prices.
    ''' </summary>
    Public Shared Function InventValidDocument(eBookForm As Object) As Boolean

        Try
            ' eBookForm is an Object, so its members are resolved at run time. A form without
            ' these members raises an exception, which the outer Catch turns into a False result.
            Dim dgvDetalle As DataGridView = CType(eBookForm.dgvDetalle, DataGridView)
            ' A grid with one row or none is treated as having no captured detail.
            If dgvDetalle.RowCount <= 1 Then
                MessageBox.Show("El documento no puede ser guardado sin haber capturado un detalle.")
                Return False
            End If
            Dim OrdenCompra As String = eBookForm.objDocumentUI.GetFieldValue("OrdendeCompra").ToString.Trim
            ' Loads the inventory configuration book. SetNumDocto(1) must run before dtEnc is
            ' read, because record 1's header holds the ID_EDI and ID_EC document-type ids.
            Dim objConfig As New CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("INV_Config_General"))
            objConfig.SetNumDocto(1)
            ' A blank or non-numeric document type makes CInt throw, so the Catch reports it and
            ' the function returns False.
            Dim TipoDoc As Integer = CInt(eBookForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim)
            If objConfig.dtEnc IsNot Nothing AndAlso objConfig.dtEnc.Rows.Count > 0 Then
                ' For example, TipoDoc 5 enters the purchase-order reconciliation only when ID_EDI
                ' or ID_EC holds 5. Any other type skips straight to the unit and price checks
                ' further down.
                If TipoDoc.ToString = objConfig.dtEnc.Rows(0)("ID_EDI") OrElse TipoDoc.ToString = objConfig.dtEnc.Rows(0)("ID_EC") Then
                    ' An empty header table name for the purchasing book skips the reconciliation,
                    ' just as an empty purchase order does.
                    Dim sHdr As String = Functions.GetHeaderTableName("COM_DocumentoGeneral")
                    If OrdenCompra.Length > 0 AndAlso Not String.IsNullOrEmpty(sHdr) Then
                        ' Single quotes are doubled so that an order number such as AB'1 becomes
                        ' the literal 'AB''1'. Cancelled purchase documents (estatus C) are
                        ' excluded.
                        Dim objBDS As New CLS_BookDataset("COM_DocumentoGeneral", "ordendecompra='" & OrdenCompra.Replace("'", "''") & "' and estatus<> 'C'")
                        Dim objComBook As New CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("COM_DocumentoGeneral"))
                        If objBDS.HeaderTable IsNot Nothing Then
                            If objBDS.HeaderTable.Rows.Count > 0 Then
                                ' Only the first matching purchase document is used. Loading it
                                ' fills objComBook.dtDet with the ordered lines and their
                                ' CantFaltante values.
                                objComBook.SetNumDocto(objBDS.HeaderTable.Rows(0)("num_doc"))
                                Dim nDoctoActual As Integer
                                ' nDoctoActual stays 0 when the form has no document number yet,
                                ' which is the case for a new entry.
                                If eBookForm.txtnumdoc.text.trim <> String.Empty Then nDoctoActual = Convert.ToInt32(eBookForm.txtnumdoc.text.trim)
                                ' Counts the non-cancelled inventory entries with a positive
                                ' num_doc that already reference this purchase order.
                                Dim existentes As Integer = SqlHelper.ExecuteScalar(String.Format("select count(*) from INV_DocumentoGeneralENC where num_doc>0 and OrdendeCompra='{0}' and isnull(OrdendeCompra,'')<>'' and Estatus <> 'C';", OrdenCompra.Replace("'", "''"), nDoctoActual), CONFIG.SystemConnectionString)
                                If existentes > 0 Then
                                    Dim str As String = String.Format("select num_doc from INV_DocumentoGeneralENC where num_doc>0 and OrdendeCompra='{0}' and isnull(OrdendeCompra,'')<>'' and Estatus <> 'C';", OrdenCompra.Replace("'", "''"), nDoctoActual)
                                    Dim dtOCs As DataTable = SqlHelper.ExecuteDatatable(str, CONFIG.SystemConnectionString)
                                    Dim Resultado As Boolean = False
                                    ' Resultado becomes True only when the form's own document is
                                    ' one of those entries, which means an existing entry is being
                                    ' edited rather than a second one being added.
                                    For Each row As DataRow In dtOCs.Rows
                                        If row("num_doc") = nDoctoActual Then
                                            Resultado = True
                                            nDoctoActual = CInt(row("num_doc"))
                                        End If
                                    Next
                                    ' An order in status A that another entry already received is
                                    ' rejected. If the status is A and Resultado is True, or the
                                    ' status is anything other than A, N or F, neither branch runs
                                    ' and execution falls through to the unit and price checks.
                                    If CStr(objBDS.HeaderTable.Rows(0)("Estatus")) = "A" AndAlso Resultado = False Then
                                        MsgBox("La orden de compra " & OrdenCompra & " ya ha sido capturado en otro documento de entrada")
                                        Return False
                                    ElseIf CStr(objBDS.HeaderTable.Rows(0)("Estatus")) = "N" OrElse CStr(objBDS.HeaderTable.Rows(0)("Estatus")) = "F" Then
                                        ' Copies the grid rows into a scratch table, so quantities
                                        ' can be consumed during matching without changing the
                                        ' grid. The Faltante column is always filled with 0.
                                        Dim dtTemp As New DataTable
                                        dtTemp.Columns.Add("Codigo")
                                        dtTemp.Columns.Add("Cantidad")
                                        dtTemp.Columns.Add("Faltante")
                                        dtTemp.Columns.Add("Precio")
                                        dtTemp.Columns.Add("ValorIVA")
                                        dtTemp.Columns.Add("ValorIEPS")
                                        dtTemp.Columns.Add("PorcIVA")
                                        dtTemp.Columns.Add("PorcIEPS")
                                        dtTemp.Columns.Add("Subtotal")
                                        For rr As Integer = 0 To dgvDetalle.Rows.Count - 1
                                            dtTemp.Rows.Add(dgvDetalle.Rows(rr).Cells("Codigo").Value, dgvDetalle.Rows(rr).Cells("Cantidad").Value, 0, dgvDetalle.Rows(rr).Cells("PrecioUnitario").Value, dgvDetalle.Rows(rr).Cells("ValorIVA").Value, dgvDetalle.Rows(rr).Cells("ValorIEPS").Value, dgvDetalle.Rows(rr).Cells("PorcIVA").Value, dgvDetalle.Rows(rr).Cells("PorcIEPS").Value, dgvDetalle.Rows(rr).Cells("SubTotal").Value)
                                        Next
                                        ' Every grid line is compared with every ordered line by
                                        ' Codigo. Because rwTemp's Cantidad is reduced after each
                                        ' match, a code that repeats in the order draws on what is
                                        ' left of the same received line.
                                        For Each rwTemp As DataRow In dtTemp.Rows
                                            For Each rwFalt As DataRow In objComBook.dtDet.Rows
                                                If rwFalt("Codigo") = rwTemp("Codigo").ToString Then
                                                    ' Lines still short, and every line of an order in
                                                    ' status F, take this branch. Lines of other orders
                                                    ' with no shortfall are recomputed from the ordered
                                                    ' quantity in the Else branch.
                                                    If rwFalt("CantFaltante") > 0 OrElse CStr(objBDS.HeaderTable.Rows(0)("Estatus")) = "F" Then
                                                        ' When an existing entry is edited, the quantity it
                                                        ' previously recorded for this code is added back
                                                        ' before the new quantity is subtracted. For
                                                        ' example, shortfall 2 + previously received 5 − now
                                                        ' received 6 gives a new shortfall of 1.
                                                        If nDoctoActual <> 0 Then
                                                            Dim strfalt As String = String.Format("select DD.Cantidad from INV_DocumentoGeneralDET DD INNER JOIN INV_DocumentoGeneralENC DG ON DD.CVE_ENC=DG.CVE_ENC where DG.num_doc={0} and DD.Codigo='{1}' and isnull(DG.OrdendeCompra,'')<>'' and DG.Estatus <> 'C';", nDoctoActual, Convert.ToString(rwFalt("Codigo")).Replace("'", "''"))
                                                            Dim cantfalt As Double = 0
                                                            cantfalt = SqlHelper.ExecuteScalar(strfalt, CONFIG.SystemConnectionString)
                                                            rwFalt("CantFaltante") = (rwFalt("CantFaltante") + cantfalt) - CDbl(rwTemp("Cantidad").ToString)
                                                        Else
                                                            rwFalt("CantFaltante") = rwFalt("CantFaltante") - CDbl(rwTemp("Cantidad").ToString)
                                                        End If
                                                        ' The shortfall is clamped at 0, so receiving more
                                                        ' than was missing never leaves a negative balance.
                                                        If rwFalt("CantFaltante") < 0 Then rwFalt("CantFaltante") = 0
                                                        ' The received quantity left on the scratch row is
                                                        ' the received quantity minus the remaining
                                                        ' shortfall. With 6 received and a shortfall of 1, 5
                                                        ' is left for any later ordered line with the same
                                                        ' code.
                                                        rwTemp("Cantidad") = CDbl(rwTemp("Cantidad").ToString) - rwFalt("CantFaltante")
                                                    Else
                                                        ' A line of an order not yet received (N) has no
                                                        ' shortfall, so it is computed from the ordered quantity.
                                                        ' For example, 10 ordered − 7 received leaves 3
                                                        ' missing, and 12 received clamps to 0 on the next
                                                        ' line.
                                                        rwFalt("CantFaltante") = rwFalt("Cantidad") - CDbl(rwTemp("Cantidad").ToString)
                                                        If rwFalt("CantFaltante") < 0 Then rwFalt("CantFaltante") = 0
                                                        ' Here the ordered Cantidad, not the shortfall, is
                                                        ' taken from the scratch row. For example, 12
                                                        ' received against 10 ordered leaves 2.
                                                        rwTemp("Cantidad") = CDbl(rwTemp("Cantidad").ToString) - rwFalt("Cantidad")
                                                    End If
                                                End If
                                            Next
                                        Next
                                        ' A single line with a positive CantFaltante marks the
                                        ' whole purchase document F, with FueFaltante set to S.
                                        ' Otherwise the document is marked A. It is saved here,
                                        ' during validation, before this function returns.
                                        Dim hayFaltante As Boolean = False
                                        For Each rwComp As DataRow In objComBook.dtDet.Rows
                                            If rwComp("CantFaltante") > 0 Then
                                                hayFaltante = True
                                            End If
                                        Next
                                        If hayFaltante Then
                                            objComBook.dtEnc.Rows(0)("Estatus") = "F"
                                            objComBook.dtEnc.Rows(0)("FueFaltante") = "S"
                                            objComBook.Save()
                                        Else
                                            objComBook.dtEnc.Rows(0)("Estatus") = "A"
                                            objComBook.Save()
                                        End If
                                        ' Select with CurrentRows returns an array snapshot, so
                                        ' rows can be deleted while the loop iterates over it. The
                                        ' test uses the grid's own Cantidad, not the reduced
                                        ' scratch quantities.
                                        Dim dr As DataRow()
                                        dr = CType(dgvDetalle.DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)
                                        If dr IsNot Nothing AndAlso dr.Length > 0 Then
                                            For Each rr As DataRow In dr
                                                If rr("Cantidad") <= 0 Then
                                                    rr.Delete()
                                                End If
                                            Next
                                        End If
                                        ' Returning here skips the unit and price checks at the
                                        ' end of the function.
                                        Return True
                                    End If
                                Else
                                    ' No inventory entry references the purchase order yet.
                                    Dim nDocto As Integer
                                    If eBookForm.txtnumdoc.text.trim <> String.Empty Then nDocto = Convert.ToInt32(eBookForm.txtnumdoc.text.trim)
                                    ' Shortfalls are recomputed only for a new document (number
                                    ' 0). For a numbered one nothing changes, but True is still
                                    ' returned.
                                    If nDocto = 0 Then
                                        Dim dtTemp As New DataTable
                                        dtTemp.Columns.Add("Codigo")
                                        dtTemp.Columns.Add("Cantidad")
                                        dtTemp.Columns.Add("Faltante")
                                        dtTemp.Columns.Add("Precio")
                                        dtTemp.Columns.Add("ValorIVA")
                                        dtTemp.Columns.Add("ValorIEPS")
                                        dtTemp.Columns.Add("PorcIVA")
                                        dtTemp.Columns.Add("PorcIEPS")
                                        dtTemp.Columns.Add("Subtotal")
                                        For rr As Integer = 0 To dgvDetalle.Rows.Count - 1
                                            dtTemp.Rows.Add(dgvDetalle.Rows(rr).Cells("Codigo").Value, dgvDetalle.Rows(rr).Cells("Cantidad").Value, 0, dgvDetalle.Rows(rr).Cells("PrecioUnitario").Value, dgvDetalle.Rows(rr).Cells("ValorIVA").Value, dgvDetalle.Rows(rr).Cells("ValorIEPS").Value, dgvDetalle.Rows(rr).Cells("PorcIVA").Value, dgvDetalle.Rows(rr).Cells("PorcIEPS").Value, dgvDetalle.Rows(rr).Cells("SubTotal").Value)
                                        Next
                                        For Each rwTemp As DataRow In dtTemp.Rows
                                            For Each rwFalt As DataRow In objComBook.dtDet.Rows
                                                If rwFalt("Codigo") = rwTemp("Codigo").ToString Then
                                                    ' Unlike the branch above, this test does not look
                                                    ' at the purchase document's status. Only lines with
                                                    ' a positive shortfall subtract the received
                                                    ' quantity directly.
                                                    If rwFalt("CantFaltante") > 0 Then
                                                        rwFalt("CantFaltante") = rwFalt("CantFaltante") - CDbl(rwTemp("Cantidad").ToString)
                                                        If rwFalt("CantFaltante") < 0 Then rwFalt("CantFaltante") = 0
                                                        rwTemp("Cantidad") = CDbl(rwTemp("Cantidad").ToString) - rwFalt("CantFaltante")
                                                    Else
                                                        rwFalt("CantFaltante") = rwFalt("Cantidad") - CDbl(rwTemp("Cantidad").ToString)
                                                        If rwFalt("CantFaltante") < 0 Then rwFalt("CantFaltante") = 0
                                                        rwTemp("Cantidad") = CDbl(rwTemp("Cantidad").ToString) - rwFalt("Cantidad")
                                                    End If
                                                End If
                                            Next
                                        Next
                                        ' The header rule is the same as above: any remaining
                                        ' shortfall gives F and FueFaltante S, and otherwise the
                                        ' status is A. In both cases the purchase document is
                                        ' saved immediately.
                                        Dim hayFaltante As Boolean = False
                                        For Each rwComp As DataRow In objComBook.dtDet.Rows
                                            If rwComp("CantFaltante") > 0 Then
                                                hayFaltante = True
                                            End If
                                        Next
                                        If hayFaltante Then
                                            objComBook.dtEnc.Rows(0)("Estatus") = "F"
                                            objComBook.dtEnc.Rows(0)("FueFaltante") = "S"
                                            objComBook.Save()
                                        Else
                                            objComBook.dtEnc.Rows(0)("Estatus") = "A"
                                            objComBook.Save()
                                        End If
                                        Dim dr As DataRow()
                                        dr = CType(dgvDetalle.DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)
                                        If dr IsNot Nothing AndAlso dr.Length > 0 Then
                                            For Each rr As DataRow In dr
                                                If rr("Cantidad") <= 0 Then
                                                    rr.Delete()
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' Reached for both new and numbered documents in this branch,
                                    ' so the unit and price checks are skipped.
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Reached when the type is not a configured receipt type, when there is no purchase
            ' order or no matching purchase document, or when an A-status order falls through.
            Dim drr As DataRow()
            drr = CType(dgvDetalle.DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)
            If drr IsNot Nothing AndAlso drr.Length > 0 Then
                For Each rr As DataRow In drr
                    ' The unit validation is called with the whole grid once for each row. A False
                    ' result rejects the document at once.
                    Dim validacion As Boolean = xBook.Inventarios_ValidaUnidadSalida(eBookForm, dgvDetalle)

                    If validacion = False Then
                        Return False
                    End If

                    Dim sCode As String = rr("Codigo").ToString()
                    Dim dblPrecio As Double
                    ' A DBNull or non-numeric price is caught and treated as 0, so it fails the
                    ' zero-price check below.
                    Try
                        dblPrecio = CDbl(rr("PrecioUnitario"))
                    Catch ex As Exception
                        dblPrecio = 0.0
                    End Try
                    If dblPrecio = 0.0 Then
                        MessageBox.Show(String.Format("El Precio Unitario del artículo {0} esta en 0 favor de capturarlo.", sCode))
                        Return False
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format("InventValidDocument: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Validates a purchasing document against three document types read from record 1 of
    ''' COM_Config_General. ID_OC requires a non-zero price on every row. ID_REQ fills the
    ''' requisition quantity columns and checks them against stock. ID_RC requires a price on every
    ''' line that has a supplier. Each check runs only for its own type, and the first failing row
    ''' returns False.
    ''' </summary>
    Public Shared Function ComprasValidDocument(eBookForm As Object) As Boolean
        Try
            Dim dgvDetalle As DataGridView = CType(eBookForm.dgvdetalle, DataGridView)
            'Esta validación se hace en la revisión 27/02/2013
            'Validamos que sólo existe una fila
            If dgvDetalle.RowCount <= 1 Then
                ' A single row counts as empty only when its Codigo cell equals the empty string.
                If dgvDetalle.RowCount = 1 Then
                    If String.Empty = dgvDetalle.Rows(0).Cells("Codigo").Value Then
                        MessageBox.Show("El documento no puede ser guardado sin haber capturado un detalle.")
                        Return False
                    End If
                Else
                    MessageBox.Show("El documento no puede ser guardado sin haber capturado un detalle.")
                    Return False
                End If
            End If

            ' SetNumDocto(1) must precede every read of dtEnc below, because the ID_OC, ID_REQ and
            ' ID_RC values come from that header row.
            Dim objbook As New CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("COM_Config_General"))
            objbook.SetNumDocto(1)
            Dim TipoDoc As Integer = CInt(eBookForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim)
            ' DoctoOrigen is read only by the ID_RC check, where the value "0" makes each row's
            ' authorised quantity replace its requested quantity.
            Dim DocOrigen As String = eBookForm.objDocumentUI.GetFieldValue("DoctoOrigen").ToString.Trim
            If objbook.dtEnc IsNot Nothing AndAlso objbook.dtEnc.Rows.Count > 0 Then
                ' For purchase-order documents, a row whose price is 0, DBNull or unconvertible
                ' stops validation with a message.
                If TipoDoc.ToString = objbook.dtEnc.Rows(0)("ID_OC") Then
                    Dim dr1 As DataRow()
                    dr1 = CType(dgvDetalle.DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)
                    If dr1 IsNot Nothing AndAlso dr1.Length > 0 Then
                        For Each rr As DataRow In dr1
                            Dim sCode As String = rr("Codigo").ToString()
                            Dim dblPrecio As Double
                            Try
                                dblPrecio = CDbl(rr("PrecioUnitario"))
                            Catch ex As Exception
                                dblPrecio = 0.0
                            End Try
                            If dblPrecio = 0.0 Then
                                MessageBox.Show(String.Format("El Precio Unitario del artículo {0} esta en 0 favor de capturarlo.", sCode))
                                Return False
                            End If
                        Next
                    End If
                End If

            End If
            If objbook.dtEnc IsNot Nothing AndAlso objbook.dtEnc.Rows.Count > 0 Then
                ' Requisition rows are split into warehouse and purchase quantities. For example,
                ' Cantidad 10 with CantSurtir 4 gives CantReqAlmacen 6.
                If TipoDoc.ToString = objbook.dtEnc.Rows(0)("ID_REQ") Then
                    If dgvDetalle.Columns("CantSurtir").Visible Then 'Valida si es un documento de este tipo y si la columna de Cant a surtir es visible.
                        Dim dr1 As DataRow()
                        dr1 = CType(dgvDetalle.DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)
                        If dr1 IsNot Nothing AndAlso dr1.Length > 0 Then
                            For Each rr As DataRow In dr1
                                Dim sCode As String = rr("Codigo").ToString()
                                Dim Cantidad As Double
                                Dim CantSurtir As Double
                                Dim Existencia As Double
                                ' CDbl throws on a DBNull quantity, supply amount or stock value.
                                ' The outer Catch then reports the error and returns False.
                                Cantidad = CDbl(rr("cantidad"))
                                CantSurtir = CDbl(rr("CantSurtir"))
                                Existencia = CDbl(rr("Existencia"))
                                ' These columns are written before the stock comparison. Rows
                                ' already processed, and the failing row itself, keep their new
                                ' values even when False is returned.
                                rr("CantReqAlmacen") = Cantidad - CantSurtir
                                rr("CantReqCompra") = rr("CantCompra")
                                rr("CantSalidas") = rr("CantSurtir")
                                ' The amount to supply may equal the current stock but not exceed
                                ' it. For example, CantSurtir 5 with Existencia 4 is rejected.
                                If CantSurtir > Existencia Then
                                    MsgBox("La cantidad a surtir del artículo" & sCode & " no puede ser mayor que la existencia actual.")
                                    Return False

                                End If
                            Next
                        End If
                    End If
                End If
            End If
            If objbook.dtEnc IsNot Nothing AndAlso objbook.dtEnc.Rows.Count > 0 Then
                If TipoDoc.ToString = objbook.dtEnc.Rows(0)("ID_RC") Then
                    If dgvDetalle.Columns("CantAutCompra").Visible Then 'Revisa si alguna requisición fue autorizada para compra.
                        Dim dr1 As DataRow()
                        Dim sCode As String
                        dr1 = CType(dgvDetalle.DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)
                        If dr1 IsNot Nothing AndAlso dr1.Length > 0 Then
                            For Each rr As DataRow In dr1
                                ' Each row is judged on its own values: a DBNull field reads as 0.
                                Dim CantidadAutorizada As Double = 0
                                Dim Proveedor As Integer = 0
                                Dim Precio As Double = 0
                                ' Copies the authorised quantity into cantidad before the other
                                ' fields are read. The copy happens whether or not the row later
                                ' passes the price check.
                                If DocOrigen = "0" Then rr("cantidad") = rr("CantAutCompra")
                                sCode = rr("Codigo").ToString()
                                If Not IsDBNull(rr("FolioProveedor")) Then
                                    Proveedor = CInt(rr("FolioProveedor").ToString)
                                End If
                                If Not IsDBNull(rr("CantAutCompra")) Then
                                    CantidadAutorizada = CDbl(rr("CantAutCompra"))
                                End If
                                If Not IsDBNull(rr("PrecioUnitario")) Then
                                    Precio = CDbl(rr("PrecioUnitario").ToString)
                                End If
                                ' A row is rejected only when it has a supplier (FolioProveedor >
                                ' 0) and a price of 0. A row without a supplier may keep a zero
                                ' price.
                                If Precio = 0 AndAlso Proveedor > 0 Then
                                    MsgBox("El artículo " & sCode & " tiene proveedor definido por lo que debe tener un precio mayor a cero.")
                                    Return False
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            ' As in the inventory validator, the function ends without a Return here, so it yields
            ' False after the message.
            MessageBox.Show(String.Format("ComprasValidDocument: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Colours the cells of one grid row whose values look inconsistent and returns how many were
    ''' coloured (0 to 2). It returns 1 when an error occurs, so a caller that treats a non-zero
    ''' result as a problem also flags failed lookups.
    ''' </summary>
    Public Shared Function PintaCamposErroneos(code As Object, ByRef grdProductos As DataGridView, numFila As Integer, nombreTabla As String, PrecioUnitario As Double, Diferencia As Double) As Integer
        Dim retorno As Integer = 0
        Dim defaultStyle As New DataGridViewCellStyle()
        Dim defaultStyle2 As New DataGridViewCellStyle()
        Dim defaultStyleFaltante As New DataGridViewCellStyle()
        defaultStyle.BackColor = Color.Yellow
        defaultStyle2.BackColor = Color.YellowGreen
        defaultStyleFaltante.BackColor = Color.Orange
        Dim NumeroColores As Integer = 0
        Dim ExisT As Double = 0
        Try
            ' nombreTabla is inserted into the SQL text as given, and the code value has its
            ' quotes doubled. If no row matches, the result is Nothing and ToString throws, so the
            ' Catch reports it and the function returns 1.
            Dim ExisTeorU As Object = SqlHelper.ExecuteScalar(String.Format("select isnull(Exis_TeorU,0) from " & nombreTabla & " where num_doc > 0 and CLAVE = '{0}';", Convert.ToString(code).Replace("'", "''")), CONFIG.SystemConnectionString)

            If Not IsDBNull(ExisTeorU) Then
                ExisT = CDbl(ExisTeorU.ToString)
            End If
            ' Both stock values are rounded to 4 decimals before comparison. For example, 10.00004
            ' and 10.0 both round to 10.0 and are not flagged, while 10.0002 is.
            If Round(ExisT, 4) <> Round(CDbl(grdProductos.Rows(numFila).Cells("Existencia").Value), 4) Then
                grdProductos.Rows(numFila).Cells("Existencia").Style = defaultStyle
                NumeroColores = NumeroColores + 1
            End If
            ' A zero unit price is flagged on PrecioPromedio only when the difference passed in by
            ' the caller is non-zero.
            If PrecioUnitario = 0 And Diferencia <> 0 Then
                grdProductos.Rows(numFila).Cells("PrecioPromedio").Style = defaultStyle2
                NumeroColores = NumeroColores + 1
            End If
            retorno = NumeroColores
        Catch ex As Exception
            MessageBox.Show(String.Format("PintarCamposErroneos: {0}", ex.Message))
            ' An error counts as one flagged field, so the caller still sees a non-zero result.
            retorno = 1
        End Try
        Return retorno
    End Function

End Class
