' Shared handlers for a book form passed in as a late-bound Object, each reading or changing that
' form's grid, header or fields directly. The physical-inventory check walks the detail rows and
' colours cells through the painting helpers: errors block the save, while orange warnings only
' ask the user. The header lock makes the listed fields read-only once the request number is set,
' and the importe check compares two detail column totals. The two email handlers compare the
' status on the form with the one stored in the database. They send only while the stored row
' still holds an earlier status, so they must run before the save writes the new one.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.PERMISOS
Imports LORVAVEX.MINETRA.ECONTA.Libraries

Partial Public Class BookEventHandlers

    ''' <summary>
    ''' Flags one grid row when its counted Unidades differ from the theoretical Existencia. It
    ''' returns 1 when the row was painted orange and 0 otherwise. An exception also returns 1, so a
    ''' failure shows up as a warning instead of passing silently.
    ''' </summary>
    Public Shared Function PintaCamposAdvertencias(ByVal code As Object, ByRef grdProductos As DataGridView, ByVal numFila As Integer, _
                                       ByVal nombreTabla As String, ByVal PrecioUnitario As Double) As Integer
        Dim nNumErrors As Integer = 0
        ' A single orange style object is reused for the flagged cell of this row.
        Dim style As New DataGridViewCellStyle
        style.BackColor = Color.Orange
        Dim nAdvertencia As Integer = 0
        Try

            ' DBNull is written back into the grid as 0, so the CDbl conversions below cannot fail
            ' on empty cells, and the cell displays 0 from then on.
            If IsDBNull(grdProductos.Item("Unidades", numFila).Value) Then grdProductos.Item("Unidades", numFila).Value = 0
            If IsDBNull(grdProductos.Item("Existencia", numFila).Value) Then grdProductos.Item("Existencia", numFila).Value = 0

            ' Both values are rounded to 4 decimals before comparing. For example, 10.00004
            ' against 10 gives 10.0 both times and raises no warning, while 10.0001 against 10 is
            ' flagged.
            If Math.Round(CDbl(grdProductos.Item("Unidades", numFila).Value), 4) <> Math.Round(CDbl(grdProductos.Item("Existencia", numFila).Value), 4) Then
                grdProductos.Item("Unidades", numFila).Style = style
                nAdvertencia += 1
            End If

            nNumErrors = nAdvertencia

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(String.Format("PintarCamposAdvertencias: {0}", ex.Message))
            nNumErrors = 1
        End Try

        Return nNumErrors
    End Function

    ''' <summary>
    ''' Decides whether an inventory document may be saved. It returns True to allow the save and
    ''' False when there are errors, when the user chooses to correct warnings, or when anything
    ''' throws.
    ''' </summary>
    Public Shared Function InventValidInventarioFisico(ByVal eBookForm As Object) As Boolean
        Dim grdProductos As DataGridView
        Dim nErrores As Integer = 0
        Dim nAdvertencia As Integer = 0
        Dim StrSql As String
        Dim strTabla As String
        Dim dPrecioPromedio As Double = 0
        Dim dDiferencia As Double = 0

        Try
            ' Finds the header table of the active eProduct block. Rows(0) throws when no block
            ' matches, and the catch then refuses the save.
            StrSql = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"
            strTabla = SqlHelper.ExecuteDatatable(StrSql, CONFIG.SystemConnectionString).Rows(0).Item("TAB_ENC").ToString.Trim
            grdProductos = eBookForm.dgvdetail
            ' The save is refused when the grid shows at most one row.
            If grdProductos.RowCount <= 1 Then MessageBox.Show("El documento no puede ser guardado si haber capturado un detalle.") : Return False
            ' The empty filter and sort with CurrentRows skip deleted rows and keep table order.
            ' The errLine and advLine counters then index grid rows by position, so grid order
            ' must match this order or the wrong cells get painted.
            Dim dr() As DataRow = CType(grdProductos.DataSource, DataTable).Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)
            If dr IsNot Nothing AndAlso dr.Length > 0 Then
                Dim errLine As Integer = 0, advLine As Integer = 0
                For Each row As DataRow In dr
                    Dim code As String = row.Item("Articulo").ToString
                    ' Each row is judged on its own values: a DBNull field reads as 0.
                    dPrecioPromedio = If(IsDBNull(row("PrecioPromedio")), 0, CDbl(row("PrecioPromedio")))
                    dDiferencia = If(IsDBNull(row("Diferencia")), 0, CDbl(row("Diferencia")))
                    ' nErrores counts rows that have errors, not individual fields, so one bad row
                    ' with three wrong cells adds 1.
                    If PintaCamposErroneos(code, grdProductos, errLine, strTabla, dPrecioPromedio, dDiferencia) > 0 Then nErrores += 1
                    errLine += 1
                    If PintaCamposAdvertencias(code, grdProductos, advLine, strTabla, dPrecioPromedio) > 0 Then nAdvertencia += 1
                    advLine += 1
                Next
            End If
            ' Any error row blocks the save, and the message explains what each colour means.
            If nErrores > 0 Then
                MsgBox(String.Format("Los valores que han sido marcados de amarillo han cambiado " & _
                                     "su valor desde la generación del inventario físico inicial. {0}" & _
                                     "Los valores marcados de verde son porque no pueden estar en cero. {0}" & _
                                     "Los valores macados con color naranja, es para indicar que hay existencia en las unidades que se deja en cero. {0}" & _
                                     "Es necesario corregir los verdes y amarillos para guardar los cambios.", vbCrLf))
                nErrores = 0
                Return False
            End If
            ' Warnings alone let the user decide. Yes returns False so the values can be edited,
            ' and No falls through to the final True.
            If nAdvertencia > 0 Then
                If MsgBox(String.Format("Los valores macados con naranja, indican que hay diferencia con la existencia " & _
                                        "teórica. {0}" & _
                                        "¿Desea corregir antes de guardar los cambios?", vbCrLf), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then _
                    Return False
            Else
                Return True
            End If
            Return True
        Catch ex As Exception
            ' Any failure, including a missing configuration row, ends with the save refused.
            Windows.Forms.MessageBox.Show(String.Format("InventValidInventarioFisico: {0}", ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Locks the header fields once the document carries a positive NumeroSolicitud. Before that,
    ''' the header stays editable.
    ''' </summary>
    Public Shared Sub AldeviaDisableServiceControls(ByVal eBookForm As Object)

        Try

            If eBookForm IsNot Nothing AndAlso eBookForm.BookDataset IsNot Nothing AndAlso _
               eBookForm.BookDataset.dtEnc IsNot Nothing AndAlso eBookForm.BookDataset.dtEnc.Rows.Count > 0 Then

                With eBookForm

                    ' All three tests must pass: the value must be non-blank, numeric and
                    ' positive. For example, "0" or "abc" leave the header editable, while "12"
                    ' locks it.
                    If Not String.IsNullOrEmpty(.BookDataset.dtEnc.Rows(0)("NumeroSolicitud").ToString.Trim) AndAlso _
                        IsNumeric(.BookDataset.dtEnc.Rows(0)("NumeroSolicitud")) AndAlso CInt(.BookDataset.dtEnc.Rows(0)("NumeroSolicitud")) > 0 Then

                        If .objDocumentUI.HeaderPanel IsNot Nothing Then
                            ' The type check uses exact type equality, so a header panel whose
                            ' type derives from TabControl or Panel matches neither branch, and
                            ' nothing is locked.
                            If GetType(TabControl).Equals(.objDocumentUI.HeaderPanel.GetType()) Then
                                For Each page As Object In CType(.objDocumentUI.HeaderPanel, TabControl).TabPages
                                    ChangePageFieldsReadOnlyProperty(page, True)
                                Next
                            ElseIf GetType(Panel).Equals(.objDocumentUI.HeaderPanel.GetType()) Then
                                ChangePageFieldsReadOnlyProperty(.objDocumentUI.HeaderPanel, True)
                            End If
                        End If
                    End If

                End With

            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(String.Format("AldeviaDisableServiceControls: {0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Sets read-only on the named header controls that are direct children of the page. Nested
    ''' containers are not searched.
    ''' </summary>
    Private Shared Sub ChangePageFieldsReadOnlyProperty(ByVal PageObject As Object, ByVal bReadOnly As Boolean)
        Try

            If PageObject IsNot Nothing Then
                Dim arrControls As New ArrayList

                arrControls.Add("NUMEROSOLICITUD")
                arrControls.Add("NCONTROL")
                arrControls.Add("EMPRESA")
                arrControls.Add("RFC")
                arrControls.Add("DIRECCION")
                arrControls.Add("COLONIA")
                arrControls.Add("CODIGOPOSTAL")
                arrControls.Add("MUNICIPIO")
                arrControls.Add("ESTADO")
                arrControls.Add("USUARIO")
                arrControls.Add("DEPARTAMENTO")
                arrControls.Add("FECHA")
                arrControls.Add("TOTAL")
                arrControls.Add("TIPODESERVICIO")
                arrControls.Add("FACTURADO")

                For Each pageChild As Object In PageObject.Controls

                    ' Control names are trimmed and upper-cased before the lookup, so "rfc "
                    ' matches RFC.
                    If arrControls.Contains(pageChild.Name.ToString.Trim.ToUpper()) Then

                        ' Date controls are recognised by type name, and their picker is disabled
                        ' as well as their editor made read-only.
                        If pageChild.GetType().Name.Trim.ToUpper() = "CTRL_FECHA" Then
                            pageChild.dtpField.Enabled = Not (bReadOnly)
                        End If

                        ' Each listed control is expected to expose an Editor. If one does not,
                        ' the late-bound call throws, and the remaining controls on that page are
                        ' left unchanged.
                        pageChild.Editor.ReadOnly = bReadOnly

                    End If

                Next

            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(String.Format("ChangePageFieldsReadOnlyProperty: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Allows the save only when the Importe and Pagos detail totals agree to the cent. A missing
    ''' form passes.
    ''' </summary>
    Public Shared Function ValidarImporteContraPagos(ByVal eBookForm As Object) As Boolean

        If eBookForm IsNot Nothing Then

            With eBookForm
                Dim _totalImporte As Double = .objDocumentUI.GetDetailColumnTotal("Importe")
                Dim _totalPagos As Double = .objDocumentUI.GetDetailColumnTotal("Pagos")

                ' Both totals are rounded to 2 decimals before comparing. For example, 100.004
                ' against 100.00 passes, while 100.01 against 100.00 is rejected.
                If Math.Round(_totalImporte, 2) <> Math.Round(_totalPagos, 2) Then
                    MessageBox.Show("La suma de los importes no cuadra con la suma de los pagos.")
                    Return False
                End If
            End With

        End If

        Return True

    End Function

    ''' <summary>
    ''' Emails a fixed distribution list when a document of type "Proyecto" changes to TERMINADO.
    ''' Both string comparisons ignore case.
    ''' </summary>
    Public Shared Function SendProjectFinishedEmail(ByVal eBookForm As Object) As Boolean
        Try
            If eBookForm IsNot Nothing Then
                With eBookForm
                    If .txtNumDoc.Text.Trim <> String.Empty Then
                        Dim estatus As String = CType(.objDocumentUI.GetFieldValue("Estatus"), String)
                        Dim Contacto As String = CType(.objDocumentUI.GetFieldValue("RaznSocial"), String)
                        Dim responsable As String = CType(.objDocumentUI.GetFieldValue("Instalador"), String)
                        Dim TipoProyecto As String = CType(.objDocumentUI.GetFieldValue("TipoProyecto"), String)
                        If String.Compare(estatus, "TERMINADO", True) = 0 Then
                            Dim nProjectNumber As Integer
                            ' Val reads leading digits only. For example, "45A" gives project 45,
                            ' while "ABC" gives 0 and no mail is sent.
                            nProjectNumber = CInt(Val(.txtNumDoc.Text.Trim))
                            If nProjectNumber > 0 Then
                                ' The stored status comes from the system connection. A missing
                                ' row or a NULL status reads as Nothing, which compares as
                                ' different from TERMINADO, so the mail still goes out.
                                Dim strOldEstatus As String = CType(SqlHelper.ExecuteScalar(String.Format("select ESTATUS from dbenc135 where num_doc = {0};", nProjectNumber), CONFIG.SystemConnectionString), String)
                                If String.Compare(strOldEstatus, "TERMINADO", True) <> 0 AndAlso String.Compare(TipoProyecto, "Proyecto", True) = 0 Then
                                    ' SMTP settings come from the first dbconfig99 row on the
                                    ' other connection, and SmtpLogin is used both as the user
                                    ' name and as the sender address.
                                    Dim dt As DataTable = SqlHelper.ExecuteDatatable("select top 1 * from dbconfig99;", CONFIG.EstuderConnectionString)
                                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                                        Dim cfgmail As DataRow = dt.Rows(0)
                                        Dim msgBody As String = String.Format("El instalador [{0}] del proyecto [{1}] para [{2}] ha cambiado el estatus del proyecto a TERMINADO.", responsable, nProjectNumber, Contacto)
                                        Dim msgSubject As String = String.Format("Proyecto {0} Terminado", nProjectNumber)
                                        Dim distributionList() As String = New String(1) {"supervisor@mail.example", "proyectos@mail.example"}
                                        CLS_Email.SendEmailMessage(CStr(cfgmail("SmtpServer")), CInt(cfgmail("SmtpPort")), CStr(cfgmail("SmtpLogin")), CStr(cfgmail("SmtpPass")), CStr(cfgmail("SmtpLogin")), "Minetra Clientes", distributionList, msgSubject, msgBody)
                                    End If

                                End If
                            End If

                        End If
                    End If

                End With
            End If
            ' True is returned whether or not a mail was sent.
            Return True
        Catch ex As Exception
            MessageBox.Show("xBook: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mails the customer when a ticket changes to CERRADO. Unlike the project handler, no
    ''' document-type test is made here.
    ''' </summary>
    Public Shared Function SendTicketsEmail(ByVal eBookForm As Object) As Boolean
        Try
            If eBookForm IsNot Nothing Then
                With eBookForm
                    If .txtNumDoc.Text.Trim <> String.Empty Then
                        Dim estatus As String = CType(.objDocumentUI.GetFieldValue("Estatus"), String)
                        Dim Contacto As String = CType(.objDocumentUI.GetFieldValue("Cliente"), String)
                        Dim responsable As String = CType(.objDocumentUI.GetFieldValue("Asignadoa"), String)
                        Dim TipoProyecto As String = CType(.objDocumentUI.GetFieldValue("Asunto"), String)
                        Dim destinatario As String = CType(.objDocumentUI.GetFieldValue("Email"), String)
                        If String.Compare(estatus, "CERRADO", True) = 0 Then
                            Dim nProjectNumber As Integer
                            nProjectNumber = CInt(Val(.txtNumDoc.Text.Trim))
                            If nProjectNumber > 0 Then
                                ' The stored ticket status is read from dbenc169, so the mail is
                                ' sent only on the first save that closes the ticket.
                                Dim strOldEstatus As String = CType(SqlHelper.ExecuteScalar(String.Format("select ESTATUS from dbenc169 where num_doc = {0};", nProjectNumber), CONFIG.SystemConnectionString), String)
                                If String.Compare(strOldEstatus, "CERRADO", True) <> 0 Then
                                    Dim dt As DataTable = SqlHelper.ExecuteDatatable("select top 1 * from dbconfig99;", CONFIG.EstuderConnectionString)
                                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                                        Dim cfgmail As DataRow = dt.Rows(0)
                                        Dim msgBody As String = String.Format("Estimado Cliente: Por medio del presente, le hacemos llegar el registro de su reporte. " & _
                                                                              "Reporte No. [{0}] para [{1}] Asunto [{2}] Asignado a:[{3}] ", nProjectNumber, Contacto, TipoProyecto, responsable)
                                        Dim msgSubject As String = String.Format("Ticket {0} Terminado", nProjectNumber)
                                        ' Recipients come from the form's Email field split on
                                        ' semicolons. For example, "a@x;b@y" produces two
                                        ' recipients.
                                        Dim distributionList() As String = destinatario.Split(";"c)
                                        CLS_Email.SendEmailMessage(CStr(cfgmail("SmtpServer")), CInt(cfgmail("SmtpPort")), CStr(cfgmail("SmtpLogin")), CStr(cfgmail("SmtpPass")), CStr(cfgmail("SmtpLogin")), "Minetra Clientes", distributionList, msgSubject, msgBody)
                                    End If

                                End If
                            End If

                        End If
                    End If

                End With
            End If
            ' As in the project handler, the result is True whenever no exception occurs.
            Return True
        Catch ex As Exception
            MessageBox.Show("xBook: " + ex.Message)
        End Try
    End Function
End Class
