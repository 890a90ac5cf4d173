' Holds shared, late-bound handlers that react to edits in the document editor by reading ledger
' accounts, configuration and products from SQL Server and then adjusting the editor. Each handler
' takes the book as an untyped Object and reads fields from its header, detail or grid. It queries
' through EjecutaConsultaParametrizada or SqlHelper on CONFIG.SystemConnectionString and writes
' results back into fields, control flags or grid cells. The account-driven handlers look up
' eCuentaContable by cveCtaContable and branch on its CategoriaCuenta and TipoCuenta codes. Each
' handler catches its own errors, shows them in a message box and then returns False.
Imports System.Data.SqlClient

Imports LORVAVEX.PROCNASA.General
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.PROCNASA.Facturacion
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]


Partial Public Class xBook

    ''' <summary>
    ''' Sets the header's mandatory and read-only flags and the department from the ledger
    ''' account in the detail's "cveCtaContable". It does nothing when the account is empty or
    ''' has no row with num_Doc &gt; 0. Errors are shown in a message box and never rethrown;
    ''' the result is True once the account has been handled, False after an error.
    ''' </summary>
    Private Shared Function SINF_CategoriaCuenta(ByVal Book As Object, ByVal Sender As Object) As Boolean
        ' retVal stays False unless the Try body runs to the end, so any exception from the
        ' lookups or the late-bound editor calls yields False.
        Dim retVal As Boolean
        Try

            Dim cveCtaContable As String = ""

            ' Book is Object, so these calls are late-bound and resolved at run time; a member the
            ' object lacks raises an exception that lands in the Catch.
            If Book.HeaderDetail_Editor.objDocumentUI_Det IsNot Nothing Then
                cveCtaContable = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("cveCtaContable").ToString.Trim
            End If


            ' A blank account skips all work but still returns True.
            If Not String.IsNullOrEmpty(cveCtaContable) Then

                Dim dtIsNum_Doc_ECuentaContable As DataTable = Nothing
                ' Only account rows with num_Doc greater than zero count; the first such row
                ' drives both the category and the type decisions below.
                dtIsNum_Doc_ECuentaContable = EjecutaConsultaParametrizada("SELECT * FROM eCuentaContable" & _
                " WHERE (CveCtaContable = @CveCtaContable)" & _
                " And num_Doc > 0", CONFIG.SystemConnectionString, New SqlParameter("@CveCtaContable", cveCtaContable))


                If Not dtIsNum_Doc_ECuentaContable Is Nothing AndAlso dtIsNum_Doc_ECuentaContable.Rows.Count > 0 Then

                    ' Defaults to "S" so the category rules still apply when eConfigGral has no
                    ' row with num_Doc > 0; only a stored value other than "S" switches them off.
                    Dim lFuncionamientoPantallaDOS As String = "S"
                    Dim dt_ConfigGral As DataTable = Nothing
                    dt_ConfigGral = SqlHelper.ExecuteDatatable("SELECT * FROM eConfigGral" & _
                    " WHERE num_Doc > 0", CONFIG.SystemConnectionString)

                    If Not dt_ConfigGral Is Nothing AndAlso dt_ConfigGral.Rows.Count > 0 Then
                        lFuncionamientoPantallaDOS = dt_ConfigGral.Rows(0)("lFuncionamientoPantallaDOS").ToString.Trim
                    End If

                    If lFuncionamientoPantallaDOS = "S" Then

                        'OBTENER VALOR CONFIGURADO DE Categoria De Cuenta, DESDE CATALOGO
                        Dim L_CategoriaCuenta_Cat As String = ""
                        L_CategoriaCuenta_Cat = dtIsNum_Doc_ECuentaContable.Rows(0)("CategoriaCuenta").ToString.Trim
                        ' A blank category is treated as "N". Example: category "" becomes "N", so
                        ' NumReferencia, FechaDocumento and CveFlujo all end optional and
                        ' read-only; any code other than N, B or C leaves the flags as they were.
                        If L_CategoriaCuenta_Cat.ToString.Trim = "" Then L_CategoriaCuenta_Cat = "N"

                        If L_CategoriaCuenta_Cat = "N" Then

                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlMandatoryProperty("NumReferencia", False)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlMandatoryProperty("FechaDocumento", False)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlMandatoryProperty("CveFlujo", False)

                            'LOS HACE SOLO DE LECTURA "NumReferencia" Y "FechaDocumento"
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlReadOnlyProperty("NumReferencia", True)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlReadOnlyProperty("FechaDocumento", True)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlReadOnlyProperty("CveFlujo", True)

                        ElseIf L_CategoriaCuenta_Cat = "B" Then

                            ' For "B" only CveFlujo stays open: it becomes mandatory and editable
                            ' while the other two fields are optional and locked.
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlMandatoryProperty("NumReferencia", False)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlMandatoryProperty("FechaDocumento", False)
                            'AHORA EL CAMPO FLUJO ES OBLIGATORIO
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlMandatoryProperty("CveFlujo", True)

                            'LOS HACE SOLO DE LECTURA "NumReferencia" Y "FechaDocumento"
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlReadOnlyProperty("NumReferencia", True)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlReadOnlyProperty("FechaDocumento", True)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlReadOnlyProperty("CveFlujo", False)


                        ElseIf L_CategoriaCuenta_Cat = "C" Then

                            'LOS HACE OBLIGATORIOS LOS CAMPOS "NumReferencia" Y "FechaDocumento"
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlMandatoryProperty("NumReferencia", True)
                            ' For "C" the pattern inverts: NumReferencia and FechaDocumento become
                            ' mandatory and editable and CveFlujo is optional and locked; "C" is
                            ' also the category SINF_MuestraPagosAfacturas acts on.
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlMandatoryProperty("FechaDocumento", True)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlMandatoryProperty("CveFlujo", False)

                            'LOS HACE EDITABLES "NumReferencia" Y "FechaDocumento"
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlReadOnlyProperty("NumReferencia", False)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlReadOnlyProperty("FechaDocumento", False)
                            Book.HeaderDetail_Editor.objDocumentUI_Det.ChangeHeaderControlReadOnlyProperty("CveFlujo", True)

                        End If

                    End If 'lFuncionamientoPantallaDOS = "S" 


                    ' The department write happens whatever lFuncionamientoPantallaDOS holds; it
                    ' depends only on the account's TipoCuenta.
                    Dim L_TipoCuenta_Cat As String = ""
                    L_TipoCuenta_Cat = dtIsNum_Doc_ECuentaContable.Rows(0)("TipoCuenta").ToString.Trim


                    If L_TipoCuenta_Cat = "1" Or L_TipoCuenta_Cat = "2" Or L_TipoCuenta_Cat = "3" Then 'SI ES UNA CUENTA CONTABLE, CONFIGURAR EL NO. DE DEPARTAMENTO = 50, EL CUAL ES EL DISEÑO CONTABLE 

                        ' Other TipoCuenta values leave CveDepartamento untouched.
                        Book.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("CveDepartamento", "50")

                    End If

                End If

            End If


            retVal = True
        Catch ex As Exception
            MessageBox.Show(String.Format("SINF_CategoriaCuenta: {0}", ex.Message))
        End Try

        Return retVal
    End Function


    ''' <summary>
    ''' Copies CveBusqueda1 into CveBusqueda2 on the header document (objDocumentUI_Enc),
    ''' overwriting it; a blank source leaves CveBusqueda2 unchanged. Returns True unless an
    ''' exception was shown.
    ''' </summary>
    Private Shared Function SINF_CveBusqueda2(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Dim retVal As Boolean
        Try

            Dim cveCtaContable As String = ""

            If Book.HeaderDetail_Editor.objDocumentUI_Enc IsNot Nothing Then
                cveCtaContable = Book.HeaderDetail_Editor.objDocumentUI_Enc.GetFieldValue("CveBusqueda1").ToString.Trim
            End If

            If Not String.IsNullOrEmpty(cveCtaContable) Then
                Book.HeaderDetail_Editor.objDocumentUI_Enc.WriteinHeaderField("CveBusqueda2", cveCtaContable)
            End If

            retVal = True
        Catch ex As Exception
            MessageBox.Show(String.Format("SINF_CveBusqueda2: {0}", ex.Message))
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Opens the payments-to-invoices form with the outstanding balance of the invoice named by the
    ''' detail's NumReferencia, but only when the detail's account has category "C". Both the
    ''' account and the reference must be non-blank. Every path without an exception returns True,
    ''' whether or not the form opened.
    ''' </summary>
    Private Shared Function SINF_MuestraPagosAfacturas(ByVal Book As Object, ByVal sender As Object) As Boolean
        Dim retVal As Boolean
        Try

            Dim cveCtaContable As String = ""
            Dim NumReferencia As String = ""
            Dim monto As String = "0"
            ' Captured once at entry and handed to the form as its date.
            Dim FechaActual As DateTime = Now

            If Book.HeaderDetail_Editor.objDocumentUI_Det IsNot Nothing Then
                cveCtaContable = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("cveCtaContable").ToString.Trim
                NumReferencia = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("NumReferencia").ToString.Trim
            End If

            ' Both values are already strings, so the non-short-circuit And only means both must
            ' be non-empty.
            If Not String.IsNullOrEmpty(cveCtaContable) And Not String.IsNullOrEmpty(NumReferencia) Then

                Dim dtIsNum_Doc_ECuentaContable As DataTable = Nothing
                dtIsNum_Doc_ECuentaContable = EjecutaConsultaParametrizada("SELECT * FROM eCuentaContable" & _
                " WHERE (CveCtaContable = @CveCtaContable)" & _
                " And num_Doc > 0", CONFIG.SystemConnectionString, New SqlParameter("@CveCtaContable", cveCtaContable))

                If Not dtIsNum_Doc_ECuentaContable Is Nothing AndAlso dtIsNum_Doc_ECuentaContable.Rows.Count > 0 Then

                    Dim L_iTipoCuenta As String = ""
                    Dim L_CategoriaCuenta As String = dtIsNum_Doc_ECuentaContable.Rows(0)("CategoriaCuenta").ToString.Trim
                    L_iTipoCuenta = dtIsNum_Doc_ECuentaContable.Rows(0)("TipoCuenta").ToString.Trim

                    ' Only category "C" accounts open the form; other categories fall through to
                    ' True with nothing shown.
                    If L_CategoriaCuenta = "C" Then

                        If L_iTipoCuenta = "1" Then

                            Dim dtSaldo As DataTable = Nothing
                            ' TipoCuenta "1" uses the receivable balance function and "2" the
                            ' payable one. TOP(1) keeps a single row, and if ePoliza has no row
                            ' with num_Doc > 0 no row comes back and monto stays "0".
                            dtSaldo = EjecutaConsultaParametrizada("SELECT TOP(1) DBO.FNT_SEMAFOROSALDOCXCFACTURA(@CveCtaContable,@NumReferencia) AS SALDO FROM ePoliza" & " WHERE num_Doc>0", CONFIG.SystemConnectionString, New SqlParameter("@CveCtaContable", cveCtaContable), New SqlParameter("@NumReferencia", NumReferencia))
                            If Not dtSaldo Is Nothing AndAlso dtSaldo.Rows.Count > 0 Then
                                monto = dtSaldo.Rows(0)("SALDO").ToString.Trim
                            End If

                        End If

                        If L_iTipoCuenta = "2" Then

                            Dim dtSaldo As DataTable = Nothing
                            dtSaldo = EjecutaConsultaParametrizada("SELECT TOP(1) DBO.fnt_CXP_SaldoXFactura(@CveCtaContable,@NumReferencia) AS SALDO FROM ePoliza" & " WHERE num_Doc>0", CONFIG.SystemConnectionString, New SqlParameter("@CveCtaContable", cveCtaContable), New SqlParameter("@NumReferencia", NumReferencia))
                            If Not dtSaldo Is Nothing AndAlso dtSaldo.Rows.Count > 0 Then
                                monto = dtSaldo.Rows(0)("SALDO").ToString.Trim
                            End If

                        End If

                        '05-08-16 ABRIRA PANTALLA PAGoS A FACTURAS
                        If monto.ToString.Trim = "" Then monto = "0"
                        ' monto is passed as text; a NULL SALDO reads as "" and is turned into "0"
                        ' just above. Example: category "C" with TipoCuenta "3" runs no balance
                        ' query, so the form opens with "0".
                        Call frmPagosAfacturas(cveCtaContable, NumReferencia, monto, FechaActual, True)

                        retVal = True
                        Return retVal

                    End If

                End If

            End If

            retVal = True

        Catch ex As Exception
            MessageBox.Show("xBook: SINF_Valida_MuestraPagosAfacturas: " + ex.Message)
        End Try

        Return retVal
    End Function


    ''' <summary>
    ''' Fills the current grid row's price list and unit price from eProduct, choosing the price
    ''' column by the document's ListaPrecios. It acts only when the row's CodigoPrincipal is
    ''' non-blank, and it looks the product up by matching the row's idProducto against num_doc.
    ''' </summary>
    Private Shared Function Clinica_ListaDePrecio(ByVal Book As Object, ByVal sender As Object) As Boolean
        Dim retVal As Boolean
        Try

            Dim Dg_Grid As DataGridView = Nothing
            Dim ListaDePrecio As String = ""
            Dim CodigoPrincipalCell As String = ""
            Dim idProductoCell As String = ""
            Dim PrecioUnitario As Double = 0.0

            'OBTIENE EL VALOR DEL CODIGO PRINCIPAL DEL TEXTO EN CURSO DEL EVENTO QUE LLAMA A ESTA FUNCIÓN

            If Book.objDocumentUI IsNot Nothing Then

                Try
                    ' sender must be the DataGridView that raised the event; a failed conversion
                    ' is shown here and execution continues with Dg_Grid still Nothing.
                    Dg_Grid = sender
                Catch ex As Exception
                    MessageBox.Show(String.Format("Clinica_ListaDePrecio: {0}", ex.Message))
                End Try
                ListaDePrecio = Book.objDocumentUI.GetFieldValue("ListaPrecios").ToString.Trim

                ' Convert.ToString turns a Nothing or DBNull cell into "", so an empty code counts
                ' as blank instead of throwing.
                If Convert.ToString(Dg_Grid.CurrentRow.Cells("CodigoPrincipal").Value).Trim <> "" Then
                    CodigoPrincipalCell = Dg_Grid.CurrentRow.Cells("CodigoPrincipal").Value.ToString.Trim
                End If

            End If
            If Not String.IsNullOrEmpty(CodigoPrincipalCell) Then

                If String.IsNullOrEmpty(ListaDePrecio) Then
                    ' A blank price list defaults to "A", which reads ValorUnitario.
                    ListaDePrecio = "A"
                End If

                idProductoCell = Dg_Grid.CurrentRow.Cells("idProducto").Value.ToString.Trim

                Dim dtEmpaqueProducto As DataTable = Nothing
                dtEmpaqueProducto = EjecutaConsultaParametrizada("SELECT * FROM eProduct WHERE num_doc = @num_doc", CONFIG.SystemConnectionString, New SqlParameter("@num_doc", idProductoCell))

                If Not dtEmpaqueProducto Is Nothing AndAlso dtEmpaqueProducto.Rows.Count > 0 Then

                    ' Example: list "B" reads PrecioDeVenta2, and the text is converted implicitly
                    ' to Double, so "12.50" becomes 12.5 under the current culture; non-numeric
                    ' text raises an error caught below. A list other than A, B or C leaves
                    ' PrecioUnitario at 0, which is still written to the row.
                    Select Case ListaDePrecio
                        Case "A"
                            PrecioUnitario = dtEmpaqueProducto.Rows(0)("ValorUnitario").ToString.Trim
                        Case "B"
                            PrecioUnitario = dtEmpaqueProducto.Rows(0)("PrecioDeVenta2").ToString.Trim
                        Case "C"
                            PrecioUnitario = dtEmpaqueProducto.Rows(0)("PrecioDeVenta3").ToString.Trim

                    End Select

                    ' Both cells are written only when the product row exists; otherwise the row
                    ' keeps its previous values.
                    Dg_Grid.CurrentRow.Cells("ListaPrecioDet").Value = ListaDePrecio
                    Dg_Grid.CurrentRow.Cells("PrecioUnitario").Value = PrecioUnitario

                End If

            End If
            retVal = True
        Catch ex As Exception
            MessageBox.Show(String.Format("Clinica_ListaDePrecio: {0}", ex.Message))
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Runs a query with the given SqlParameter objects and returns the result in a new DataTable,
    ''' which is empty, not Nothing, when no rows match. Values travel as parameters rather than
    ''' being concatenated into the SQL text. Exceptions are not caught here, so they surface in the
    ''' calling handler's message box.
    ''' </summary>
    Private Shared Function EjecutaConsultaParametrizada(ByVal consulta As String, ByVal cadenaConexion As String, ByVal ParamArray parametros() As SqlParameter) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(cadenaConexion)
            Using cmd As New SqlCommand(consulta, cn)
                ' A SqlParameter already owned by another command's collection cannot be added
                ' again, so callers build fresh ones per call with New SqlParameter.
                cmd.Parameters.AddRange(parametros)
                Using da As New SqlDataAdapter(cmd)
                    ' Fill opens the closed connection itself and closes it afterwards; the Using
                    ' blocks then dispose the adapter, command and connection in reverse order.
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

End Class
