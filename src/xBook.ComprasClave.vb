' Three shared validators check the current row of a purchasing document grid after an edit. Each
' one loads document 1 of the COM_Config_General book and compares the form's document type
' against the ID_REQ, ID_RC and ID_OC codes in its first header row to decide which rules apply.
' Compras_ValidaClave fills the description, tax rates and supplier price from the catalog table
' and rejects repeated item codes. The two quantity validators check for negative quantities and
' copy accepted values into sibling cells. The form arrives as Object, so its members
' (objDocumentUI, txtNumDoc, bookId) are resolved by late binding at run time.
Imports System.Data.SqlClient
Imports System.Data.OleDb


Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer.BeForeClass
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer.eBookClass


Imports LORVAVEX.MINETRA.CORE.eVia.Task.Component
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer.BeForeClass.eGalleryClass
Imports LORVAVEX.MINETRA.CORE.eVia.DirectPrinting.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer.BeForeClass.eBookClass



Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports LORVAVEX.PROCNASA.GLOBAL.LIBRARY
Imports LORVAVEX.PROCNASA.GLOBAL.LIBRARY.String
Imports LORVAVEX.PROCNASA.CryptoSrvr

Imports LORVAVEX.PROCNASA.Security
Imports System.Drawing.Printing
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.MINETRA.CORE.eVIA
Imports LORVAVEX.MINETRA.CORE.eVIA.Support

Imports LORVAVEX.MINETRA.CoreFoundation.Workflow


Partial Public Class xBook

