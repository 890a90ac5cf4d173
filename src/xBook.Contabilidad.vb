' Validation routines for an xBook that read account, department and year values from the document
' editors, query the system database through SqlHelper, and reject bad input by showing a message
' box and returning False. The two account–department checks share the same flow: look up a header
' row for the account, then filter its detail rows by department. One check uses fixed tables; the
' other finds its tables from the book that the accounting system names. Each routine catches its
' own exceptions, shows the message, and then falls out of the function, which returns False.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.GEN

Imports LORVAVEX.MINETRA.LOGIC
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Core
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Core.eBookObjects
Imports LORVAVEX.MINETRA.xBOOK.XBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.eBookObjects

Imports LORVAVEX.MINETRA.CORE.Common


Partial Public Class xBook

    ''' <summary>
    ''' Book and sender are untyped and late-bound, so Book must expose HeaderDetail_Editor and
    ''' sender must expose Editor at runtime. Returns True when the account or department is blank,
    ''' or when no rule applies.
    ''' </summary>
    Private Shared Function SINF_Valida_CuentaDepto(Book, sender) As Boolean

        Try


            ' Carga datos _
            Dim var_CveCta As String = ""
            ' If the detail editor is absent, both keys stay empty and the whole check is skipped
            ' with True.
            If Book.HeaderDetail_Editor.objDocumentUI_Det IsNot Nothing Then var_CveCta = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("cveCtaContable").ToString.Trim

            Dim var_Depto As String = ""
            If Book.HeaderDetail_Editor.objDocumentUI_Det IsNot Nothing Then var_Depto = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("cveDepartamento").ToString.Trim

            If Not String.IsNullOrEmpty(var_CveCta) And Not String.IsNullOrEmpty(var_Depto) Then

                ' 0. Revisa tipo supercuenta
                Dim DtCta As DataTable = Nothing
                ' Doubling single quotes keeps an account key such as O'X from ending the SQL
                ' string literal. Only rows with num_Doc > 0 count.
                DtCta = SqlHelper.ExecuteDatatable("SELECT * FROM eCuentaContable" & _
                                                   " WHERE (CveCtaContable = '" & var_CveCta.Replace("'", "''") & "')" & _
                                                   " And num_Doc > 0", CONFIG.SystemConnectionString)

                If DtCta IsNot Nothing AndAlso DtCta.Rows.Count > 0 Then

                    ' Balance                        
                    Dim var_tipocta As String = "" : var_tipocta = DtCta.Rows(0)("TipoCuenta").ToString.Trim
                    ' Balance account types 1–3 must use department "50". For example, type "2"
                    ' with department "30" is rejected here.
                    If (var_tipocta = "1" Or var_tipocta = "2" Or var_tipocta = "3") And var_Depto <> "50" Then
                        MessageBox.Show("Cuentas de Balance solo pueden cargar en Departamento [50]." & vbNewLine & "Favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If

                    ' Resultados
                    If (var_tipocta = "4" Or var_tipocta = "5" Or var_tipocta = "6") And var_Depto = "50" Then
                        ' For result types 4–6 with department "50", the department header field
                        ' is cleared before the rejection, so the user has to pick again. Types
                        ' outside 1–6 pass through to the relation check.
                        Book.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("CveDepartamento", "")
                        MessageBox.Show("Cuentas de Resultados no pueden cargar en Departamento [50]." & vbNewLine & "Favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If

                End If


                ' 1. Revisa relacion Cuenta-Depto
                Dim DtRef As DataTable = Nothing
                ' Account–department relation header. When the account has no header row, any
                ' department is accepted and the function falls through to True.
                DtRef = SqlHelper.ExecuteDatatable("SELECT * FROM eRelCuentaDepto" & _
                                                   " WHERE (CveCtaContable = '" & var_CveCta.Replace("'", "''") & "')" & _
                                                   " And num_Doc > 0", CONFIG.SystemConnectionString)

                If DtRef IsNot Nothing AndAlso DtRef.Rows.Count > 0 Then

                    Dim var_numDocRef As Integer = 0
                    ' The trimmed text is implicitly converted to Integer. A non-numeric value
                    ' throws and ends in the Catch.
                    var_numDocRef = DtRef.Rows(0)("Num_Doc").ToString.Trim

                    Dim DtDet As DataTable = Nothing
                    DtDet = SqlHelper.ExecuteDatatable("SELECT * FROM eRelCuentaDepto_Det" & _
                                                       " WHERE (Num_Doc = " & var_numDocRef & ")" & _
                                                       " And num_Doc > 0", CONFIG.SystemConnectionString)

                    If DtDet IsNot Nothing Then
                        ' A relation header with no detail rows places no restriction on
                        ' departments.
                        If DtDet.Rows.Count = 0 Then Return True

                        ' DataTable.Select builds its filter from the raw department text.
                        ' Department "30" gives the filter CveDepartamento=30, and no matching row
                        ' means the department is not allowed.
                        Dim myRows() = DtDet.Select("CveDepartamento=" & var_Depto)
                        If myRows IsNot Nothing Then
                            If myRows.Length <= 0 Then
                                MessageBox.Show("Cuenta no puede cargar en este Departamento, favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                ' Clears the control that triggered the validation, so the
                                ' rejected value is not kept.
                                sender.Editor.Text = ""
                                Return False
                            End If
                        End If

                    End If

                End If

            End If

            Return True

        Catch ex As Exception
            ' The message includes the routine name. The Boolean function then ends without a
            ' Return, so it yields False.
            MessageBox.Show(String.Format("xBook: SINF_Valida_CuentaDepto: {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Same relation check as SINF_Valida_CuentaDepto, but with no account-type rule. The header
    ''' and detail tables come from the book named by the accounting system.
    ''' </summary>
    Private Shared Function SistContablesValidaCuentaDepto(Book, sender) As Boolean

        Try

            Dim accSysId As Integer = Book.AccountingSystemId
            ' An id of 0 means no accounting system is set, so nothing is validated.
            If accSysId = 0 Then Return True
            Dim mgr = New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_AccountingSystemBAL()
            Dim objSistemaContable = mgr.GetEntityObjects(accSysId)
            If objSistemaContable Is Nothing OrElse objSistemaContable.Id = 0 Then Return True
            ' A book id of 0 or less means the system has no account–department relation book
            ' configured.
            If objSistemaContable.BookRelacionCuentaDepto <= 0 Then Return True

            Dim var_CveCta As String = ""
            If Book.HeaderDetail_Editor.objDocumentUI_Det IsNot Nothing Then var_CveCta = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("cveCtaContable").ToString.Trim

            Dim var_Depto As String = ""
            If Book.HeaderDetail_Editor.objDocumentUI_Det IsNot Nothing Then var_Depto = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("cveDepartamento").ToString.Trim

            If Not String.IsNullOrEmpty(var_CveCta) And Not String.IsNullOrEmpty(var_Depto) Then

                Dim mgr_Book = New CoreFoundation.eBOOK.BusinessLayer.CLS_Book()
                Dim objBookInfo As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = mgr_Book.GetBook(objSistemaContable.BookRelacionCuentaDepto)

                ' A missing book or an empty header table name is treated as a configuration
                ' error. The Catch below shows it and returns False.
                If (objBookInfo Is Nothing OrElse String.IsNullOrEmpty(objBookInfo.HeaderTableName)) Then
                    Throw New System.Exception("No encontré el book con la relacion Cuenta-Depto")
                End If

                Dim DtRef As DataTable = Nothing
                ' The table name is taken from the book metadata, while the account value is
                ' quote-escaped as in the fixed-table version.
                DtRef = SqlHelper.ExecuteDatatable("SELECT * FROM " & objBookInfo.HeaderTableName & _
                                                   " WHERE (CveCtaContable = '" & var_CveCta.Replace("'", "''") & "')" & _
                                                   " And num_Doc > 0", CONFIG.SystemConnectionString)

                If DtRef IsNot Nothing AndAlso DtRef.Rows.Count > 0 Then

                    Dim var_numDocRef As Integer = 0
                    var_numDocRef = DtRef.Rows(0)("Num_Doc").ToString.Trim

                    Dim DtDet As DataTable = Nothing
                    DtDet = SqlHelper.ExecuteDatatable("SELECT * FROM " & objBookInfo.DetailTableName & _
                                                       " WHERE (Num_Doc = " & var_numDocRef & ")" & _
                                                       " And num_Doc > 0", CONFIG.SystemConnectionString)

                    If DtDet IsNot Nothing Then

                        ' No detail rows in the relation book means every department is allowed.
                        If DtDet.Rows.Count = 0 Then Return True

                        Dim myRows() = DtDet.Select("CveDepartamento=" & var_Depto)
                        If myRows IsNot Nothing Then
                            If myRows.Length <= 0 Then
                                MessageBox.Show("Cuenta no puede cargar en este Departamento, favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                sender.Editor.Text = ""
                                Return False
                            End If
                        End If

                    End If

                End If

            End If

            Return True

        Catch ex As Exception
            ' The routine name is left out of this message. As above, the function returns False
            ' after the Catch.
            MessageBox.Show(String.Format("xBook: {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Blocks saving a second budget for the same account, department and fiscal year. It reads
    ''' from Book.objDocumentUI rather than the detail editor.
    ''' </summary>
    Private Shared Function SINF_Valida_PresupuestoCaptura(Book, sender) As Boolean

        Try

            '# Carga datos _
            Dim var_CveCta As String = ""
            If Book.objDocumentUI IsNot Nothing Then var_CveCta = Book.objDocumentUI.GetFieldValue("cveCtaContable").ToString.Trim

            Dim var_Depto As String = ""
            If Book.objDocumentUI IsNot Nothing Then var_Depto = Book.objDocumentUI.GetFieldValue("cveDepartamento").ToString.Trim

            Dim var_AnioEjer As String = ""
            If Book.objDocumentUI IsNot Nothing Then var_AnioEjer = Book.objDocumentUI.GetFieldValue("cveAnioEjer").ToString.Trim

            Dim var_MyDocNumPta As String = ""
            ' The number of the document being edited, or empty for a new one, is used below to
            ' tell re-saving the same budget apart from a duplicate.
            If Not Book.txtnumdoc.text.trim = String.Empty Then var_MyDocNumPta = Book.txtnumdoc.text.trim

            ' All three keys are required. If any one is blank, the uniqueness check is skipped
            ' and the function returns True.
            If Not String.IsNullOrEmpty(var_CveCta) And Not String.IsNullOrEmpty(var_Depto) And Not String.IsNullOrEmpty(var_AnioEjer) Then

                '# 1. Consulta existencia para el registro

                ' Carga SQLQuery
                Dim strQuery As String = "" : Dim DtMaster As DataTable = Nothing

                strQuery = "SELECT * FROM ePresupuesto"
                ' All three values are quote-escaped. Only rows with Num_Doc > 0 are considered
                ' existing budgets.
                strQuery &= " WHERE (CveCtaContable='" & var_CveCta.Replace("'", "''") & "' AND CveDepartamento='" & var_Depto.Replace("'", "''") & "' AND cveAnioEjer='" & var_AnioEjer.Replace("'", "''") & "')"
                strQuery &= " AND Num_Doc > 0"

                ' Carga Datatable
                DtMaster = SqlHelper.ExecuteDatatable(strQuery, CONFIG.SystemConnectionString)

                ' ** Valida
                If DtMaster IsNot Nothing Then

                    ' No matching budget means the combination is free.
                    If DtMaster.Rows.Count = 0 Then Return True

                    ' Carga datos
                    Dim var_DocNumPta As String = DtMaster.Rows(0)("num_Doc").ToString.Trim

                    ' Valida
                    If var_MyDocNumPta <> var_DocNumPta Then

                        ' Only the first matching row is compared. If it is document "12" and the
                        ' current document is "12", the check passes. A new document with an empty
                        ' number differs from "12" and is rejected with this message.
                        MessageBox.Show("Ya existe Capturado Prespuesto para esa Cuenta, Depto en ese Anio; documento: (" & var_DocNumPta & ")", "", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        Return False

                    End If

                End If

            End If

            Return True

        Catch ex As Exception
            ' Any query or field-access error lands here, and the function then returns False.
            MessageBox.Show(String.Format("xBook: SINF_Valida_PresupuestoCaptura: {0}", ex.Message))
        End Try

    End Function

End Class
