' Checks the item code just typed into the current row of a DataGridView for three inventory
' documents: physical count, warehouse transfer and requisition. Each check casts the control to a
' grid, rejects a code already present in another row, then finds the active item master table
' through dbmaestra and dbconf_bloq and reads cost and theoretical stock from it to fill the
' price, stock and description cells. The physical-count check may ask the user for a price
' through CapturoCero. The requisition check also reads the document type and number from the
' form's objDocumentUI and passes the grid on to Inventarios_ValidaTotalesDet. Each returns False
' when the code is a duplicate or is not found in the master table.
Imports System.Web
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports LORVAVEX.Win32.Interop.Events
Imports LORVAVEX.PROCNASA.GLOBAL.CONSTANT
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Forms
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.SEG
Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class xBook
    ''' <summary>
    ''' Validates the Articulo cell of a physical-count grid that also has PrecioPromedio and
    ''' Existencia columns. A blank code, or no configured master table, skips the lookup and
    ''' returns True. An exception caught by the outer handler shows a message and falls off the
    ''' end, so the function returns the Boolean default, False.
    ''' </summary>
    Private Shared Function Inventarios_ValidaClaveInvFisico(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim grdPartidas As DataGridView
        Try
            ' A control that is not a DataGridView makes the cast throw, and the edit is passed
            ' through unchecked with True.
            grdPartidas = CType(ClaveControl, DataGridView)
        Catch ex As Exception
            Return True
        End Try
        Try
            ' Both tests must pass before anything is looked up. A code made only of spaces counts
            ' as blank, and the function returns True.
            If Not String.IsNullOrEmpty(CType(grdPartidas.CurrentRow.Cells("Articulo").Value, String)) AndAlso grdPartidas.CurrentRow.Cells("Articulo").Value.ToString.Trim <> "" Then
                Dim codigo As String = grdPartidas.CurrentRow.Cells("Articulo").Value
                Try
                    Dim unidades As Double = grdPartidas.CurrentRow.Cells("Unidades").Value
                Catch ex As Exception
                End Try
                Try
                    ' The current row is skipped by index so the code is not matched against
                    ' itself. Cells holding DBNull are ignored. For example, with rows "A1" and
                    ' "B2" already present, typing "A1" shows the message, empties the cell so the
                    ' user must retype, and returns False.
                    For Each row As DataGridViewRow In grdPartidas.Rows
                        If row.Index = grdPartidas.CurrentRow.Index Then Continue For
                        If IsDBNull(row.Cells("Articulo").Value) = False Then
                            If row.Cells("Articulo").Value = codigo Then
                                MsgBox(String.Format("Codigo de Articulo ya fue capturado : {0} ", codigo))
                                grdPartidas.CurrentRow.Cells("Articulo").Value = ""
                                Return False
                            End If
                        End If
                    Next
                Catch ex As Exception
                    MsgBox(String.Format("Inventarios_ValidaClaveInvFisico. Error al buscar clave repetida : {0}", ex.Message))
                    Return False
                End Try
                ' The master table name comes from tab_enc of the active 'eProduct' block with a
                ' positive fol_init. Only the first row returned is used.
                Dim tablanivel As DataTable = SqlHelper.ExecuteDatatable(
                                                                    "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;",
                                                                              [GLOBAL].CONFIG.SystemConnectionString)
                If tablanivel IsNot Nothing AndAlso tablanivel.Rows.Count > 0 AndAlso tablanivel.Rows(0)("TAB_ENC").ToString.Trim <> String.Empty Then
                    ' Single quotes in the code are doubled so it stays one SQL string literal:
                    ' O'Brien becomes 'O''Brien'. Only rows with num_doc > 0 are matched, and the
                    ' first match is taken.
                    Dim dtrows As DataTable = SqlHelper.ExecuteDatatable(
                                                String.Format(String.Concat("select isnull(Ult_Prec,0) as Ult_Prec, isnull(Exis_TeorC,0) as Exis_TeorC , isnull(Exis_TeorU,0) as Exis_TeorU",
                                                              " from ", tablanivel.Rows(0)("TAB_ENC").ToString.Trim, " where num_doc > 0 and CLAVE = '{0}';"), codigo.Replace("'", "''")),
                                                  [GLOBAL].CONFIG.SystemConnectionString)
                    If dtrows IsNot Nothing AndAlso dtrows.Rows.Count > 0 Then
                        Dim rowArticulo As DataRow = dtrows.Rows(0)
                        ' The price starts as Ult_Prec and is replaced by the average cost when
                        ' units are positive. For example, Exis_TeorC 1000 with Exis_TeorU 3 gives
                        ' 333.33333, rounded to 5 places.
                        grdPartidas.CurrentRow.Cells("PrecioPromedio").Value = CType(rowArticulo("Ult_Prec").ToString, Double)
                        If CType(rowArticulo("Exis_TeorU"), Double) > 0 Then
                            grdPartidas.CurrentRow.Cells("PrecioPromedio").Value = Math.Round((rowArticulo("Exis_TeorC") / rowArticulo("Exis_TeorU")), 5)
                        End If
                        ' A zero price, whether from Ult_Prec or from the average, makes the user
                        ' type one before the stock is copied into Existencia.
                        If grdPartidas.CurrentRow.Cells("PrecioPromedio").Value = 0 Then
                            CapturoCero(grdPartidas)

                        End If
                        grdPartidas.CurrentRow.Cells("Existencia").Value = rowArticulo("Exis_TeorU")
                    Else
                        ' A code with no master row returns False, but the cell keeps the typed
                        ' value.
                        Return False
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidaClaveInvFisico. Error : {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Asks for a price again, through recursion, until a positive number is entered. The dialog
    ''' opens with the current price. Leaving the box empty, which is also what InputBox returns on
    ''' Cancel, asks again. Text that is not a number makes the CType conversion throw, and the
    ''' exception reaches the caller's handler.
    ''' </summary>
    Private Shared Sub CapturoCero(ByVal grd As DataGridView)
        Dim precio As String = InputBox("Precio Promedio o Existencia es 0 favor de capturar precio promedio: ", "Precio Promedio", grd.CurrentRow.Cells("PrecioPromedio").Value)
        If precio = "" Then
            MsgBox("El precio promedio no puede ser vacio")
            CapturoCero(grd)
        Else
            Dim dblprecio = CType(precio, Double)
            If dblprecio <= 0 Then
                MsgBox("El precio promedio no puede ser 0")
                CapturoCero(grd)
            Else
                grd.CurrentRow.Cells("PrecioPromedio").Value = dblprecio
            End If
        End If
    End Sub
    ''' <summary>
    ''' Validates the Articulo cell of a transfer grid. It uses the same duplicate scan and
    ''' master-table lookup as the physical-count check, but it also fills Descripcion and accepts
    ''' only articles with positive theoretical stock.
    ''' </summary>
    Private Shared Function Inventarios_ValidaClaveTraspaso(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim grdPartidas As DataGridView
        Try
            grdPartidas = CType(ClaveControl, DataGridView)
        Catch ex As Exception
            Return True
        End Try
        Try
            If Not String.IsNullOrEmpty(CType(grdPartidas.CurrentRow.Cells("Articulo").Value, String)) AndAlso grdPartidas.CurrentRow.Cells("Articulo").Value.ToString.Trim <> "" Then
                Dim codigo As String = grdPartidas.CurrentRow.Cells("Articulo").Value

                Try
                    For Each row As DataGridViewRow In grdPartidas.Rows
                        If row.Index = grdPartidas.CurrentRow.Index Then Continue For
                        If IsDBNull(row.Cells("Articulo").Value) = False Then
                            If row.Cells("Articulo").Value = codigo Then
                                MsgBox(String.Format("Codigo de Articulo ya fue capturado : {0} ", codigo))
                                grdPartidas.CurrentRow.Cells("Articulo").Value = ""
                                Return False
                            End If
                        End If
                    Next
                Catch ex As Exception
                    MsgBox(String.Format("Inventarios_ValidaClaveTraspaso. Error al buscar clave repetida : {0}", ex.Message))
                    Return False
                End Try
                Dim tablanivel As DataTable = SqlHelper.ExecuteDatatable(
                                                                    "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;",
                                                                              [GLOBAL].CONFIG.SystemConnectionString)
                If tablanivel IsNot Nothing AndAlso tablanivel.Rows.Count > 0 AndAlso tablanivel.Rows(0)("TAB_ENC").ToString.Trim <> String.Empty Then
                    Dim dtrows As DataTable = SqlHelper.ExecuteDatatable(
                                                String.Format(String.Concat("select isnull(Exis_TeorC,0) as Exis_TeorC , isnull(Exis_TeorU,0) as Exis_TeorU, Descripcion",
                                                              " from ", tablanivel.Rows(0)("TAB_ENC").ToString.Trim, " where num_doc > 0 and CLAVE = '{0}';"), codigo.Replace("'", "''")),
                                                  [GLOBAL].CONFIG.SystemConnectionString)
                    If dtrows IsNot Nothing AndAlso dtrows.Rows.Count > 0 Then
                        Dim rowArticulo As DataRow = dtrows.Rows(0)
                        ' Zero or negative stock is reported together with the stock value and the
                        ' code is rejected. The cell is not cleared.
                        If rowArticulo("Exis_TeorU") > 0 Then
                            grdPartidas.CurrentRow.Cells("Descripcion").Value = rowArticulo("Descripcion")
                            grdPartidas.CurrentRow.Cells("PrecioPromedio").Value = Math.Round((rowArticulo("Exis_TeorC") / rowArticulo("Exis_TeorU")), 5)
                            ' Adds up the Unidades already placed on transfer lines whose header
                            ' has num_doc > 0 and Estatus 0. Existencia then shows the stock still
                            ' free to move: 50 units with 12 pending gives 38. Because of the
                            ' GROUP BY, an article with no pending lines yields no row rather than
                            ' 0.
                            Dim newExistencia As Double = CType(SqlHelper.ExecuteScalar(String.Format("Select sum(ISNULL(td.Unidades, 0)) from {0} td inner join {1} te On td.CVE_ENC = te.CVE_ENC where te.num_doc>0 And td.Articulo= '{2}' and te.Estatus=0 group by td.Articulo", "INV_TraspasoAlmacenDET", "INV_TraspasoAlmacenENC", codigo.Replace("'", "''")), [GLOBAL].CONFIG.SystemConnectionString), Double)
                            grdPartidas.CurrentRow.Cells("Existencia").Value = (rowArticulo("Exis_TeorU") - newExistencia)
                        Else
                            MsgBox(String.Format("Codigo de Articulo:  {0} Existencia: {1}", codigo, rowArticulo("Exis_TeorU").ToString))
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidaClaveTraspaso. Error : {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Validates the Codigo cell of a requisition grid, which uses Cantidad, descripcion and
    ''' PrecioUnitario. ClientForm is typed as Object, so objDocumentUI is reached through late
    ''' binding. A blank code, or a form without objDocumentUI, reaches End Function and returns
    ''' False.
    ''' </summary>
    Private Shared Function Inventarios_ValidaClaveRequisicion(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim grdPartidas As DataGridView
        Dim Descripcion As String = ""
        Dim Tipodedocumento As String
        Dim TipodedocumentoEntradaSalida As String
        Dim Documento As String
        Dim sqlCmd As String = ""
        Dim tablaNivel As String = ""

        Try
            grdPartidas = CType(ClaveControl, DataGridView)
        Catch ex As Exception
            Return True
        End Try

        Dim objBLL_Book_Document As New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("INV_Config_General"))
        objBLL_Book_Document.SetNumDocto(1)

        ' With no document type set, the edit is let through with True, so the code stays
        ' unchecked. A form with no objDocumentUI goes on to the message below.
        Dim strTipodocumento As String = If(ClientForm.objDocumentUI Is Nothing, "", ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim)
        If ClientForm.objDocumentUI IsNot Nothing AndAlso (strTipodocumento = "" Or strTipodocumento = "0") Then
            MessageBox.Show("Primero debe capturar Tipo de Documento", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Return True
        End If
        Try
            If Not String.IsNullOrEmpty(CType(grdPartidas.CurrentRow.Cells("Codigo").Value, String)) AndAlso grdPartidas.CurrentRow.Cells("Codigo").Value.ToString.Trim <> "" Then
                Dim codigo As String = grdPartidas.CurrentRow.Cells("Codigo").Value
                Try
                    Dim unidades As Double = grdPartidas.CurrentRow.Cells("Cantidad").Value
                Catch ex As Exception
                End Try
                If ClientForm.objDocumentUI Is Nothing Then
                    MessageBox.Show(String.Format("Inventarios_ValidaClaveRequisicion: {0}", "No se puede evaluar Valor Null"))
                Else

                    ' A blank document number becomes "0" so it still parses as a number in the
                    ' next steps.
                    Tipodedocumento = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim
                    Documento = ClientForm.objDocumentUI.GetFieldValue("Documento").ToString.Trim
                    If Documento = "" Then
                        Documento = "0"
                    End If
                    ' Both values are inserted into SQL without quotes, so they are first
                    ' rewritten as invariant numerals. A value that is not numeric throws here and
                    ' goes to the outer handler.
                    Tipodedocumento = ComoLiteralNumerico(Tipodedocumento)
                    Documento = ComoLiteralNumerico(Documento)
                    Dim filtro As String = String.Format("{0} = {1}", "TipodeDocumento", Tipodedocumento)
                    ' Reads the document type's row from INV_TipoDocumento. If no row matches,
                    ' Rows(0) throws, and the code is rejected with a message that includes the
                    ' filter used.
                    Dim objBookDataSet = New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("INV_TipoDocumento", filtro)
                    Try
                        TipodedocumentoEntradaSalida = CType(objBookDataSet.HeaderTable.Rows(0)("EntradaSalida"), String)
                    Catch ex As Exception
                        MsgBox(String.Format("Inventarios_ValidaClaveRequisicion. Error al obtener tipo de documento : {0} Filtro: {1}", ex.Message, filtro))
                        Return False
                    End Try

                    ' Uses the same master-table source as the other two checks. tablaNivel is
                    ' used to build every query that follows.
                    sqlCmd = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"
                    Dim dttablanivel As DataTable = SqlHelper.ExecuteDatatable(sqlCmd, [GLOBAL].CONFIG.SystemConnectionString)
                    If dttablanivel IsNot Nothing AndAlso dttablanivel.Rows.Count > 0 AndAlso dttablanivel.Rows(0)("TAB_ENC").ToString.Trim <> String.Empty Then
                        tablaNivel = dttablanivel.Rows(0)("TAB_ENC").ToString.Trim
                    End If

                    ' Reads the quantity already stored for this code on the same document number
                    ' and document type.
                    sqlCmd = String.Format("SELECT isnull(INV_DOCUMENTOGENERALDET.Cantidad,0) as cantidad " & _
                                           " FROM INV_DOCUMENTOGENERALENC INNER JOIN " & _
                                           " INV_DOCUMENTOGENERALDET ON INV_DOCUMENTOGENERALENC.CVE_ENC = INV_DOCUMENTOGENERALDET.CVE_ENC " & _
                                           " WHERE(INV_DOCUMENTOGENERALENC.Documento = {0}) " & _
                                           " and INV_DOCUMENTOGENERALDET.codigo = '{1}' " & _
                                           " AND INV_DOCUMENTOGENERALENC.TIPODEDOCUMENTO = {2} ", Documento, codigo.Replace("'", "''"), Tipodedocumento)
                    Dim Cantidad_anterior As Double = SqlHelper.ExecuteScalar(sqlCmd, [GLOBAL].CONFIG.SystemConnectionString)

                    sqlCmd = String.Format("select isnull(Exis_TeorU,0) as Exis_TeorU from " & tablaNivel & " where num_doc > 0 and CLAVE = '{0}';", codigo.Replace("'", "''"))
                    Dim Existencia As Double = SqlHelper.ExecuteScalar(sqlCmd, [GLOBAL].CONFIG.SystemConnectionString)

                    sqlCmd = String.Format("select descripcion from " & tablaNivel & " where num_doc > 0 and CLAVE = '{0}';", codigo.Replace("'", "''"))
                    Descripcion = SqlHelper.ExecuteScalar(sqlCmd, [GLOBAL].CONFIG.SystemConnectionString)
                    ' The description is written before the duplicate scan. So a repeated code
                    ' still gets its description filled, and unlike the other checks its cell is
                    ' not emptied.
                    grdPartidas.CurrentRow.Cells("descripcion").Value = Descripcion
                    Try
                        For Each row As DataGridViewRow In grdPartidas.Rows
                            If row.Index = grdPartidas.CurrentRow.Index Then Continue For
                            If IsDBNull(row.Cells("Codigo").Value) = False Then
                                If row.Cells("Codigo").Value = codigo Then
                                    MsgBox(String.Format("Codigo de Articulo ya fue capturado : {0} ", codigo))
                                    Return False
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        MsgBox(String.Format("Inventarios_ValidaClaveRequisicion. Error al buscar clave repetida : {0} sql: {1}", ex.Message, sqlCmd))
                        Return False
                    End Try

                    sqlCmd = String.Format("select * from " & tablaNivel & " where num_doc > 0 and CLAVE = '{0}';", codigo.Replace("'", "''"))
                    Dim dtrows As DataTable = SqlHelper.ExecuteDatatable(sqlCmd, [GLOBAL].CONFIG.SystemConnectionString)

                    If Not dtrows Is Nothing AndAlso dtrows.Rows.Count > 0 Then

                        Dim rowArticulo As DataRow = dtrows.Rows(0)
                        ' Uses the average cost Exis_TeorC / Exis_TeorU when units are positive,
                        ' and Ult_Prec otherwise, rounded to 5 places in both cases. Either branch
                        ' then passes the same form and grid to Inventarios_ValidaTotalesDet.
                        If CDbl(rowArticulo("Exis_TeorU")) > 0 Then

                            grdPartidas.CurrentRow.Cells("PrecioUnitario").Value = Math.Round(CDbl(rowArticulo("Exis_TeorC")) / CDbl(rowArticulo("Exis_TeorU")), 5)
                            Inventarios_ValidaTotalesDet(ClientForm, ClaveControl)

                        Else
                            grdPartidas.CurrentRow.Cells("PrecioUnitario").Value = Math.Round(CDbl(rowArticulo("Ult_Prec")), 5)
                            Inventarios_ValidaTotalesDet(ClientForm, ClaveControl)
                        End If

                    Else
                        ' A code with no master row is rejected without clearing the cell.
                        Return False
                    End If
                    Return True
                End If
            End If


        Catch ex As Exception

            ' The message includes the last SQL text built, which shows which step failed. The
            ' function then returns False.
            MsgBox(String.Format("Inventarios_ValidaClaveRequisicion. Error : {0}: {1}", ex.Message, sqlCmd))

        End Try

    End Function

    ''' <summary>
    ''' Parses with NumberStyles.Number under the invariant culture, which allows surrounding
    ''' spaces, a sign, '.' as the decimal point and ',' as group separators. It then writes the
    ''' value back out in the same culture, so "1,234.50" becomes "1234.50". Input outside those
    ''' forms throws FormatException, and values beyond Decimal's range throw OverflowException.
    ''' </summary>
    Private Shared Function ComoLiteralNumerico(ByVal valor As String) As String
        Return Decimal.Parse(valor, NumberStyles.Number, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

End Class