#Region "xBOOK Compras"

    '-> ValidaClave
    Private Shared Function Compras_ValidaClave(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        ' Works on the grid's current row only. Returns True when the edit is accepted or cannot
        ' be checked, and False on a rejected code or a lookup error. Paths that set no result,
        ' such as a blank Codigo cell, a null objDocumentUI or an exception caught at the end,
        ' return the Boolean default False.
        Dim strCodigoArticulo As String
        Dim strDescripcion As String = ""
        Dim douPorcIVA As Double = 0
        Dim douPorcIEPS As Double = 0

        Dim dgvBook As DataGridView

        Dim strSQLQuery As String = ""

        Dim strTable_Enc As String = ""

        Dim objBookDoc As CLS_Book_Document
        Dim strTipoDocumento As String = ""

        ' A control that is not a DataGridView passes as valid, since none of the checks below can
        ' run without the grid.
        Try
            dgvBook = CType(ClaveControl, DataGridView)
        Catch ex As Exception
            Compras_ValidaClave = True : Exit Function
        End Try

        ' The configuration book is rebuilt on every call. Row 0 of dtEnc for document 1 supplies
        ' the ID_REQ, ID_RC and ID_OC codes that the chosen document type is compared against
        ' below.
        objBookDoc = New CLS_Book_Document(New CLS_Book().GetBook("COM_Config_General"))
        objBookDoc.SetNumDocto(1)

        strTipoDocumento = ClientForm.objDocumentUI.GetFieldValue("TipoDeDocumento").ToString().Trim

        ' An empty type or "0" counts as not captured. The function returns True after the notice,
        ' so this case is not reported as a failed validation.
        If (strTipoDocumento = "" Or strTipoDocumento = "0") Then
            MessageBox.Show("Primero debe capturar Tipo de Documento", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Compras_ValidaClave = True : Exit Function
        End If

        Try

            If Not String.IsNullOrEmpty(dgvBook.CurrentRow.Cells("Codigo").Value) AndAlso dgvBook.CurrentRow.Cells("Codigo").Value.ToString().Trim <> "" Then
                strCodigoArticulo = CStr(dgvBook.CurrentRow.Cells("Codigo").Value)  'Asigna el número de clave de cuenta.
                ' Apostrophes are doubled because the code is spliced into SQL literals in every
                ' catalog query below. strCodigoArticulo keeps the raw value for comparisons
                ' against other grid rows.
                Dim strCodigoSql As String = strCodigoArticulo.Replace("'", "''")


                If Not ClientForm.objDocumentUI Is Nothing Then


                    Dim strDocumento As String = ClientForm.objDocumentUI.GetFieldValue("Documento").ToString().Trim

                    ' The filter is a text expression over COM_TipoDocumento. Doubling quotes
                    ' keeps a type code that contains an apostrophe inside its literal.
                    Dim strFilter As String = String.Format("{0} = '{1}'", "TipoDeDocumento", strTipoDocumento.Replace("'", "''"))
                    Dim objDoctoProv As CLS_BookDataset = New CLS_BookDataset("COM_TipoDocumento", strFilter)

                    Try
                        ' A missing type row is turned into an exception so the local Catch shows
                        ' the filter used and returns False before row 0 is read below.
                        If objDoctoProv Is Nothing OrElse objDoctoProv.HeaderTable.Rows.Count <= 0 Then
                            Throw New Exception(String.Format("No fue posible encontrar el tipo Decimal documento {0}", strTipoDocumento))
                        End If
                    Catch ex As Exception
                        MsgBox(String.Format("Compras_ValidaClave. Error al obtener tipo de documento : {0} Filtro: {1}", ex.Message, strFilter))
                        Compras_ValidaClave = False : Exit Function
                    End Try

                    ' String.Compare with ignoreCase True matches the type codes regardless of
                    ' letter case. The three type checks are separate Ifs rather than an ElseIf
                    ' chain, so each branch is tested on its own.
                    If String.Compare(CStr(objDoctoProv.HeaderTable.Rows(0)("TipoDeDocumento")), CStr(objBookDoc.dtEnc.Rows(0)("ID_REQ")), True) = 0 Then

                        ' The header table name is found at run time: the first active eProduct
                        ' block with fol_init above 0 supplies TAB_ENC. If no row qualifies,
                        ' strTable_Enc is left unchanged for the queries that follow.
                        strSQLQuery = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"

                        Dim dtEnc = SqlHelper.ExecuteDatatable(strSQLQuery, CONFIG.SystemConnectionString)
                        If dtEnc IsNot Nothing AndAlso dtEnc.Rows.Count > 0 AndAlso dtEnc.Rows(0)("TAB_ENC").ToString().Trim() <> String.Empty Then
                            strTable_Enc = dtEnc.Rows(0)("TAB_ENC").ToString().Trim
                        End If

                        strSQLQuery = String.Format("select descripcion from " & strTable_Enc & " where num_doc > 0 and CLAVE = '{0}';", strCodigoSql)
                        strDescripcion = CStr(SqlHelper.ExecuteScalar(strSQLQuery, CONFIG.SystemConnectionString))
                        dgvBook.CurrentRow.Cells("descripcion").Value = strDescripcion
                        '--------------------------------------------------------------------------------------------------------------
                    End If

                    ' This branch also sets the catalog tax rates. isnull(...,0) turns a NULL
                    ' impuesto or ieps into 0, so CDbl always receives a number, and the rates go
                    ' to PorcIVA and PorcIEPS.
                    If String.Compare(CStr(objDoctoProv.HeaderTable.Rows(0)("TipoDeDocumento")), CStr(objBookDoc.dtEnc.Rows(0)("ID_RC")), True) = 0 Then

                        strSQLQuery = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"

                        Dim dtEnc = SqlHelper.ExecuteDatatable(strSQLQuery, CONFIG.SystemConnectionString)
                        If dtEnc IsNot Nothing AndAlso dtEnc.Rows.Count > 0 AndAlso dtEnc.Rows(0)("TAB_ENC").ToString().Trim() <> String.Empty Then
                            strTable_Enc = dtEnc.Rows(0)("TAB_ENC").ToString().Trim
                        End If

                        strSQLQuery = String.Format("select descripcion from " & strTable_Enc & " where num_doc > 0 and CLAVE = '{0}';", strCodigoSql)
                        strDescripcion = CStr(SqlHelper.ExecuteScalar(strSQLQuery, CONFIG.SystemConnectionString))
                        dgvBook.CurrentRow.Cells("descripcion").Value = strDescripcion
                        '--------------------------------------------------------------------------------------------------------------
                        strSQLQuery = String.Format("select isnull(impuesto,0) from " & strTable_Enc & " where num_doc > 0 and CLAVE = '{0}';", strCodigoSql)
                        douPorcIVA = CDbl(SqlHelper.ExecuteScalar(strSQLQuery, CONFIG.SystemConnectionString))
                        dgvBook.CurrentRow.Cells("PorcIVA").Value = douPorcIVA
                        '--------------------------------------------------------------------------------------------------------------
                        strSQLQuery = String.Format("select isnull(ieps,0) from " & strTable_Enc & " where num_doc > 0 and CLAVE = '{0}';", strCodigoSql)
                        douPorcIEPS = CDbl(SqlHelper.ExecuteScalar(strSQLQuery, CONFIG.SystemConnectionString))
                        dgvBook.CurrentRow.Cells("PorcIEPS").Value = douPorcIEPS
                    End If


                    '-->
                    If String.Compare(CStr(objDoctoProv.HeaderTable.Rows(0)("TipoDeDocumento")), CStr(objBookDoc.dtEnc.Rows(0)("ID_OC")), True) = 0 Then
                        ' The supplier key is needed because the unit price comes from that
                        ' supplier's price list. Without it the function returns False before any
                        ' cell of the row is filled.
                        Dim strClaveProveedor As String = ClientForm.objDocumentUI.GetFieldValue("ClaveProveedor").ToString().Trim

                        If (strClaveProveedor = "" Or strClaveProveedor = String.Empty) Then
                            MsgBox("Primero capturar RFC de Proveedor")
                            Compras_ValidaClave = False : Exit Function
                        End If

                        strSQLQuery = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"
                        Dim dtEnc = SqlHelper.ExecuteDatatable(strSQLQuery, CONFIG.SystemConnectionString)
                        If dtEnc IsNot Nothing AndAlso dtEnc.Rows.Count > 0 AndAlso dtEnc.Rows(0)("TAB_ENC").ToString().Trim() <> String.Empty Then
                            strTable_Enc = dtEnc.Rows(0)("TAB_ENC").ToString().Trim
                        End If


                        strSQLQuery = String.Format("select descripcion from " & strTable_Enc & " where num_doc > 0 and CLAVE = '{0}';", strCodigoSql)
                        strDescripcion = CStr(SqlHelper.ExecuteScalar(strSQLQuery, CONFIG.SystemConnectionString))
                        dgvBook.CurrentRow.Cells("descripcion").Value = strDescripcion

                        '--------------------------------------------------------------------------------------------------------------
                        'COM_ListaPrecios --> PrecioArticulo
                        Dim objListaPrecios As CLS_BookDataset = New CLS_BookDataset("COM_ListaPrecios", String.Concat("clavearticulo = '", strCodigoSql, "' and claveproveedor= '", strClaveProveedor.Replace("'", "''"), "'"))
                        ' Price-list rows are filtered on both item and supplier, and only the
                        ' first row's PrecioArticulo is used. With no match, PrecioUnitario keeps
                        ' whatever value it already held.
                        If Not objListaPrecios Is Nothing AndAlso objListaPrecios.HeaderTable.Rows.Count > 0 Then
                            dgvBook.CurrentRow.Cells("PrecioUnitario").Value = objListaPrecios.HeaderTable.Rows(0)("PrecioArticulo")
                        End If
                        '------
                        Dim documento As Integer = If(String.IsNullOrWhiteSpace(ClientForm.txtNumDoc.Text), 0, CInt(ClientForm.txtNumDoc.Text)) 'Contiene el numero de documento
                        ' A document number of 0, or an empty box, means there are no saved lines
                        ' to consult, so the catalog rate is used. Otherwise the saved line is
                        ' located through the book's detail table by NUM_DOC and the row's IdDet.
                        If documento = 0 Then
                            strSQLQuery = String.Format("select isnull(impuesto,0) from " & strTable_Enc & " where num_doc > 0 and CLAVE = '{0}';", strCodigoSql)
                            douPorcIVA = CDbl(SqlHelper.ExecuteScalar(strSQLQuery, CONFIG.SystemConnectionString))
                        Else
                            Dim strBookId As String = ClientForm.bookId.ToString()
                            Dim strDetalle As String = String.Empty

                            ' bookId selects the block directly by CVE_BLOQ to find its TAB_DET
                            ' detail table. If that lookup yields no usable table name, douPorcIVA
                            ' is never reassigned and keeps its initial 0, which is then written
                            ' to PorcIVA below.
                            strSQLQuery = String.Format("SELECT M.TAB_DET FROM DBMAESTRA M INNER JOIN DBCONF_BLOQ BLOQ ON M.CVE_BLOQ = BLOQ.CVE_BLOQ WHERE BLOQ.CVE_BLOQ = {0} AND BLOQ.ESTATUS = 'A' AND BLOQ.FOL_INIT > 0;", strBookId)
                            Dim dtDet = SqlHelper.ExecuteDatatable(strSQLQuery, CONFIG.SystemConnectionString)
                            If dtDet IsNot Nothing AndAlso dtDet.Rows.Count > 0 AndAlso dtDet.Rows(0)("TAB_DET").ToString().Trim() <> String.Empty Then
                                strDetalle = dtDet.Rows(0)("TAB_DET").ToString().Trim

                                Dim iddet As String = dgvBook.CurrentRow.Cells("IdDet").Value.ToString()
                                ' IdDet ties the grid row to its stored line. When no stored line
                                ' is found, for example for a row added since the last save, the
                                ' catalog rate is queried instead.
                                strSQLQuery = String.Format("SELECT CODIGO, PORCIVA FROM {0} WHERE IDDET > 0 AND NUM_DOC = {1} AND IDDET = '{2}'", strDetalle, documento, iddet.Replace("'", "''"))
                                Dim dtPartidaDoc As DataTable = SqlHelper.ExecuteDatatable(strSQLQuery, CONFIG.SystemConnectionString)
                                If Not dtPartidaDoc Is Nothing AndAlso dtPartidaDoc.Rows.Count > 0 Then
                                    Dim strCodigo As String = dtPartidaDoc.Rows(0)("CODIGO").ToString().Trim()
                                    If strCodigoArticulo = strCodigo Then
                                        ' The saved rate is kept only while the stored line still
                                        ' holds the same item code, so a later catalog rate change
                                        ' does not alter lines already saved with this document.
                                        ' Any other item takes the catalog rate.
                                        douPorcIVA = dtPartidaDoc.Rows(0)("PORCIVA").ToString().Trim()
                                    Else
                                        strSQLQuery = String.Format("select isnull(impuesto,0) from " & strTable_Enc & " where num_doc > 0 and CLAVE = '{0}';", strCodigoSql)
                                        douPorcIVA = CDbl(SqlHelper.ExecuteScalar(strSQLQuery, CONFIG.SystemConnectionString))
                                    End If
                                Else
                                    strSQLQuery = String.Format("select isnull(impuesto,0) from " & strTable_Enc & " where num_doc > 0 and CLAVE = '{0}';", strCodigoSql)
                                    douPorcIVA = CDbl(SqlHelper.ExecuteScalar(strSQLQuery, CONFIG.SystemConnectionString))
                                End If

                            End If

                        End If

                        ' All IVA paths merge here before PorcIVA is written. IEPS, by contrast,
                        ' is always read from the catalog, even for saved lines.
                        dgvBook.CurrentRow.Cells("PorcIVA").Value = douPorcIVA
                        '--------------------------------------------------------------------------------------------------------------
                        strSQLQuery = String.Format("select isnull(ieps,0) from " & strTable_Enc & " where num_doc > 0 and CLAVE = '{0}';", strCodigoSql)
                        douPorcIEPS = CDbl(SqlHelper.ExecuteScalar(strSQLQuery, CONFIG.SystemConnectionString))
                        dgvBook.CurrentRow.Cells("PorcIEPS").Value = douPorcIEPS
                    End If

                    ' DoctoOrigen decides, in the duplicate check, whether an ID_OC document may
                    ' repeat a code: any value other than "0" allows it.
                    Dim strCampo As String = ClientForm.objDocumentUI.GetFieldValue("DoctoOrigen").ToString().Trim
                    '->Revisa no duplicidad
                    Try
                        ' Every other row's Codigo is compared with the current one, and DBNull
                        ' cells are skipped. Example for ID_OC: code A sits on rows 0 and 2 and
                        ' row 2 is being edited. With DoctoOrigen "5" the function returns True at
                        ' once, which also skips the totals recalculation below. With DoctoOrigen
                        ' "0" the message is shown and False is returned. Other document types
                        ' always reject the repeat.
                        For Each rowBooK As DataGridViewRow In dgvBook.Rows
                            If rowBooK.Index = dgvBook.CurrentRow.Index Then Continue For
                            If Not IsDBNull(rowBooK.Cells("Codigo").Value) AndAlso rowBooK.Cells("Codigo").Value = strCodigoArticulo Then
                                ' *Modificación: 2015 SEPTIEMBRE 18 - Seleccionar partida del doc origen multiples veces -----------------------
                                If String.Compare(CStr(objDoctoProv.HeaderTable.Rows(0)("TipoDeDocumento")), CStr(objBookDoc.dtEnc.Rows(0)("ID_OC")), True) = 0 Then
                                    If strCampo <> "0" Then
                                        Compras_ValidaClave = True : Exit Function
                                    Else
                                        MsgBox(String.Format("Codigo de Articulo ya fue capturado : {0} ", strCodigoArticulo))
                                        Compras_ValidaClave = False : Exit Function
                                    End If
                                End If
                                '------------------------------------------------------------------------------------------------------------------------
                                MsgBox(String.Format("Codigo de Articulo ya fue capturado : {0} ", strCodigoArticulo))
                                Compras_ValidaClave = False : Exit Function
                            End If
                        Next
                    Catch ex As Exception
                        ' strSQLQuery here holds the last query run earlier in the method, since
                        ' the loop itself runs no SQL.
                        MsgBox(String.Format("Compras_ValidaClave. Error al buscar clave repetida : {0} sql: {1}", ex.Message, strSQLQuery))
                        Compras_ValidaClave = False : Exit Function
                    End Try
                    '------

                    If String.Compare(CStr(objDoctoProv.HeaderTable.Rows(0)("TipoDeDocumento")), CStr(objBookDoc.dtEnc.Rows(0)("ID_OC")), True) = 0 Then
                        Compras_ValidaTotalesDet(ClientForm, ClaveControl)
                    End If

                    If String.Compare(CStr(objDoctoProv.HeaderTable.Rows(0)("TipoDeDocumento")), CStr(objBookDoc.dtEnc.Rows(0)("ID_RC")), True) = 0 Then
                        Compras_ValidaTotalesDet(ClientForm, ClaveControl)
                    End If

                    Compras_ValidaClave = True : Exit Function

                Else
                    ' This branch sets no result, so the function returns False.
                    MessageBox.Show(String.Format("Compras_ValidaClave: {0}", "No se puede evaluar Valor Null"))
                End If

            End If

        Catch ex As Exception
            ' Any other exception ends here with the message and the last query text. No result is
            ' set, so False is returned.
            MsgBox(String.Format("Compras_ValidaClave. Error : {0}: {1}", ex.Message, strSQLQuery))
        End Try

    End Function

    ''' <summary>
    ''' Applies only to ID_RC documents. A negative CantAutCompra is rejected with False. A
    ''' non-negative one is copied to Cantidad when DoctoOrigen is "0". Other document types, or an
    ''' empty cell, return True.
    ''' </summary>
    Private Shared Function Compras_ValidaCantAutCompra(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean

        Dim dgvBook As DataGridView
        Try
            dgvBook = CType(ClaveControl, DataGridView)
        Catch ex As Exception
            Compras_ValidaCantAutCompra = True : Exit Function
        End Try

        Try
            Dim strTipoDocumento As String = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString().Trim() '--> Tipo de Documento Nuevo == Tipo De Documento, LA PRIMERA CUENTA. Y ASI EVITAR ERRORES POR EL TDC.

            Dim strCampo As String = ClientForm.objDocumentUI.GetFieldValue("DoctoOrigen").ToString().Trim

            Dim objBookDoc As CLS_Book_Document = New CLS_Book_Document(New CLS_Book().GetBook("COM_Config_General"))
            objBookDoc.SetNumDocto(1)

            ' The match uses = against the config cell, which is an Object, so it is resolved at
            ' run time. Unlike the String.Compare calls in Compras_ValidaClave, it is not told to
            ' ignore case.
            If (objBookDoc.dtEnc IsNot Nothing AndAlso objBookDoc.dtEnc.Rows.Count > 0 AndAlso objBookDoc.dtEnc.Rows(0)("ID_RC") = strTipoDocumento) Then

                If Not String.IsNullOrEmpty(dgvBook.CurrentRow.Cells("CantAutCompra").Value) AndAlso dgvBook.CurrentRow.Cells("CantAutCompra").Value.ToString().Trim <> "" Then

                    Dim fCantAutCompra As Double = 0
                    ' Minimo, Maximo and Existencia are converted before CantAutCompra is checked.
                    ' A value in any of them that CDbl cannot convert sends control to the Catch,
                    ' which sets no result and so returns False.
                    Dim fMin As Double = CDbl(dgvBook.CurrentRow.Cells("Minimo").Value)
                    Dim fMax As Double = CDbl(dgvBook.CurrentRow.Cells("Maximo").Value)
                    Dim fExist As Double = CDbl(dgvBook.CurrentRow.Cells("Existencia").Value)
                    fCantAutCompra = CDbl(dgvBook.CurrentRow.Cells("CantAutCompra").Value)
                    If fCantAutCompra < 0 Then
                        MsgBox("El campo Cant. Aut Compra no puede contener negativos.")
                        Compras_ValidaCantAutCompra = False : Exit Function
                    Else
                        ' When DoctoOrigen is anything other than "0", Cantidad is left as is and
                        ' only the sign check applies.
                        If strCampo = "0" Then dgvBook.CurrentRow.Cells("Cantidad").Value = fCantAutCompra
                    End If
                End If
            End If
            Compras_ValidaCantAutCompra = True

        Catch ex As Exception
            MsgBox(String.Format("Compras_ValidaCantidadAutComprar. Error : {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Applies only to ID_REQ documents, while the CantSurtir column is visible and both CantCompra
    ''' and Cantidad hold values. The stock checks only warn; the entered amount is copied to
    ''' CantReqCompra unless it is negative.
    ''' </summary>
    Private Shared Function Compras_ValidaCantidadAComprar(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean

        Dim dgvBook As DataGridView
        Try
            dgvBook = CType(ClaveControl, DataGridView)
        Catch ex As Exception
            Compras_ValidaCantidadAComprar = True : Exit Function
        End Try

        Try
            Dim strTipoDocumento As String = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString().Trim() '--> Tipo de Documento Nuevo == Tipo De Documento, LA PRIMERA CUENTA. Y ASI EVITAR ERRORES POR EL TDC.

            Dim objBookDoc As CLS_Book_Document = New CLS_Book_Document(New CLS_Book().GetBook("COM_Config_General"))
            objBookDoc.SetNumDocto(1)

            If (objBookDoc.dtEnc IsNot Nothing AndAlso objBookDoc.dtEnc.Rows.Count > 0 AndAlso objBookDoc.dtEnc.Rows(0)("ID_REQ") = strTipoDocumento) Then
                ' A hidden CantSurtir column skips the whole check, and the function returns True.
                If dgvBook.Columns("CantSurtir").Visible Then

                    '->Cant A Comprar | Cantidad
                    If Not String.IsNullOrEmpty(dgvBook.CurrentRow.Cells("CantCompra").Value) AndAlso dgvBook.CurrentRow.Cells("CantCompra").Value.ToString().Trim <> "" AndAlso Not String.IsNullOrEmpty(dgvBook.CurrentRow.Cells("Cantidad").Value) AndAlso dgvBook.CurrentRow.Cells("Cantidad").Value.ToString().Trim <> "" Then

                        Dim fCantCompra As Double = 0
                        Dim fCantSurtir As Double = 0
                        Dim fMin As Double = 0
                        Dim fMax As Double = 0
                        Dim fExist As Double = 0

                        fCantSurtir = CDbl(dgvBook.CurrentRow.Cells("CantSurtir").Value)

                        fExist = CDbl(dgvBook.CurrentRow.Cells("Existencia").Value)

                        fCantCompra = CDbl(dgvBook.CurrentRow.Cells("CantCompra").Value)

                        If fCantCompra < 0 Then
                            MsgBox("El campo Cant. A Comprar no puede contener negativos.")
                            Compras_ValidaCantidadAComprar = False : Exit Function
                        End If

                        fMin = CDbl(dgvBook.CurrentRow.Cells("Minimo").Value)
                        fMax = CDbl(dgvBook.CurrentRow.Cells("Maximo").Value)

                        ' Projected stock is CantCompra plus Existencia less CantSurtir, the
                        ' quantity still to supply. Example: Existencia 10, CantSurtir 4, Minimo
                        ' 20, Maximo 50. CantCompra 5 projects 11, below 20, so 14 is suggested.
                        ' CantCompra 50 projects 56, above 50, so 44 is suggested. A minimum or
                        ' maximum of 0 skips both warnings.
                        If (fMin > 0 AndAlso fMax > 0) Then

                            If fCantCompra + (fExist - fCantSurtir) < fMin Then
                                MsgBox("Se recomienda capturar " & (fMin - (fExist - fCantSurtir)).ToString() & " para alcanzar el stock mínimo")
                            End If

                            If fCantCompra + (fExist - fCantSurtir) > fMax Then
                                MsgBox("Se recomienda capturar " & (fMax - (fExist - fCantSurtir)).ToString() & " para no rebasar el stock máximo")
                            End If
                        End If

                        ' Written even after a warning, because the minimum and maximum checks
                        ' advise but do not reject.
                        dgvBook.CurrentRow.Cells("CantReqCompra").Value = fCantCompra
                    End If
                End If
            End If
            ' Also reached when the document type, the column's visibility or empty cells cause
            ' the checks to be skipped.
            Compras_ValidaCantidadAComprar = True

        Catch ex As Exception
            ' Errors such as a non-numeric cell land here. No result is set, so False is returned.
            MsgBox(String.Format("Compras_ValidaCantidadAComprar. Error : {0}", ex.Message))
        End Try
    End Function

#End Region

End Class
