' Checks a purchase order typed on an inventory document form against stored purchase and
' inventory documents, and fills the form from the matching purchase document. The only method
' reads and writes the form late-bound through its grid, header-field object and document-number
' box, and queries the database through the shared SQL helper and connection string. The header is
' filled before the detail grid, the header totals are recomputed from the grid, and only then is
' the shared header-total check in the class called. The Boolean result tells the caller whether
' the order value is accepted.
Imports System.Data.SqlClient
Imports System.Drawing.Printing.PrinterSettings
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataModel
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.UserInterface
Imports LORVAVEX.MINETRA.CoreFoundation.eMBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eMBOOK.UI
Imports LORVAVEX.EVRERA.BusinessLayer.eBooks.Compras
Imports LORVAVEX.EVRERA.BusinessLayer.eBooks.Finanzas
Imports LORVAVEX.EVRERA.BusinessLayer.eBooks.Produccion
Imports LORVAVEX.EVRERA.BusinessLayer.eBooks.System
Imports LORVAVEX.EVRERA.BusinessLayer.Inventarios

Partial Public Class xBook
#Region "  SUBRUTINAS COMUNES COMPRAS"
	''' <summary>
	''' ClientForm is typed Object, so dgvdetail, objDocumentUI and txtnumdoc are resolved at run
	''' time and the form must expose members with those names. Returns False only when an existing
	''' document already holds a different order, when the order is already tied to an open purchase
	''' document, or after an exception; every other path returns True. ClaveControl is only passed
	''' on to Inventarios_ValidaTotalesEnc.
	''' </summary>
	Private Shared Function Compras_ValidaOrdenCompra(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
		Dim dgvd As DataGridView = ClientForm.dgvdetail
		Dim numeroentrada As Integer = 0
		Dim dt As New DataTable
		Dim estatus As String = ""
		Dim ordendecompra As String
		Dim dtLlavesEBooks As New DataTable
		Dim dtEncENT As New DataTable
		Dim dtENT As New DataTable
		Try
			' The check runs only if an active block named COM_DocumentoGeneral with a positive
			' starting folio has a non-empty header table; otherwise control falls to the final
			' Return True.
			dtLlavesEBooks = EVRERA.DataAccess.SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'COM_DocumentoGeneral' and bloq.estatus = 'A' and bloq.fol_init > 0;", EVRERA.[GLOBAL].CONFIG.SystemConnectionString)
               If (dtLlavesEBooks Is Nothing = False) AndAlso (dtLlavesEBooks.Rows.Count > 0) AndAlso (dtLlavesEBooks.Rows(0)("TAB_ENC").ToString.Trim <> String.Empty) Then
                   ' Header row of document 1 in the INV_Config_General book holds the
                   ' document-type ids (ID_EC, ID_EDI) that trigger the purchase-order lookup.
                   Dim sBook As New CLS_Book_Document(New CLS_Book().GetBook("INV_Config_General"))
                   sBook.SetNumDocto(1)
                   Dim TipoDocto As String = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim
                   ' A blank or "0" type returns True, so the message does not block the edit.
                   If TipoDocto = "" Or TipoDocto = "0" Then
                       MessageBox.Show("Primero debe capturar Tipo de Documento", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                       Return True
                   End If

                   ' Only documents whose type matches one of the two configured ids are checked;
                   ' any other type returns True at the end of this block.
                   If sBook.dtEnc.Rows(0)("ID_EC") = TipoDocto Or sBook.dtEnc.Rows(0)("ID_EDI") = TipoDocto Then
                       ordendecompra = ClientForm.objDocumentUI.GetFieldValue("OrdendeCompra").ToString.Trim
                       If ordendecompra <> "" Then
                           If ordendecompra <> String.Empty Then
                               ' The order goes in as a text parameter, so it is compared as
                               ' text with the order column in every query below.
                               Dim iNumDoc As Integer = 0
                               ' A filled document-number box means the document already exists,
                               ' so the order stored on it wins over the typed one.
                               If ClientForm.txtnumdoc.text.trim <> String.Empty Then
                                   Dim dtNumDoc As New DataTable
                                   ' A non-numeric document number makes Convert.ToInt32 throw,
                                   ' which goes to the Catch and ends in a False result.
                                   iNumDoc = Convert.ToInt32(ClientForm.txtnumdoc.text.trim)
                                   dtNumDoc = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select isnull(ordendecompra,'') from INV_DocumentoGeneralENC where num_doc= {0}", iNumDoc), EVRERA.[GLOBAL].CONFIG.SystemConnectionString)
                                   If dtNumDoc IsNot Nothing AndAlso dtNumDoc.Rows.Count > 0 Then
                                       ' The stored order is written back into the field before
                                       ' comparing, so on a mismatch the field already shows the
                                       ' stored order. Example: stored 100, typed 101, so the
                                       ' field becomes 100, the message names 100 and False is
                                       ' returned. If no row is found, the code goes on to the
                                       ' purchase lookup below.
                                       ClientForm.objDocumentUI.WriteinHeaderField("OrdendeCompra", dtNumDoc.Rows(0)(0).ToString)
                                       If dtNumDoc.Rows(0)(0).ToString = ordendecompra Then
                                           Return True
                                       Else
                                           MsgBox("Imposible usar orden de compra diferente a " & dtNumDoc.Rows(0)(0).ToString)
                                           Return False
                                       End If
                                   End If
                               Else
                                   ' For a new document, an open inventory entry (status neither C
                                   ' nor F) with the same order is looked up. No match gives
                                   ' Nothing from ExecuteScalar, which converts to 0 in the
                                   ' Integer, so the next check is skipped.
                                   numeroentrada = EVRERA.DataAccess.SqlHelper.ExecuteScalar("select num_doc from INV_DocumentoGeneralENC where OrdenDeCompra = @orden and num_doc > 0 and estatus <>'C' and Estatus <> 'F'", EVRERA.[GLOBAL].CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@orden", ordendecompra))
                                   If numeroentrada > 0 Then
                                       ' Rejection needs both an open inventory entry and an open
                                       ' purchase document (status neither C nor F) for the same
                                       ' order.
                                       If EVRERA.DataAccess.SqlHelper.ExecuteScalar("select isnull(count(*),0) from COM_DocumentoGeneralENC where OrdenDeCompra = @orden and isnull(OrdenDeCompra,'') <> '' and Estatus <> 'C' and Estatus <> 'F' ", EVRERA.[GLOBAL].CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@orden", ordendecompra)) > 0 Then
                                           MsgBox("Orden de Compra ya esta relacionada a una entrada. ")
                                           Return False
                                       End If
                                   End If
                               End If
                               ' numeroentrada is reused here for the COM document number. If no
                               ' match is found it stays 0.
                               numeroentrada = EVRERA.DataAccess.SqlHelper.ExecuteScalar("select num_doc from COM_DocumentoGeneralENC where OrdenDeCompra = @orden and isnull(OrdenDeCompra,'') <> '' and Estatus <> 'C' ", EVRERA.[GLOBAL].CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@orden", ordendecompra))
                               ' Here the purchase document may be in status F, since only C is
                               ' excluded. Its status later decides which quantity column is
                               ' copied.
                               dt = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select estatus from COM_DocumentoGeneralENC where num_doc = {0} and isnull(OrdenDeCompra,'') <> '' and Estatus <> 'C' ", numeroentrada), EVRERA.[GLOBAL].CONFIG.SystemConnectionString)

                               If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                                   ' A null status becomes "", so only an explicit F changes the
                                   ' quantity rule.
                                   estatus = IIf(IsDBNull(dt.Rows(0)(0)) = True, "", dt.Rows(0)(0).ToString)
                               End If


                               ' The header loaded here for numeroentrada decides the path: if it
                               ' has no row, the not-found message is shown instead.
                               Dim com As New CLS_Book_Document(New CLS_Book().GetBook("COM_DocumentoGeneral"))
                               com.SetNumDocto(numeroentrada)
                               If com.dtEnc IsNot Nothing AndAlso com.dtEnc.Rows.Count > 0 Then
                                   With com.dtEnc.Rows(0)
                                       ' Supplier, observations and VAT type are always
                                       ' overwritten. The amount fields below are copied only
                                       ' while the form still holds "0", so values already entered
                                       ' are kept.
                                       ClientForm.objDocumentUI.WriteinHeaderField("ClaveProveedor", .Item("ClaveProveedor"))
                                       ClientForm.objDocumentUI.WriteinHeaderField("NombreProveedor", .Item("NombreProveedor"))
                                       ClientForm.objDocumentUI.WriteinHeaderField("Observaciones1", .Item("Observaciones1"))
                                       If ClientForm.objDocumentUI.GetFieldValue("Descuento").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("Descuento", .Item("Descuento"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("TotalDescuentos").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("TotalDescuentos", .Item("TotalDescuentos"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("TotalGeneral").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("TotalGeneral", .Item("TotalGeneral"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("TotalImpuestos").ToString.Trim = "0" Then
                                           ' Source and target names differ here: TotalImpuestos
                                           ' takes TotalIVA, and PorImpuestos below takes
                                           ' PorcTotalIVA.
                                           ClientForm.objDocumentUI.WriteinHeaderField("TotalImpuestos", .Item("TotalIVA"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("TotalSubTotal").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("TotalSubTotal", .Item("TotalSubTotal"))
                                       End If
                                       ClientForm.objDocumentUI.WriteinHeaderField("TipodeIVA", .Item("TipodeIVA"))
                                       If ClientForm.objDocumentUI.GetFieldValue("RetIVAxArren").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("RetIVAxArren", .Item("RetIVAxArren"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("RetIVA").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("RetIVA", .Item("RetIVA"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("RetISRxArren").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("RetISRxArren", .Item("RetISRxArren"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("RetISR").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("RetISR", .Item("RetISR"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("RetFlete").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("RetFlete", .Item("RetFlete"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("PorImpuestos").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("PorImpuestos", .Item("PorcTotalIVA"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("IEPS").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("IEPS", .Item("IEPS"))
                                       End If
                                       If ClientForm.objDocumentUI.GetFieldValue("GranTotal").ToString.Trim = "0" Then
                                           ClientForm.objDocumentUI.WriteinHeaderField("GranTotal", .Item("GranTotal"))
                                       End If
                                   End With

                                   ' The grid must be bound directly to a DataTable; rows added to
                                   ' that table are the rows summed into the totals below.
                                   Dim dtDetail As DataTable = dgvd.DataSource
                                   Dim dr() As DataRow = dtDetail.Select("", "", DataViewRowState.CurrentRows)

                                   ' Purchase detail is copied only when the grid has no current
                                   ' rows, so a grid the user already filled is left as it is and
                                   ' only its totals are recomputed.
                                   If dr.Count = 0 Then

                                       If dr IsNot Nothing AndAlso (dr.Length > 0) Then
                                           For Each row As DataRow In dr
                                               row.Delete()
                                           Next
                                       End If

                                       Dim ldtComprasDet As DataTable
                                       ' The document number is sent quoted, so it is compared as
                                       ' text against Num_Doc.
                                       Dim sSql As String = String.Format("select * from COM_DocumentoGeneralDET where Num_Doc = '{0}'", numeroentrada)
                                       ldtComprasDet = New DataTable()
                                       ldtComprasDet = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sSql, EVRERA.[GLOBAL].CONFIG.SystemConnectionString)
                                       If (ldtComprasDet IsNot Nothing) AndAlso (ldtComprasDet.Rows.Count > 0) Then
                                           For i As Integer = 0 To ldtComprasDet.Rows.Count - 1
                                               Dim drNew As DataRow = dtDetail.NewRow()
                                               drNew("Cantidad") = ldtComprasDet.Rows(i).Item("Cantidad")
                                               ' For a purchase document in status F, the remaining
                                               ' quantity (CantFaltante) is copied instead of the
                                               ' ordered quantity.
                                               If estatus = "F" Then
                                                   drNew("Cantidad") = ldtComprasDet.Rows(i).Item("CantFaltante")
                                               End If
                                               drNew("Codigo") = ldtComprasDet.Rows(i).Item("Codigo")
                                               drNew("Descripcion") = ldtComprasDet.Rows(i).Item("Descripcion")
                                               drNew("PrecioUnitario") = ldtComprasDet.Rows(i).Item("PrecioUnitario")
                                               drNew("PorcIVA") = ldtComprasDet.Rows(i).Item("PorcIVA")
                                               drNew("PorcIEPS") = ldtComprasDet.Rows(i).Item("PorcIEPS")
                                               ' Taxes are taken from the line percentages.
                                               ' Example: PorcIVA 16, PrecioUnitario 50, Cantidad 3
                                               ' give ValorIVA 16/100*50*3 = 24 and SubTotal 150,
                                               ' and PorcIEPS 0 gives ValorIEPS 0.
                                               drNew("ValorIVA") = ldtComprasDet.Rows(i).Item("PorcIVA") / 100 * drNew("PrecioUnitario") * drNew("Cantidad")
                                               drNew("ValorIEPS") = ldtComprasDet.Rows(i).Item("PorcIEPS") / 100 * drNew("PrecioUnitario") * drNew("Cantidad")
                                               drNew("SubTotal") = drNew("PrecioUnitario") * drNew("Cantidad")

                                               Dim boolfound As Boolean = False
                                               For z As Integer = 0 To dgvd.Rows.Count - 1
                                                   ' A code already present in the grid is merged
                                                   ' instead of added: its quantity, tax values and
                                                   ' subtotal are increased by the new line's values.
                                                   ' Every grid row with that code is increased.
                                                   If dgvd.Rows(z).Cells("Codigo").Value = drNew("Codigo") Then
                                                       dgvd.Rows(z).Cells("Cantidad").Value = CDbl(dgvd.Rows(z).Cells("Cantidad").Value.ToString) + CDbl(drNew("Cantidad").ToString)
                                                       dgvd.Rows(z).Cells("ValorIVA").Value = CDbl(dgvd.Rows(z).Cells("ValorIVA").Value.ToString) + CDbl(drNew("ValorIVA").ToString)
                                                       dgvd.Rows(z).Cells("ValorIEPS").Value = CDbl(dgvd.Rows(z).Cells("ValorIEPS").Value.ToString) + CDbl(drNew("ValorIEPS").ToString)
                                                       dgvd.Rows(z).Cells("SubTotal").Value = CDbl(dgvd.Rows(z).Cells("SubTotal").Value.ToString) + CDbl(drNew("SubTotal").ToString)
                                                       boolfound = True
                                                   End If
                                               Next
                                               If boolfound = False Then
                                                   ' Lines with a quantity of zero or less are not
                                                   ' added. In status F this drops lines with nothing
                                                   ' left to receive.
                                                   If drNew("Cantidad") > 0 Then
                                                       dtDetail.Rows.Add(drNew)
                                                   End If
                                               End If

                                           Next
                                       End If
                                   End If
                                   ' Subtotal, VAT and IEPS are summed over the bound table and
                                   ' written to the header, replacing whatever the header copy
                                   ' above put in those three fields.
                                   Dim totalsub As Double = 0
                                   Dim totalimpsto As Double = 0
                                   Dim totalIEPS As Double = 0
                                   For Each drRow As DataRow In dtDetail.Rows
                                       totalimpsto = totalimpsto + drRow("ValorIVA")
                                       totalIEPS = totalIEPS + drRow("ValorIEPS")
                                       totalsub = totalsub + drRow("SubTotal")
                                   Next

                                   '---Subtotal
                                   ClientForm.objDocumentUI.WriteinHeaderField("TotalSubTotal", totalsub)
                                   '--- tot impuesto
                                   ClientForm.objDocumentUI.WriteinHeaderField("TotalImpuestos", totalimpsto)
                                   '-- tot ieps
                                   ClientForm.objDocumentUI.WriteinHeaderField("IEPS", totalIEPS)
                                   ' Runs after the header totals are written, so the shared total
                                   ' check sees the recomputed values.
                                   Inventarios_ValidaTotalesEnc(ClientForm, ClaveControl)
                                   Return True
                               Else

                               End If
                               ' Reached only when no purchase header row was loaded for the
                               ' order; the result is still True.
                               MsgBox("No se encuentran datos con la orden de compra: " & ordendecompra)
                           End If
                       End If
                       ' Reached when the order field is blank or after the not-found message.
                       Return True
                   End If
                   Return True
               End If
               Return True
           Catch ex As Exception
               ' After the message the function ends without a Return, so Visual Basic returns the
               ' default False.
               MsgBox("Error Compras_ValidaOrdenCompra" & ex.Message)
           End Try
	End Function
#End Region
End Class
