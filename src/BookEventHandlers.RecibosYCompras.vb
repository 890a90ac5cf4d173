' Shared handlers lock or unlock receipt and purchase document forms. Each takes the form as a
' late-bound Object and reaches its txtNumDoc, objDocumentUI, SaveBarButtonItem and dgvdetail
' members by name. Locking means making the edit controls read-only through objDocumentUI and
' disabling the save button. Receipts are locked by a positive payment or folio number, a missing
' permission, or a linked invoice row in PagoDocumento. The purchase handler reads the general
' purchase configuration to tell which document type is open, then adjusts the detail grid and
' fills tax or stock figures from the product table. Errors are shown in a message box and not
' rethrown.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Components
Imports LORVAVEX.MINETRA.CoreFoundation.ComponentsX
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.UserInterface
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA

Partial Public Class BookEventHandlers

    ''' <summary>
    ''' Locks a receipt when the form is for a numbered document that has a positive k_Pago or
    ''' FolioNumber, or when the user lacks the permission at index 1 for the system; otherwise it
    ''' enables saving.
    ''' </summary>
    Public Shared Sub MonyorDisableControlsRecibos(ByVal eBookForm As Object)
        Try
            If eBookForm Is Nothing Then Exit Sub

            ' If no "INMOB" system record is found, cveSystem stays 0 and the permission test in
            ' both branches is skipped, so only the payment and folio values can lock the form.
            Dim SystemLogged As CoreFoundation.ABCP.EntityObjects.CLS_SystemInfo = (New CoreFoundation.ABCP.BusinessLayer.CLS_System).GetEntityObject("INMOB")
            Dim cveSystem As Integer = 0
            If SystemLogged IsNot Nothing Then
                cveSystem = SystemLogged.Id
            End If

            ' permisos(1) is read as a Boolean, where False means the user does not hold that
            ' right.
            Dim permisos As CLS_PERMISOS = CLS_PERMISOS.GetPermisosByUserAndSystem_(cveSystem, gUsuario.ID)

            ' A numeric document number means an already numbered receipt, so its payment and
            ' folio links are checked; otherwise only the permission decides.
            If Not String.IsNullOrEmpty(eBookForm.txtNumDoc.Text.trim) AndAlso IsNumeric(eBookForm.txtNumDoc.Text.Trim) Then

                Dim NumPago As String = eBookForm.objDocumentUI.GetFieldValue("k_Pago")
                Dim NumFolio As String = eBookForm.objDocumentUI.GetFieldValue("FolioNumber")

                ' For example, k_Pago "" and FolioNumber "0" both fail, because Val("0") is 0;
                ' with the permission granted, the save button is enabled.
                If (Not String.IsNullOrEmpty(NumPago) AndAlso IsNumeric(NumPago) AndAlso Val(NumPago) > 0) OrElse (Not String.IsNullOrEmpty(NumFolio) AndAlso IsNumeric(NumFolio) AndAlso Val(NumFolio) > 0) OrElse (cveSystem > 0 AndAlso Not permisos(1)) Then
                    eBookForm.objDocumentUI.SetEditControlsAsReadonly()
                    eBookForm.SaveBarButtonItem.Enabled = False
                Else
                    eBookForm.SaveBarButtonItem.Enabled = True
                End If
            Else
                ' With no document number there is no payment or folio to test, so only the
                ' permission check applies.
                If (cveSystem > 0 AndAlso Not permisos(1)) Then
                    eBookForm.objDocumentUI.SetEditControlsAsReadonly()
                    eBookForm.SaveBarButtonItem.Enabled = False
                Else
                    eBookForm.SaveBarButtonItem.Enabled = True
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a late-bound member missing on the form, ends up here, is
            ' shown with the method name and is swallowed.
            Windows.Forms.MessageBox.Show(String.Format("MonyorDisableControlsRecibos: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Locks a numbered receipt when some PagoDocumento row with NumeroRemision equal to the
    ''' receipt number has a positive num_doc; for an unnumbered form it changes nothing.
    ''' </summary>
    Public Shared Sub MemberDisableControlsRecibos(ByVal eBookForm As Object)
        Try
            If eBookForm Is Nothing Then Exit Sub

            If Not String.IsNullOrEmpty(eBookForm.txtNumDoc.Text.trim) AndAlso IsNumeric(eBookForm.txtNumDoc.Text.Trim) Then

                'si tiene un numero de documento proveniente de monitor (tab_enc), lo que sucede al facturar lo que se deriva de sesiones
                'entonces se debe bloquear el recibo para que no haya inconsistencias de informacion
                Dim tiene_fact As String = CType(SqlHelper.ExecuteScalar(String.Format("if exists(select num_doc from PagoDocumento where NumeroRemision = {0} and num_doc > 0) select 1 else select 0", eBookForm.txtNumDoc.Text.Trim), [GLOBAL].CONFIG.SystemConnectionString), String)

                ' The query returns 1 or 0, so only 1 locks the form; a null or non-numeric result
                ' falls to the enabling branch.
                If tiene_fact IsNot Nothing AndAlso IsNumeric(tiene_fact) AndAlso CType(tiene_fact, Integer) > 0 Then

                    eBookForm.objDocumentUI.SetEditControlsAsReadonly()
                    eBookForm.SaveBarButtonItem.Enabled = False
                Else
                    eBookForm.SaveBarButtonItem.Enabled = True
                End If
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(String.Format("MemberDisableControlsRecibos: {0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Reads Estatus, DoctoOrigen and TipodeDocumento, then runs three independent blocks, one for
    ''' each configured type ID (ID_RC, ID_REQ, ID_OC). A type equal to more than one ID runs each
    ''' matching block in that order.
    ''' </summary>
    Public Shared Sub ComprasDisableEditControls(ByVal eBookForm As Object)
        Try
            Dim edo_reg As String = eBookForm.objDocumentUI.GetFieldValue("Estatus").ToString.Trim
            Dim DoctoOrigen As String = eBookForm.objDocumentUI.GetFieldValue("DoctoOrigen").ToString.Trim


            If eBookForm IsNot Nothing Then
                ' Statuses A, SP, ST, AC and F lock the form; any other status leaves the save
                ' button as it was.
                If edo_reg = "A" Or edo_reg = "SP" Or edo_reg = "ST" Or edo_reg = "AC" Or edo_reg = "F" Then
                    eBookForm.objDocumentUI.SetEditControlsAsReadonly()
                    eBookForm.SaveBarButtonItem.Enabled = False
                End If
            End If

            Dim txtcod As String
            Dim dtTablaProducto As DataTable
            Dim dtProducto As DataTable

            Dim tpdoct As String
            tpdoct = eBookForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim

            ' The configuration book "COM_Config_General" is opened at document 1, and the first
            ' row of its header table holds the document type IDs compared below.
            Dim CFG As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("COM_Config_General"))

            CFG.SetNumDocto(1)

            If Not CFG.dtEnc Is Nothing AndAlso CFG.dtEnc.Rows.Count > 0 AndAlso CFG.dtEnc.Rows(0)("ID_RC") = tpdoct Then

                Dim dgv As DataGridView = eBookForm.dgvdetail

                ' When the authorised-quantity column is shown, rows can no longer be added or
                ' deleted; the DoctoOrigen branch below can turn this back on.
                If dgv.Columns("CantAutCompra").Visible Then
                    dgv.ColumnHeadersHeight = 33

                    dgv.AllowUserToAddRows = False
                    dgv.AllowUserToDeleteRows = False
                End If


                ' With DoctoOrigen "0", rows can be added and deleted again, Cantidad is hidden,
                ' and the code, authorised quantity, supplier folio and unit price columns become
                ' editable; otherwise the department header field is made read-only.
                If DoctoOrigen = "0" Then

                    dgv.AllowUserToAddRows = True
                    dgv.AllowUserToDeleteRows = True
                    dgv.Columns("Cantidad").Visible = False
                    dgv.ColumnHeadersHeight = 33

                    With eBookForm
                        .objDocumentUI.ChangeDetailFieldReadOnlyProperty("Codigo", False)
                        .objDocumentUI.ChangeDetailFieldReadOnlyProperty("CantAutCompra", False)
                        .objDocumentUI.ChangeDetailFieldReadOnlyProperty("FolioProveedor", False)
                        .objDocumentUI.ChangeDetailFieldReadOnlyProperty("PrecioUnitario", False)
                    End With
                Else
                    eBookForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("ClaveDepartamen", True)
                End If

                ' The empty filter and sort return the current rows in table order, and i pairs
                ' each one with the grid row at the same index, so the grid must show the rows in
                ' that same order.
                Dim rs() As DataRow = CType(dgv.DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)

                If rs IsNot Nothing AndAlso rs.Length > 0 Then
                    Dim i As Integer = 0
                    For Each fila As DataRow In rs
                        ' A row marked Autorizado makes its quantity, folio and price cells
                        ' read-only; a DBNull flag leaves them editable.
                        dgv.Rows(i).Cells("CantAutCompra").ReadOnly = IIf(IsDBNull(fila("Autorizado")), False, fila("Autorizado"))
                        dgv.Rows(i).Cells("FolioProveedor").ReadOnly = IIf(IsDBNull(fila("Autorizado")), False, fila("Autorizado"))
                        dgv.Rows(i).Cells("PrecioUnitario").ReadOnly = IIf(IsDBNull(fila("Autorizado")), False, fila("Autorizado"))
                        i = i + 1
                        ' Stored "0" values are replaced by DBNull so the cells show blank.
                        If fila("FolioProveedor").ToString = "0" Then fila("FolioProveedor") = DBNull.Value
                        If fila("PrecioUnitario").ToString = "0" Then fila("PrecioUnitario") = DBNull.Value

                        ' Default tax rates are filled in only for status "N".
                        If edo_reg = "N" Then

                            txtcod = fila("Codigo").ToString

                            ' The product table name comes from dbmaestra through the active
                            ' 'eProduct' block and is looked up again for each row; the product is
                            ' matched by CLAVE with its quotes doubled.
                            dtTablaProducto = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;", [GLOBAL].CONFIG.SystemConnectionString)
                            dtProducto = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where num_doc > 0 and CLAVE = '{1}';", dtTablaProducto.Rows(0)("TAB_ENC").ToString.Trim, txtcod.Replace("'", "''")), [GLOBAL].CONFIG.SystemConnectionString)

                            If dtProducto IsNot Nothing AndAlso dtProducto.Rows.Count > 0 Then
                                'si NO tiene impuesto asignado entonces debe tomar la tasa de impuesto predeterminada
                                If fila("PorcIVA") = 0 Then
                                    ' A null product tax rate leaves PorcIVA at 0.
                                    If Not IsDBNull(dtProducto.Rows(0)("Impuesto")) Then
                                        fila("PorcIVA") = CDbl(dtProducto.Rows(0)("Impuesto").ToString)
                                    Else
                                        fila("PorcIVA") = 0
                                    End If
                                End If

                                ' IEPS follows the same rule, so only a zero rate is replaced: for
                                ' example, with a product IEPS of 8 the rate becomes 8, and with a
                                ' null IEPS it stays 0.
                                If fila("PorcIEPS") = 0 Then
                                    If Not IsDBNull(dtProducto.Rows(0)("IEPS")) Then
                                        fila("PorcIEPS") = CDbl(dtProducto.Rows(0)("IEPS").ToString)
                                    Else
                                        fila("PorcIEPS") = 0
                                    End If
                                End If

                            End If
                        End If

                    Next
                End If
            End If

            ' The requisition block runs only when CantSurtir is visible. For status "PS" it
            ' refreshes Existencia, Minimo and Maximo from exis_teoru, CantidadMinima and
            ' CantidadMaxima.
            If Not CFG.dtEnc Is Nothing AndAlso CFG.dtEnc.Rows.Count > 0 AndAlso CFG.dtEnc.Rows(0)("ID_REQ") = tpdoct Then

                Dim dgv As DataGridView = eBookForm.dgvdetail

                If dgv.Columns("CantSurtir").Visible Then
                    dgv.ColumnHeadersHeight = 33

                    dgv.AllowUserToAddRows = False
                    dgv.AllowUserToDeleteRows = False

                    If edo_reg = "PS" Then
                        Dim rs() As DataRow = CType(dgv.DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)

                        If rs IsNot Nothing AndAlso rs.Length > 0 Then
                            For Each fila As DataRow In rs
                                If fila("FolioProveedor").ToString = "0" Then fila("FolioProveedor") = DBNull.Value

                                txtcod = fila("Codigo").ToString
                                dtTablaProducto = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;", [GLOBAL].CONFIG.SystemConnectionString)
                                dtProducto = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where num_doc > 0 and CLAVE = '{1}';", dtTablaProducto.Rows(0)("TAB_ENC").ToString.Trim, txtcod.Replace("'", "''")), [GLOBAL].CONFIG.SystemConnectionString)

                                ' A row whose code matches no product keeps its earlier stock
                                ' values; null product values are written as 0.
                                If dtProducto IsNot Nothing AndAlso dtProducto.Rows.Count > 0 Then
                                    If Not IsDBNull(dtProducto.Rows(0)("exis_teoru")) Then
                                        fila("Existencia") = CDbl(dtProducto.Rows(0)("exis_teoru").ToString)
                                    Else
                                        fila("Existencia") = 0
                                    End If

                                    If Not IsDBNull(dtProducto.Rows(0)("CantidadMinima")) Then
                                        fila("Minimo") = CDbl(dtProducto.Rows(0)("CantidadMinima").ToString)
                                    Else
                                        fila("Minimo") = 0
                                    End If

                                    If Not IsDBNull(dtProducto.Rows(0)("CantidadMaxima")) Then
                                        fila("Maximo") = CDbl(dtProducto.Rows(0)("CantidadMaxima").ToString)
                                    Else
                                        fila("Maximo") = 0
                                    End If

                                End If
                            Next
                        End If
                    End If
                End If
            End If

            ' In the purchase-order block, status "F" shows the CantFaltante column, and every
            ' current row has a "0" supplier folio blanked.
            If Not CFG.dtEnc Is Nothing AndAlso CFG.dtEnc.Rows.Count > 0 AndAlso CFG.dtEnc.Rows(0)("ID_OC") = tpdoct Then

                Dim dgv As DataGridView = eBookForm.dgvdetail

                If edo_reg = "F" Then
                    dgv.Columns("CantFaltante").Visible = True
                    dgv.ColumnHeadersHeight = 33
                End If

                Dim rs() As DataRow = CType(dgv.DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)

                If rs IsNot Nothing AndAlso rs.Length > 0 Then
                    For Each fila As DataRow In rs
                        If fila("FolioProveedor").ToString = "0" Then fila("FolioProveedor") = DBNull.Value
                    Next
                End If

            End If

        Catch ex As Exception
            ' Errors are reported here the same way as in the receipt handlers.
            Windows.Forms.MessageBox.Show(String.Format("ComprasDisableEditControls: {0}", ex.Message))
        End Try
    End Sub

End Class
