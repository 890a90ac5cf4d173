' Checks folios typed in the xBook header and in its detail grid against the book's header and
' detail tables, refusing any folio that already belongs to a generated document or to another
' pre-invoice. The header check reads the folio from the sending editor and, once it passes,
' writes it to the NoControl header field. The row check splits the grid's ObservacionesDet8 into
' a letter and a number in the ObservacionesDet10 and ExtraNumericoDet10 cells, runs the same two
' lookups, then calls Garberex_ValidaEditable_Det. That routine reads the product row for
' ClaveProducto and sets the row's Descripcion, desglozaiva and GeneraISH cells.
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Imports LORVAVEX.MINETRA.xBOOK.Notifier

Partial Public Class xBook

    ''' <summary>
    ''' Book and Sender are typed Object, so their members are found at run time: Book must offer
    ''' txtnumdoc, BookId and objDocumentUI, and Sender an Editor with Text. Returns True when the
    ''' folio may be kept.
    ''' </summary>
    Private Shared Function Garberex_BuscaFactura(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            Dim pcFolio As String = CStr(Sender.Editor.Text)

            Dim NumDocActual As Integer

            ' Empty or non-numeric document-number text gives 0, and since both queries require
            ' NUM_DOC > 0, any pre-invoice match then counts as another document.
            Try
                NumDocActual = Convert.ToInt32(Book.txtnumdoc.text.trim)
            Catch ex As Exception
                NumDocActual = 0
            End Try


            Try
                ' Empty, "0", "FG…" and "GRUPO…" folios are accepted without a lookup. Any
                ' other folio, however short, is looked up.
                If pcFolio = "" Or pcFolio.Trim = "0" Then
                    Return True
                End If

                If pcFolio.ToUpper.StartsWith("FG") Then
                    Return True
                End If

                If pcFolio.ToUpper.StartsWith("GRUPO") Then
                    Return True
                End If



            Catch ex As Exception
                ' Or evaluates both operands, so a Nothing folio throws on Trim and ends here,
                ' where the folio is accepted.
                Return True
            End Try

            Dim oBook As New CLS_Book
            ' The book's metadata supplies the header and detail table names used in both queries.
            Dim mBook As CLS_BookInfo = oBook.GetBook(Book.BookId)

            Dim sqlString As String
            ' The folio is non-empty here, so Substring(0, 1) is safe; its first character chooses
            ' how the folio is matched against detail rows.
            Dim empiezaConDigito As Boolean = IsNumeric(pcFolio.Substring(0, 1))

            If empiezaConDigito Then
                ' Digit-first folio such as "123": a header nodeorden or a detail number equal to
                ' "123" matches, whatever letter the detail holds.
                sqlString = String.Format("SELECT top(1) ENC.folioserie, ENC.folionumber FROM {0} ENC INNER JOIN {1} DET ON ENC.CVE_ENC = DET.CVE_ENC WHERE (ENC.NUM_DOC > 0) AND (ISNULL(ENC.IsGenerated,0) = 1) AND (ISNULL(ENC.IsCancelled,0) = 0) and (ENC.nodeorden = '{2}' or DET.extranumericodet10 = '{3}')  ORDER BY ENC.NUM_DOC DESC", mBook.HeaderTableName, mBook.DetailTableName, pcFolio.Replace("'", "''"), pcFolio.Replace("'", "''"))
            Else
                ' Letter-first folio such as "A123": header nodeorden "A123" matches, or a detail
                ' row with number "123" and letter "A".
                sqlString = String.Format("SELECT top(1) ENC.folioserie, ENC.folionumber FROM {0} ENC INNER JOIN {1} DET ON ENC.CVE_ENC = DET.CVE_ENC WHERE (ENC.NUM_DOC > 0) AND (ISNULL(ENC.IsGenerated,0) = 1) AND (ISNULL(ENC.IsCancelled,0) = 0) and ((ENC.nodeorden = '{2}') or (DET.extranumericodet10 = '{3}' AND DET.OBSERVACIONESDET10 = '{4}')) ORDER BY ENC.NUM_DOC DESC", mBook.HeaderTableName, mBook.DetailTableName, pcFolio.Replace("'", "''"), pcFolio.Substring(1).Replace("'", "''"), pcFolio.Substring(0, 1).Replace("'", "''"))
            End If

            ' Only generated, non-cancelled documents count here; TOP(1) with NUM_DOC DESC reports
            ' the highest-numbered match.
            Dim dtFact As DataTable = SqlHelper.ExecuteDatatable(sqlString, [GLOBAL].CONFIG.SystemConnectionString)

            If dtFact.Rows.Count > 0 Then
                MessageBox.Show(String.Format("Este folio ya está facturado en el Folio :  {0}-{1}", dtFact.Rows(0)("FolioSerie").ToString, dtFact.Rows(0)("FolioNumber").ToString))
                Return False
            End If

            Dim sqlString_sum As String
            ' Pre-invoices are documents not yet generated. A folio starting with a digit is the
            ' number alone, with no letter, as a detail row stores it.
            sqlString_sum = String.Format("SELECT top(1) ENC.NUM_DOC, ENC.folioserie, ENC.folionumber FROM {0} ENC INNER JOIN {1} DET ON ENC.CVE_ENC = DET.CVE_ENC WHERE (ENC.NUM_DOC > 0) and (ISNULL(ENC.IsGenerated,0) = 0) and (ISNULL(ENC.IsCancelled,0) = 0) and ((ENC.nodeorden = '{2}') or (DET.extranumericodet10 = '{3}' AND DET.OBSERVACIONESDET10 = '{4}')) ORDER BY ENC.NUM_DOC DESC", mBook.HeaderTableName, mBook.DetailTableName, pcFolio.Replace("'", "''"), If(empiezaConDigito, pcFolio, pcFolio.Substring(1)).Replace("'", "''"), If(empiezaConDigito, "", pcFolio.Substring(0, 1)).Replace("'", "''"))

            Dim dtFactSum As DataTable = SqlHelper.ExecuteDatatable(sqlString_sum, [GLOBAL].CONFIG.SystemConnectionString)

            ' The document being edited is not a conflict: with current number 15, a match on 15
            ' passes and a match on 12 is refused.
            If dtFactSum.Rows.Count > 0 AndAlso NumDocActual <> Convert.ToInt32(dtFactSum.Rows(0)("NUM_DOC").ToString) Then
                MessageBox.Show(String.Format("Este folio ya está en la pre factura :  {0}", dtFactSum.Rows(0)("NUM_DOC").ToString))
                Return False
            End If

            ' Reached only after both lookups find no conflict.
            Book.objDocumentUI.WriteinHeaderField("NoControl", pcFolio)


            Return True

        Catch ex As Exception
            ' Any other error shows its message and rejects the folio.
            MsgBox(String.Format("Garberex_BuscaFactura. Error : {0}", ex.Message))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Row-level version of the check, run against the grid's current row; a Sender that is not a
    ''' DataGridView is accepted without any check.
    ''' </summary>
    Private Shared Function Garberex_BuscaFactura_Det(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            Dim myBookDTG As DataGridView
            Try
                myBookDTG = CType(Sender, DataGridView)
            Catch ex As Exception
                Return True
            End Try

            ' A DBNull folio becomes "", so the split below stores nothing.
            Dim pcObserva As String = IIf(IsDBNull(myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value), "", myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value)
            ' Both cells are cleared first so a letter or number left from an earlier folio cannot
            ' remain.
            myBookDTG.CurrentRow.Cells("ObservacionesDet10").Value = ""
            myBookDTG.CurrentRow.Cells("ExtraNumericoDet10").Value = 0
            ' "A123" stores "A" in ObservacionesDet10 and "123" in ExtraNumericoDet10. "123"
            ' stores only the number. An empty folio stores nothing.
            If IsNumeric(pcObserva) Then
                myBookDTG.CurrentRow.Cells("ExtraNumericoDet10").Value = pcObserva
            ElseIf pcObserva <> "" Then
                myBookDTG.CurrentRow.Cells("ObservacionesDet10").Value = pcObserva.Substring(0, 1)
                myBookDTG.CurrentRow.Cells("ExtraNumericoDet10").Value = pcObserva.Substring(1)
            End If

            ' Only the number part is matched here: for "A123" the header nodeorden is compared
            ' with "123", and the letter is compared through ObservacionesDet10.
            Dim pcFolio As String = myBookDTG.CurrentRow.Cells("ExtraNumericoDet10").Value

            Dim NumDocActual As Integer
            Try
                NumDocActual = Convert.ToInt32(Book.txtnumdoc.text.trim)
            Catch ex As Exception
                NumDocActual = 0
            End Try

            ' An empty folio leaves ExtraNumericoDet10 at 0, which returns here before any lookup
            ' and before the product refresh below.
            If pcFolio = "" Or pcFolio.Trim = "0" Then
                Return True
            End If

            Dim oBook As New CLS_Book
            Dim mBook As CLS_BookInfo = oBook.GetBook(Book.BookId)

            Dim sqlString As String


            ' Same generated-document lookup as in Garberex_BuscaFactura, with the detail number
            ' and letter taken from the row's cells.
            sqlString = String.Format("SELECT top(1) ENC.folioserie, ENC.folionumber FROM {0} ENC INNER JOIN {1} DET ON ENC.CVE_ENC = DET.CVE_ENC WHERE (ENC.NUM_DOC > 0) AND (ISNULL(ENC.IsGenerated,0) = 1) AND (ISNULL(ENC.IsCancelled,0) = 0) and ((ENC.nodeorden = '{2}') or (DET.extranumericodet10 = '{2}' and DET.ObservacionesDET10 = '{3}')) ORDER BY ENC.NUM_DOC DESC", mBook.HeaderTableName, mBook.DetailTableName, pcFolio.Replace("'", "''"), myBookDTG.CurrentRow.Cells("ObservacionesDet10").Value.ToString.Replace("'", "''"))


            Dim dtFact As DataTable = SqlHelper.ExecuteDatatable(sqlString, [GLOBAL].CONFIG.SystemConnectionString)

            If dtFact.Rows.Count > 0 Then
                MessageBox.Show(String.Format("Este folio ya está facturado en el Folio :  {0}-{1}", dtFact.Rows(0)("FolioSerie").ToString, dtFact.Rows(0)("FolioNumber").ToString))
                Return False
            End If

            Dim sqlString_sum As String
            sqlString_sum = String.Format("SELECT top(1) ENC.NUM_DOC, ENC.folioserie, ENC.folionumber FROM {0} ENC INNER JOIN {1} DET ON ENC.CVE_ENC = DET.CVE_ENC WHERE (ENC.NUM_DOC > 0)  AND (ISNULL(ENC.IsGenerated,0) = 0) AND (ISNULL(ENC.IsCancelled,0) = 0) and ((ENC.nodeorden = '{2}') or (DET.extranumericodet10 = '{2}' and DET.ObservacionesDET10 = '{3}')) ORDER BY ENC.NUM_DOC DESC", mBook.HeaderTableName, mBook.DetailTableName, pcFolio.Replace("'", "''"), myBookDTG.CurrentRow.Cells("ObservacionesDet10").Value.ToString.Replace("'", "''"))

            Dim dtFactSum As DataTable = SqlHelper.ExecuteDatatable(sqlString_sum, [GLOBAL].CONFIG.SystemConnectionString)

            ' As in the header check, a pre-invoice whose NUM_DOC equals the current document's
            ' number is not a conflict.
            If dtFactSum.Rows.Count > 0 AndAlso NumDocActual <> Convert.ToInt32(dtFactSum.Rows(0)("NUM_DOC").ToString) Then
                MessageBox.Show(String.Format("Este folio ya está en la Pre Factura :  {0}", dtFactSum.Rows(0)("NUM_DOC").ToString))
                Return False
            End If

            ' Product fields are refreshed only once the folio passes; the result of this call is
            ' not used.
            Garberex_ValidaEditable_Det(Book, Sender)
            Return True

        Catch ex As Exception
            MsgBox(String.Format("Garberex_BuscaFactura_DET. Error : {0}", ex.Message))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the row has no product key or the product was found and applied, and False
    ''' when the key matches no product or an error occurs.
    ''' </summary>
    Private Shared Function Garberex_ValidaEditable_Det(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try

            Dim myBookDTG As DataGridView
            Try
                myBookDTG = CType(Sender, DataGridView)
            Catch ex As Exception
                Return True
            End Try

            ' A DBNull or blank product key skips the lookup and leaves the row unchanged.
            Dim pcClave As String = IIf(IsDBNull(myBookDTG.CurrentRow.Cells("ClaveProducto").Value), "", myBookDTG.CurrentRow.Cells("ClaveProducto").Value)
            If pcClave.Trim <> "" Then

                ' The product table is the TAB_ENC of the first active "eProduct" block whose
                ' fol_init is above zero; with no such row pcTabEnc stays empty.
                Dim dtTable As DataTable = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;", [GLOBAL].CONFIG.SystemConnectionString)
                Dim pcTabEnc As String = ""
                If Not dtTable Is Nothing AndAlso dtTable.Rows.Count > 0 AndAlso dtTable.Rows(0)("TAB_ENC").ToString.Trim <> String.Empty Then
                    pcTabEnc = dtTable.Rows(0)("TAB_ENC").ToString.Trim
                End If

                Dim pcValoresEn_Prod As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select top(1) PrecioDeVenta4, desglozaiva,GeneraISH,Descripcion from {0} where clave = '{1}'", pcTabEnc, pcClave.Replace("'", "''")), [GLOBAL].CONFIG.SystemConnectionString)
                If pcValoresEn_Prod.Rows.Count > 0 Then
                    ' A PrecioDeVenta4 of "1" leaves Descripcion editable; any other value locks
                    ' it and overwrites its text.
                    Dim bolEsEditable As Boolean = (pcValoresEn_Prod.Rows(0)("PrecioDeVenta4").ToString.Trim = "1")
                    myBookDTG.CurrentRow.Cells("Descripcion").ReadOnly = Not bolEsEditable
                    myBookDTG.CurrentRow.Cells("desglozaiva").Value = pcValoresEn_Prod.Rows(0)("desglozaiva").ToString.Trim
                    myBookDTG.CurrentRow.Cells("GeneraISH").Value = pcValoresEn_Prod.Rows(0)("GeneraISH").ToString.Trim
                    If Not bolEsEditable Then
                        ' Locked description is rebuilt as ObservacionesDet8, " - ", then the
                        ' product's description: "A123" and "Cena" give "A123 - Cena"; a blank
                        ' ObservacionesDet8 gives just "Cena".
                        myBookDTG.CurrentRow.Cells("Descripcion").Value = IIf(myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value.ToString.Trim <> "", myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value.ToString.Trim & " - ", "") & pcValoresEn_Prod.Rows(0)("Descripcion").ToString.Trim
                    Else
                        ' An editable but empty description is filled the same way as a locked
                        ' one.
                        If IIf(IsDBNull(myBookDTG.CurrentRow.Cells("Descripcion").Value), "", myBookDTG.CurrentRow.Cells("Descripcion").Value) = "" Then
                            myBookDTG.CurrentRow.Cells("Descripcion").Value = IIf(myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value.ToString.Trim <> "", myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value.ToString.Trim & " - ", "") & pcValoresEn_Prod.Rows(0)("Descripcion").ToString.Trim
                        Else
                            ' Splitting at the first "-" drops the old prefix. With no dash the
                            ' whole text is kept; otherwise all that follows the first dash is
                            ' kept. The current ObservacionesDet8 is then put back in front:
                            ' "A120 - Cena - Vino" with "A123" becomes "A123 - Cena - Vino".
                            Dim pcDescrip As String() = myBookDTG.CurrentRow.Cells("Descripcion").Value.ToString.Trim.Split(New Char() {"-"c}, 2)
                            If IsNothing(pcDescrip) Then
                                myBookDTG.CurrentRow.Cells("Descripcion").Value = ""
                            ElseIf pcDescrip.Count = 1 Then
                                myBookDTG.CurrentRow.Cells("Descripcion").Value = IIf(myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value.ToString.Trim <> "", myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value.ToString.Trim & " - ", "") & pcDescrip(0).Trim
                            Else
                                myBookDTG.CurrentRow.Cells("Descripcion").Value = IIf(myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value.ToString.Trim <> "", myBookDTG.CurrentRow.Cells("ObservacionesDet8").Value.ToString.Trim & " - ", "") & pcDescrip(1).Trim
                            End If
                        End If
                    End If

                Else
                    ' A key with no product row returns False and leaves the row's cells as they
                    ' were.
                    Return False
                End If

            End If

            Return True


        Catch ex As Exception
            MsgBox(String.Format("Garberex_ValidaEditable_Det. Error : {0}", ex.Message))
            Return False
        End Try
    End Function

End Class
