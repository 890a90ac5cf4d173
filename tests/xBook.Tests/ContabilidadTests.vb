Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.MINETRA.xBook
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>Contabilidad: the journal (book ePoliza) and its detail editor, budgets and payments.</summary>
Public Class ContabilidadTests

    ''' <summary>
    ''' Connection string of the database built by the constructor. Tests use it to add their own
    ''' rows through SqlHelper before opening a form.
    ''' </summary>
    Private ReadOnly cadena As String

    Public Sub New()
        ' Three accounts are seeded: 1101, 5101 and 6101, whose last columns are 'C', 'N' and 'B'.
        ' Account 5101 is related to department 50, with detail departments 12 and 14. Journal
        ' header 1 has CveBusqueda1 'CLIENTES', and four lines on 1101. F-1 is charged 1000 and
        ' credited 400, so its balance is 1000 − 400 = 600. F-2 is charged 500 and credited 500,
        ' so its balance is 0.
        cadena = NuevaBase("INSERT INTO eCuentaContable VALUES (1,0,1,'1101','1','C'),(2,0,2,'5101','5','N'),(3,0,3,'6101','6','B')",
                           "INSERT INTO eRelCuentaDepto VALUES (1,50,1,'5101')", "INSERT INTO eRelCuentaDepto_Det VALUES (1,1,1,'12'),(1,1,2,'14')",
                           "INSERT INTO ePolizaENC (CVE_ENC,CVE_BLOQ,NUM_DOC,CveBusqueda1) VALUES (1,41,1,'CLIENTES')",
                           "INSERT INTO ePoliza (CVE_ENC,NUM_DOC,IDDET,CveCtaContable,CveDepartamento,NumReferencia,FechaDocumento,FechaPoliza,Cargo,Credito,ReferenciaMovto) VALUES " &
                           "(1,1,1,'1101','50','F-1','2026-12-01','2026-12-02',1000,0,'Factura 1'),(1,1,2,'1101','50','F-1','2026-12-05','2026-12-06',0,400,'Pago 1')," &
                           "(1,1,3,'1101','50','F-2','2026-12-03','2026-12-04',500,0,'Factura 2'),(1,1,4,'1101','50','F-2','2026-12-08','2026-12-09',0,500,'Pago 2')")
    End Sub

    ''' <summary>
    ''' Opens journal document 1 and writes the account and department into the detail editor's
    ''' fields (objDocumentUI_Det), which is where the detail-level rules and functions read them.
    ''' </summary>
    Private Function Poliza(cuenta As String, depto As String) As BookEditForm
        Dim forma = Abrir("ePoliza", 1)
        forma.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("CveCtaContable", cuenta)
        forma.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("CveDepartamento", depto)
        Return forma
    End Function

    ''' <summary>
    ''' Runs a validation rule by default, or a field function when validacion is False. The
    ''' detail's CveDepartamento control is the sender. If(respuestas, {}) turns Nothing into an
    ''' empty array, so no dialog answers are queued.
    ''' </summary>
    Private Function EnDetalle(forma As BookEditForm, nombre As String, Optional validacion As Boolean = True, Optional respuestas As String() = Nothing) As Tuple(Of Boolean, List(Of String))
        Dim remitente = forma.HeaderDetail_Editor.objDocumentUI_Det.Campo("CveDepartamento")
        If validacion Then Return Ejecutar(Function() xBook.Validacion_Avanzada_(forma, remitente, nombre), If(respuestas, {}))
        Return Ejecutar(Function() xBook.Funcion_Avanzada_(forma, remitente, nombre), If(respuestas, {}))
    End Function

    <Fact>
    Public Sub Cuenta_y_departamento_segun_tipo_de_cuenta_y_relacion()
        ' Account 1101 passes only with department 50. Department 12 is rejected with the message
        ' naming [50].
        Assert.True(EnDetalle(Poliza("1101", "50"), "SINF_Valida_CuentaDepto").Item1)
        Assert.Contains("Cuentas de Balance solo pueden cargar en Departamento [50]", EnDetalle(Poliza("1101", "12"), "SINF_Valida_CuentaDepto").Item2.Single)
        ' Account 6101 with department 50 is rejected, and the rule also blanks CveDepartamento.
        Dim forma = Poliza("6101", "50")
        Assert.False(EnDetalle(forma, "SINF_Valida_CuentaDepto").Item1)
        Assert.Equal("", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("CveDepartamento"))
        ' Department 14 is one of 5101's related detail departments and passes. Department 13 is
        ' not related, so it is rejected with a message, and the field is blanked.
        Assert.True(EnDetalle(Poliza("5101", "14"), "SINF_Valida_CuentaDepto").Item1)
        forma = Poliza("5101", "13")
        Dim r = EnDetalle(forma, "SINF_Valida_CuentaDepto")
        Assert.False(r.Item1)
        Assert.Contains("no puede cargar en este Departamento", r.Item2.Single)
        Assert.Equal("", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("CveDepartamento"))
    End Sub

    <Fact>
    Public Sub Relacion_cuenta_departamento_del_sistema_contable()
        ' With the form's starting system and with system 4, department 13 passes for 5101. With
        ' system 3 it is rejected, while department 12, a related one, passes again.
        SqlHelper.ExecuteNonQuery("INSERT INTO SISTEMASCONTABLES VALUES (3,50),(4,0)", cadena)
        Dim forma = Poliza("5101", "13")
        Assert.True(EnDetalle(forma, "SistContablesValidaCuentaDepto").Item1)
        forma.AccountingSystemId = 4
        Assert.True(EnDetalle(forma, "SistContablesValidaCuentaDepto").Item1)
        forma.AccountingSystemId = 3
        Assert.False(EnDetalle(forma, "SistContablesValidaCuentaDepto").Item1)
        forma.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("CveDepartamento", "12")
        Assert.True(EnDetalle(forma, "SistContablesValidaCuentaDepto").Item1)
    End Sub

    <Fact>
    Public Sub Presupuesto_ya_capturado_para_cuenta_depto_y_anio()
        ' Budget 1 already covers 5101 / 12 / 2026. A new document (number 0) with the same three
        ' fields is refused, and the message names document (1).
        SqlHelper.ExecuteNonQuery("INSERT INTO ePresupuesto VALUES (1,51,1,'5101','12','2026')", cadena)
        Dim forma = Abrir("ePresupuesto", 0, "CveCtaContable=5101", "CveDepartamento=12", "cveAnioEjer=2026")
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "cveAnioEjer"), "SINF_Valida_PresupuestoCaptura"))
        Assert.False(r.Item1)
        Assert.Contains("documento: (1)", r.Item2.Single)
        ' Reopening document 1 itself passes, so the rule does not count the document being edited
        ' as a duplicate.
        forma = Abrir("ePresupuesto", 1)
        Assert.True(xBook.Validacion_Avanzada_(forma, Campo(forma, "cveAnioEjer"), "SINF_Valida_PresupuestoCaptura"))
    End Sub

    <Fact>
    Public Sub Facturas_del_cliente_con_saldo_pendiente()
        Dim forma = Poliza("1101", "50")
        ' The answer "row:0" picks the first row of the invoice list. The dialog text reports 2
        ' rows.
        Dim r = EnDetalle(forma, "cxcObtenerFacturasDelCliente", False, {"row:0"})
        Assert.True(r.Item1)
        Assert.Contains("2 renglones", r.Item2.Single)
        ' The chosen row fills NumReferencia and FechaDocumento from the F-1 invoice line dated
        ' 2026-12-01, not from its payment line.
        Assert.Equal("F-1", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("NumReferencia"))
        Assert.Equal(New Date(2026, 12, 1), forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("FechaDocumento"))
        ' With the account blanked, the function only asks for an account.
        forma.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("CveCtaContable", "")
        r = EnDetalle(forma, "cxcObtenerFacturasDelCliente", False)
        Assert.Contains("Favor de capturar una Cuenta Contable", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub Clave_de_busqueda_y_cuentas_referenciadas()
        Dim forma = Abrir("ePoliza", 1)
        ' Runs with no sender control. It copies the journal header's CveBusqueda1 into
        ' CveBusqueda2.
        Assert.True(xBook.Funcion_Avanzada_(forma, Nothing, "SINF_CveBusqueda2"))
        Assert.Equal("CLIENTES", forma.objDocumentUI.GetFieldValue("CveBusqueda2"))
        ' The client 77 row in dbenc346 carries 'BAN-77', which the function writes into
        ' NumeroBANAMEX.
        SqlHelper.ExecuteNonQuery("INSERT INTO dbenc346 VALUES (1,346,1,77,'SAN-77','BAN-77')", cadena)
        forma = Abrir("eClientesReferencias", 0, "ClientId=77")
        Assert.True(xBook.Funcion_Avanzada_(forma, Campo(forma, "ClientId"), "ObtenerCuentasReferenciadas"))
        Assert.Equal("BAN-77", forma.objDocumentUI.GetFieldValue("NumeroBANAMEX"))
    End Sub

    <Fact>
    Public Sub Categoria_de_la_cuenta_por_SQL_Server()
        ' For 1101, the function makes NumReferencia mandatory and replaces department 10 with 50.
        Dim forma = Poliza("1101", "10")
        Assert.True(EnDetalle(forma, "SINF_CategoriaCuenta", False).Item1)
        Assert.True(forma.HeaderDetail_Editor.objDocumentUI_Det.Campo("NumReferencia").Mandatory)
        Assert.Equal("50", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("CveDepartamento"))
        ' An account missing from eCuentaContable still returns True and leaves the department as
        ' typed.
        forma = Poliza("9999", "10")
        Assert.True(EnDetalle(forma, "SINF_CategoriaCuenta", False).Item1)
        Assert.Equal("10", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("CveDepartamento"))
    End Sub

    <Fact>
    Public Sub Pagos_a_facturas_de_cliente_y_de_proveedor_por_SQL_Server()
        ' Account 2101 gets reference P-9 with a charge of 200 and a credit of 750. Its expected
        ' balance is 750 − 200 = 550, credits minus charges. For 1101 / F-1 the balance is 1000 −
        ' 400 = 600, charges minus credits.
        SqlHelper.ExecuteNonQuery("INSERT INTO eCuentaContable VALUES (4,0,4,'2101','2','C');" &
                                  "INSERT INTO ePoliza (CVE_ENC,NUM_DOC,IDDET,CveCtaContable,NumReferencia,Cargo,Credito) VALUES (1,1,5,'2101','P-9',200,0),(1,1,6,'2101','P-9',0,750)", cadena)
        ' Each case is account|reference|expected balance text, split on '|'.
        For Each caso In {"1101|F-1|Saldo: 600", "2101|P-9|Saldo: 550"}
            Dim partes = caso.Split("|"c)
            Dim forma = Poliza(partes(0), "50")
            forma.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("NumReferencia", partes(1))
            Dim r = EnDetalle(forma, "SINF_MuestraPagosAfacturas", False)
            Assert.True(r.Item1)
            Assert.Contains($"Pagos a facturas {partes(0)} / {partes(1)}   {partes(2)}", r.Item2.Single)
            Assert.Contains("2 renglones", r.Item2.Single)
        Next
    End Sub

    <Fact>
    Public Sub validaimportescontrapagos_cuadra_importes_y_pagos()
        ' Payments document 1 has two detail lines. Both amount columns add up to 150 (100 + 50
        ' and 60 + 90), so the handler passes.
        SqlHelper.ExecuteNonQuery("INSERT INTO CXC_PagosENC VALUES (1,52,1,'C1');INSERT INTO CXC_PagosDET VALUES (1,1,1,'F-1',100,60),(1,1,2,'F-2',50,90)", cadena)
        Dim forma = Abrir("CXC_Pagos", 1)
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "validaimportescontrapagos", "", ""))
        ' Lowering the second row's Pagos to 89.5 makes the totals differ, and the handler reports
        ' that they do not match.
        forma.BookDataset.dtDet.Rows(1)("Pagos") = 89.5
        Dim r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "validaimportescontrapagos", "", ""))
        Assert.False(r.Item1)
        Assert.Contains("no cuadra", r.Item2.Single)
    End Sub

End Class
