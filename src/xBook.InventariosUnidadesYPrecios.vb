Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Partial Public Class xBook



    '************************************************************
    'Inventarios_ValidaUnidadSalida
    '************************************************************
    Public Shared Function Inventarios_ValidaUnidadSalida(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean


        Dim dgv As DataGridView
        Dim strTipoDoctoE, strDocumento As String
        Dim nombreTabla As String = ""

        Dim MiTipoDoctoEntradaSalida, MiCodigo As String
        ' Assigning the Object to a DataGridView variable fails for any other kind of control, and
        ' that case accepts the edit without checking stock.
        Try
            dgv = ClaveControl
        Catch ex As Exception
            Return True
        End Try

        ' Stock is checked only when both Cantidad and Codigo hold non-blank values. A row missing
        ' either one falls through to the final Return True.
        If Not String.IsNullOrEmpty(dgv.CurrentRow.Cells("Cantidad").Value) Then
            If dgv.CurrentRow.Cells("Cantidad").Value.ToString.Trim <> "" Then
                If Not String.IsNullOrEmpty(dgv.CurrentRow.Cells("Codigo").Value) Then
                    If dgv.CurrentRow.Cells("Codigo").Value.ToString.Trim <> "" Then
                        ' Loads configuration document number 1 of the INV_Config_General book.
                        ' Its ID_SC value decides which document type gets the stock check below.
                        Dim objConfig As New CLS_Book_Document(New CLS_Book().GetBook("INV_Config_General"))
                        objConfig.SetNumDocto(1)
                        Dim strTipodeDocumento As String = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim
                        ' Without a document type there is nothing to look up, so the row is
                        ' accepted after the message. When called from
                        ' Inventarios_ValidaTotalesDet, that caller then shows the same message
                        ' again and leaves the totals unchanged.
                        If strTipodeDocumento = "" Or strTipodeDocumento = "0" Then
                            MessageBox.Show("Primero debe capturar Tipo de Documento", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return True
                        End If
                        Try
                            strTipoDoctoE = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim
                            strDocumento = ClientForm.objDocumentUI.GetFieldValue("Documento").ToString.Trim
                            ' A document without a number becomes "0", so the unquoted comparison
                            ' in the quantity query stays well formed.
                            If strDocumento = "" Then strDocumento = "0"
                            ' Builds a filter such as "TipodeDocumento = 7". The type is inserted
                            ' without quotes, so it is compared as a number.
                            Dim strFiltroConfigtipodoc As String = String.Format("{0} = {1}", "TipodeDocumento", strTipoDoctoE)

                            Try
                                ' When no document type row matches, Rows(0) throws, and the catch
                                ' reports the filter and rejects the edit.
                                MiTipoDoctoEntradaSalida = New CLS_BookDataset("INV_TipoDocumento", strFiltroConfigtipodoc).HeaderTable.Rows(0).Item("EntradaSalida")
                            Catch ex As Exception
                                MsgBox($"Inventarios_ValidaUnidadSalida. Error al obtener tipo de documento : {ex.Message} Filtro: {strFiltroConfigtipodoc}")
                                Return False
                            End Try

                            ' Only output documents ("S") are checked. Every other EntradaSalida
                            ' value reaches the Return True after this block.
                            If MiTipoDoctoEntradaSalida.ToUpper = "S" Then

                                '4. Un impide capturar salidas para los documentos predeterminados de 'Sistema de Compras' y unicamente permite que se capturen salidas de los documentos manuales
                                Dim intSC As Integer = objConfig.dtEnc.Rows(0).Item("ID_SC")
                                ' The stock check applies only when the document type equals the
                                ' configured ID_SC. Output documents of any other type are
                                ' accepted in the Else branch. A String is compared with an
                                ' Integer here, so the comparison is numeric.
                                If strTipoDoctoE = intSC Then
                                    '5. El campo [Codigo del artículo] será igual a la Clave del artículo
                                    If Not String.IsNullOrEmpty(dgv.CurrentRow.Cells("Cantidad").Value) Then

                                        If dgv.CurrentRow.Cells("Cantidad").Value.ToString.Trim <> "" Then
                                            MiCodigo = dgv.CurrentRow.Cells("Codigo").Value
                                            Dim dt As New DataTable
                                            ' Finds the product master table from the active
                                            ' eProduct block. If the query returns no usable name,
                                            ' nombreTabla stays empty. The name is then placed
                                            ' directly into the stock query.
                                            Dim StrSQL As String = $"select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"
                                            dt = SqlHelper.ExecuteDatatable(StrSQL, [GLOBAL].CONFIG.SystemConnectionString)
                                            If dt IsNot Nothing Then
                                                If dt.Rows.Count > 0 Then
                                                    If Not dt.Rows(0).Item("TAB_ENC").ToString.Trim = String.Empty Then
                                                        nombreTabla = dt.Rows(0).Item("TAB_ENC").ToString.Trim
                                                    End If
                                                End If
                                            End If
                                            'Obtener Existencia
                                            StrSQL = $"SELECT isnull(INV_DOCUMENTOGENERALDET.Cantidad,0) as cantidad " &
                                                     $" FROM INV_DOCUMENTOGENERALENC" &
                                                     $" INNER JOIN  INV_DOCUMENTOGENERALDET" &
                                                     $" ON INV_DOCUMENTOGENERALENC.CVE_ENC = INV_DOCUMENTOGENERALDET.CVE_ENC " &
                                                     $" WHERE(INV_DOCUMENTOGENERALENC.Documento = {strDocumento}) " &
                                                     $" and INV_DOCUMENTOGENERALDET.codigo = '{MiCodigo.Replace("'", "''")}' " &
                                                     $" AND INV_DOCUMENTOGENERALENC.TIPODEDOCUMENTO = {strTipoDoctoE} "
                                            ' Adds the quantity this same document already holds
                                            ' for the code. The limit becomes theoretical stock
                                            ' plus the units already on this document.
                                            Dim dblCantidadDocumento As Double = CType(SqlHelper.ExecuteScalar(StrSQL, [GLOBAL].CONFIG.SystemConnectionString), Double)


                                            ' Reads the theoretical units for the code, using only
                                            ' rows with num_doc greater than zero. Apostrophes in
                                            ' the code are doubled so they stay inside the quoted
                                            ' literal.
                                            StrSQL = $"select isnull(Exis_TeorU,0) as Exis_TeorU from {nombreTabla} where num_doc > 0 and CLAVE = '{MiCodigo.Replace("'", "''")}';"
                                            Dim dblExistencia As Double = SqlHelper.ExecuteScalar(StrSQL, [GLOBAL].CONFIG.SystemConnectionString)
                                            ' Both sides are rounded to four decimals before they
                                            ' are compared. For example, stock 10 plus 4 already
                                            ' on the document allows up to 14. Entering 15 shows
                                            ' "Solo puede dar salida a 14 unidades.", writes 14
                                            ' into Cantidad and rejects the edit.
                                            If Math.Round(CDbl(dgv.CurrentRow.Cells("Cantidad").Value), 4) > Math.Round((dblExistencia + dblCantidadDocumento), 4) Then
                                                MsgBox($"Solo puede dar salida a {Math.Round(dblExistencia + dblCantidadDocumento, 4)} unidades.")
                                                ' The cell receives the unrounded limit, while the
                                                ' message shows the rounded one.
                                                dgv.CurrentRow.Cells("Cantidad").Value = dblExistencia + dblCantidadDocumento
                                                Return False
                                            Else
                                                Return True
                                            End If
                                        End If
                                    End If
                                    ' Reached only when Cantidad turns blank in the inner
                                    ' re-check, and the row is then accepted.
                                    Return True
                                Else
                                    Return True
                                End If
                            End If

                            Return True
                        Catch ex As Exception
                            ' Any failure in the lookups, queries or conversions after the
                            ' document type check is reported, and the edit is rejected.
                            MsgBox($"Inventarios_ValidaUnidadSalida. Error : {ex.Message}")
                            Return False
                        End Try
                    End If
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks a transfer row against its own Existencia cell. No database lookup is made.
    ''' </summary>
    Private Shared Function Inventarios_ValidaUnidadTraspaso(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean

        Dim dgv As DataGridView
        Dim mValor As Double

        Dim dblExistencia As Double
        Try
            dgv = ClaveControl
        Catch ex As Exception
            Return True
        End Try
        Try
            ' A blank Unidades cell accepts the row. A value that cannot be converted lands in the
            ' catch, which shows a message, and the function then returns False.
            If Not String.IsNullOrEmpty(dgv.CurrentRow.Cells("Unidades").Value) Then
                If dgv.CurrentRow.Cells("Unidades").Value.ToString.Trim <> "" Then
                    mValor = dgv.CurrentRow.Cells("Unidades").Value
                    dblExistencia = dgv.CurrentRow.Cells("Existencia").Value
                    ' Both values are rounded to four decimals first. So Unidades 5.00004 against
                    ' Existencia 5 passes, while 5.0001 is rejected.
                    If Math.Round(mValor, 4) > Math.Round(dblExistencia, 4) Then
                        MsgBox($"Solo puede traspasar {Math.Round(dblExistencia, 4)} unidades.")
                        Return False
                    End If
                    Return True
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox($"Inventarios_ValidaClaveTraspaso. Error : {ex.Message}")
        End Try

        Return False
    End Function


    '************************************************************
    'Inventarios_ValidaPrecioMinimoYMaximo
    '************************************************************
    Private Shared Function Inventarios_ValidaPrecioMinimoYMaximo(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        ' Asks for confirmation when an entry document's unit price lies outside the product's
        ' PrecioMinimo to PrecioMaximo range. The user's Yes or No becomes the result. Prices
        ' inside the range are accepted, and so are other document types and codes missing from
        ' the product table.
        Dim strTipoDoctoE As String
        Dim PrecioMinimo As Double, PrecioMaximo As Double
        Dim mClave As String
        Dim dt As DataTable
        Dim dtTabEnc As DataTable
        Dim dr As DataRow
        Dim MiTipoDoctoEntradaSalida As String

        Dim dgv As DataGridView
        Try

            dgv = ClaveControl
        Catch ex As Exception
            Return True
        End Try
        ' A code that cannot be read as a String accepts the row.
        Try
            mClave = dgv.CurrentRow.Cells("Codigo").Value
        Catch ex As Exception
            Return True
        End Try

        ' Without a document UI nothing is validated, and the row is accepted.
        If Not ClientForm.objDocumentUI Is Nothing Then
            'Validar Precio Mínimo y Máximo

            Dim MensajeError As String = ""

            strTipoDoctoE = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim

            Try
                Dim strFiltroConfigtipodoc As String = String.Format("{0} = {1}", "TipodeDocumento", strTipoDoctoE)
                MiTipoDoctoEntradaSalida = New CLS_BookDataset("INV_TipoDocumento", strFiltroConfigtipodoc).HeaderTable.Rows(0).Item("EntradaSalida")
            Catch ex As Exception
                MsgBox($"Inventarios_ValidaPrecioU. Error al obtener tipo de documento : {ex.Message} SQL: {MensajeError}")
                Return False
            End Try

            ' Only entry documents ("E") compare prices. Every other type skips to the final
            ' Return True.
            If MiTipoDoctoEntradaSalida.ToUpper.Trim = "E" Then
                MensajeError = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"

                dtTabEnc = SqlHelper.ExecuteDatatable(MensajeError, [GLOBAL].CONFIG.SystemConnectionString)

                ' If(mClave, "") turns a Nothing code into an empty one before apostrophes are
                ' doubled. The table name comes from the first row of the eProduct lookup.
                MensajeError = $"select * from {dtTabEnc.Rows(0).Item("TAB_ENC").ToString.Trim} where num_doc > 0 and CLAVE = '{If(mClave, "").Replace("'", "''")}';"

                dt = SqlHelper.ExecuteDatatable(MensajeError, [GLOBAL].CONFIG.SystemConnectionString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then

                        Try
                            Dim dbPrecioU As Double
                            dr = dt.Rows(0)
                            dbPrecioU = dgv.CurrentRow.Cells("PrecioUnitario").Value
                            ' Both limits pass through ToString. A null column gives an empty
                            ' string whose conversion throws, so the catch only shows a message
                            ' and the row is accepted.
                            PrecioMinimo = CType(dr("PrecioMinimo").ToString, Double)
                            PrecioMaximo = CType(dr("PrecioMaximo").ToString, Double)

                            ' For example, with limits 10 and 20, a price of 25 asks about the
                            ' maximum, and a price of 5 asks about the minimum.
                            If dbPrecioU < PrecioMinimo Or dbPrecioU > PrecioMaximo Then
                                If dbPrecioU < PrecioMinimo Then
                                    Return (MsgBox($"Precio menor que el mínimo definido: {PrecioMinimo.ToString} ¿Continuar? S/N", MsgBoxStyle.YesNo) = MsgBoxResult.Yes)
                                Else
                                    Return (MsgBox($"Precio mayor que el máximo definido: {PrecioMaximo.ToString} ¿Continuar? S/N", MsgBoxStyle.YesNo) = MsgBoxResult.Yes)
                                End If
                            End If


                        Catch ex As Exception
                            MsgBox("Error al determinar el rango de precios para este artículo. Error" + ex.Message)
                        End Try

                    End If
                End If

            End If
        End If
        ' A price within the range, or a document that is not an entry, is accepted.
        Return True
    End Function

    ''' <summary>
    ''' Takes only the form and returns False on every call. Inventarios_ValidaPrecioU returns this
    ''' value when a user whose level is not 1 confirms an out-of-range price.
    ''' </summary>
    Private Shared Function ClaveCorrecta(ByVal ClientForm As Object) As Boolean


        Return False
    End Function

    ''' <summary>
    ''' Runs up to three checks on the current row's price: optional minimum and maximum limits for
    ''' entry documents, the presence of the code in the product table, and a tolerance against the
    ''' reference cost for entry documents. Inventarios_ValidaTotalesDet stops before recalculating
    ''' anything when this returns False.
    ''' </summary>
    Private Shared Function Inventarios_ValidaPrecioU(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim PrecioMinimo As Double, PrecioMaximo As Double

        Dim strTipoDoctoE As String
        Dim mClave As String
        Dim dt As DataTable
        Dim dtTabEnc As DataTable
        Dim dr As DataRow
        Dim ultPrecio As Double, MiTipoDoctoEntradaSalida As String

        Dim dgv As DataGridView
        Try

            dgv = ClaveControl
        Catch ex As Exception
            Return True
        End Try

        Try
            mClave = dgv.CurrentRow.Cells("Codigo").Value
        Catch ex As Exception
            Return True
        End Try

        Try
            ' A blank or null code skips every check, shows the "Valor Null" message and ends with
            ' False.
            If Not String.IsNullOrEmpty(dgv.CurrentRow.Cells("Codigo").Value) AndAlso dgv.CurrentRow.Cells("Codigo").Value.ToString.Trim <> "" Then
                Try
                    Dim MiCantidad As Double = dgv.CurrentRow.Cells("Cantidad").Value
                Catch ex As Exception

                End Try
                If Not ClientForm.objDocumentUI Is Nothing Then
                    'Validar Precio Mínimo y Máximo

                    Dim MensajeError As String = ""

                    strTipoDoctoE = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim

                    Try
                        Dim strFiltroConfigtipodoc As String = String.Format("{0} = {1}", "TipodeDocumento", strTipoDoctoE)
                        ' A document type with no matching configuration row rejects the edit.
                        MiTipoDoctoEntradaSalida = New CLS_BookDataset("INV_TipoDocumento", strFiltroConfigtipodoc).HeaderTable.Rows(0).Item("EntradaSalida")
                    Catch ex As Exception
                        MsgBox($"Inventarios_ValidaPrecioU. Error al obtener tipo de documento : {ex.Message} SQL: {MensajeError}")
                        Return False
                    End Try

                    If MiTipoDoctoEntradaSalida IsNot Nothing Then
                        If MiTipoDoctoEntradaSalida.ToUpper.Trim = "E" Then
                            Dim objConfig As New CLS_Book_Document(New CLS_Book().GetBook("INV_Config_General"))
                            objConfig.SetNumDocto(1)
                            ' The limits are enforced only when the general configuration flag
                            ' TopeDePrecios is "S".
                            If objConfig.dtEnc.Rows(0).Item("TopeDePrecios") = "S" Then


                                MensajeError = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"

                                dtTabEnc = SqlHelper.ExecuteDatatable(MensajeError, [GLOBAL].CONFIG.SystemConnectionString)

                                MensajeError = $"select * from {dtTabEnc.Rows(0).Item("TAB_ENC").ToString.Trim} where num_doc > 0 and CLAVE = '{mClave.Replace("'", "''")}';"

                                dt = SqlHelper.ExecuteDatatable(MensajeError, [GLOBAL].CONFIG.SystemConnectionString)
                                If dt IsNot Nothing Then
                                    If dt.Rows.Count > 0 Then

                                        Try
                                            Dim dbPrecioU As Double
                                            ' A null maximum sets no upper bound.
                                            PrecioMinimo = 0 : PrecioMaximo = Double.MaxValue
                                            dr = dt.Rows(0)
                                            dbPrecioU = dgv.CurrentRow.Cells("PrecioUnitario").Value
                                            ' A null minimum leaves the lower bound at 0, so any
                                            ' non-negative price passes that side.
                                            If Not IsDBNull(dr("PrecioMinimo")) Then PrecioMinimo = CType(dr("PrecioMinimo").ToString, Double)
                                            If Not IsDBNull(dr("PrecioMaximo")) Then PrecioMaximo = CType(dr("PrecioMaximo").ToString, Double)

                                            If dbPrecioU < PrecioMinimo Or dbPrecioU > PrecioMaximo Then
                                                If dbPrecioU < PrecioMinimo Then
                                                    If MsgBox($"Precio menor que el mínimo definido: {PrecioMinimo.ToString} ¿Continuar? S/N", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                                        ' After Yes, a user with level 1 is accepted
                                                        ' directly. Any other level gets ClaveCorrecta's
                                                        ' result instead, which as shown is False.
                                                        If CType(gUsuario, CLS_ELEMENTO).Nivel <> 1 Then
                                                            Return ClaveCorrecta(ClientForm)
                                                        Else
                                                            Return True
                                                        End If
                                                    Else
                                                        Return False
                                                    End If
                                                Else
                                                    If MsgBox($"Precio mayor que el máximo definido: {PrecioMaximo.ToString} ¿Continuar? S/N", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                                        If CType(gUsuario, CLS_ELEMENTO).Nivel <> 1 Then
                                                            Return ClaveCorrecta(ClientForm)
                                                        Else
                                                            Return True
                                                        End If
                                                    Else
                                                        Return False
                                                    End If
                                                End If
                                            End If

                                        Catch ex As Exception
                                            ' An error while reading the limits is only reported.
                                            ' Execution continues to the reference-cost lookup, so
                                            ' the price can still be accepted.
                                            MsgBox("Error al determinar el rango de precios para este artículo. Error" + ex.Message)
                                        End Try

                                    End If
                                End If
                            End If
                        End If
                    End If


                    ' This lookup runs for every document type, not only entries. A code missing
                    ' from the product table rejects the edit, and so does an empty lookup result.
                    Try

                        MensajeError = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"

                        dtTabEnc = SqlHelper.ExecuteDatatable(MensajeError, [GLOBAL].CONFIG.SystemConnectionString)

                        MensajeError = $"select * from {dtTabEnc.Rows(0).Item("TAB_ENC").ToString.Trim} where num_doc > 0 and CLAVE = '{mClave.Replace("'", "''")}';"

                        dt = SqlHelper.ExecuteDatatable(MensajeError, [GLOBAL].CONFIG.SystemConnectionString)
                        If dt IsNot Nothing Then
                            If dt.Rows.Count > 0 Then
                                dr = dt.Rows(0)
                                Try
                                    ' Ult_Prec is the default reference price. When units on hand
                                    ' are positive, it is replaced by cost divided by units, so
                                    ' exis_teorC 500 with exis_teorU 50 gives 10. Any conversion
                                    ' failure, including a null column, sets the reference to 0,
                                    ' which skips the tolerance check.
                                    ultPrecio = dr("Ult_Prec").ToString

                                    If CType(dr("exis_teorU").ToString, Double) > 0 Then
                                        ultPrecio = CType(dr("exis_teorC").ToString, Double) / CType(dr("exis_teorU").ToString, Double)
                                    End If
                                Catch ex As Exception
                                    ultPrecio = 0
                                End Try
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If

                    Catch ex As Exception
                        MsgBox($"Inventarios_ValidaPrecioU. Error al obtener Ultimo Precio : {ex.Message} sql: {MensajeError}")
                        Return False
                    End Try
                    Try
                        If MiTipoDoctoEntradaSalida IsNot Nothing Then
                            If MiTipoDoctoEntradaSalida.ToUpper.Trim = "E" Then
                                If ultPrecio > 0 Then
                                    'igual puede ser compra con descuento
                                    Dim objConfig As New CLS_Book_Document(New CLS_Book().GetBook("INV_Config_General"))
                                    objConfig.SetNumDocto(1)

                                    ' PorcTolerancia is read from the same configuration document
                                    ' number 1 that holds TopeDePrecios.
                                    Dim dblPorcTolerancia As Double = objConfig.dtEnc.Rows(0).Item("PorcTolerancia")

                                    Dim dblPrecioDoc As Double = dgv.CurrentRow.Cells("PrecioUnitario").Value

                                    Dim dblPorcDiferencia As Double


                                    ' The difference is taken as a percentage of the document
                                    ' price, and the next line makes it positive. A document price
                                    ' of 12 against a reference of 10 gives about 16.67, which
                                    ' prompts when PorcTolerancia is 10. A document price of 0
                                    ' gives an infinite difference, so the prompt always appears.
                                    dblPorcDiferencia = (dblPrecioDoc - ultPrecio) * 100 / dblPrecioDoc
                                    dblPorcDiferencia = IIf(dblPorcDiferencia >= 0, dblPorcDiferencia, dblPorcDiferencia * -1)

                                    If dblPorcDiferencia > dblPorcTolerancia Then
                                        ' The user's answer decides the result, and Yes accepts
                                        ' the unusual price.
                                        Return (MsgBox($"Precio muy diferente al promedio: {Math.Round(ultPrecio, 5).ToString} Correcto S/N?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes)
                                    End If

                                End If
                            End If
                        End If

                    Catch ex As Exception
                        ' A failure here, such as a non-numeric PorcTolerancia, rejects the edit.
                        MsgBox($"Inventarios_ValidaPrecioU. Error al calular porcentaje de tolerancia : {ex.Message} sql: {MensajeError}")
                        Return False
                    End Try

                End If

                ' Reached when the document UI is absent, or when every applicable check passed
                ' without returning earlier.
                Return True
            Else
                MessageBox.Show($"Inventarios_ValidaPrecioU: {"No se puede evaluar Valor Null"}")
            End If
        Catch ex As Exception
            MsgBox($"Inventarios_ValidaPrecioU. Error : { ex.Message}")
        End Try
        ' Reached after the blank-code message or after an unexpected error, and in both cases the
        ' edit is rejected.
        Return False

    End Function


End Class
