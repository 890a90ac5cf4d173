Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.MINETRA.xBook

''' <summary>Inventarios: documents, transfers, physical counts and the product catalogue.</summary>
Public Class InventariosTests

    ''' <summary>
    ''' Seeds a fresh database shared by every test in this class. Product A1 holds 10 units worth
    ''' 250 in total, so its average cost is 250 / 10 = 25, the price most tests expect. A1 is also
    ''' bounded by a minimum of 20 and a maximum of 30. Product A2 has no stock, no cost and no
    ''' price bounds. Saved document 7 is a purchase entry from supplier P1 with invoice F-1 and six
    ''' A1 at 24. Saved document 8 is of type 3, tied to department D1, with two A1 at 25.
    ''' </summary>
    Public Sub New()
        NuevaBase("INSERT INTO INV_Config_GeneralENC VALUES (1,2,1, 5,1,4,2,3, 'S',10)",
                  "INSERT INTO INV_TipoDocumentoENC VALUES (1,3,1,1,'Entrada por compra','E'),(2,3,2,3,'Salida por consumo','S')",
                  "INSERT INTO eProduct (CVE_ENC,CVE_BLOQ,NUM_DOC,Clave,Descripcion,Exis_TeorU,Exis_TeorC,Ult_Prec,Impuesto,IEPS,PrecioMinimo,PrecioMaximo) VALUES " &
                  "(1,4,1,'A1','Tornillo',10,250,20,16,0,20,30),(2,4,2,'A2','Tuerca',0,0,0,16,0,NULL,NULL)",
                  "INSERT INTO INV_DocumentoGeneralENC (CVE_ENC,CVE_BLOQ,NUM_DOC,Id,Documento,TipodeDocumento,Estatus,ClaveProveedor,NombreProveedor,Factura,OrdendeCompra,PorImpuestos,ClaveDepartamen,NombreDepartame) VALUES " &
                  "(7,5,7,7,7,1,'A','P1','Proveedor Uno','F-1','',16,NULL,NULL),(8,5,8,8,8,3,'A',NULL,NULL,NULL,NULL,NULL,'D1','Almacén central')",
                  "INSERT INTO INV_DocumentoGeneralDET (CVE_ENC,NUM_DOC,IDDET,Codigo,Descripcion,Cantidad,PrecioUnitario) VALUES (7,7,1,'A1','Tornillo',6,24),(8,8,1,'A1','Tornillo',2,25)")
    End Sub

    ''' <summary>A new inventory document of the given type with its detail lines (Codigo, Cantidad, PrecioUnitario, PorcIVA).</summary>
    Private Function Documento(tipo As Integer, ParamArray lineas As String()) As BookEditForm
        ' Each line string is split on commas into code, quantity, unit price and IVA percent, and
        ' the parts are pasted unquoted into the SQL, so the text NULL stores a null column. The
        ' rows go under record NUM_DOC 0 with IDDET numbered from 1, in the order given.
        For i = 0 To lineas.Length - 1
            Dim p = lineas(i).Split(","c)
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery($"INSERT INTO INV_DocumentoGeneralDET (CVE_ENC,NUM_DOC,IDDET,Codigo,Cantidad,PrecioUnitario,PorcIVA) VALUES (20,0,{i + 1},'{p(0)}',{p(1)},{p(2)},{p(3)})", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Next
        ' Opens the unsaved record 0, which picks up the detail rows just inserted. The header
        ' starts with the requested document type and TipodeIVA 2.
        Return Abrir("INV_DocumentoGeneral", 0, "TipodeDocumento=" & tipo, "TipodeIVA=2")
    End Function

    ''' <summary>
    ''' Puts the grid into edit on the given row and column before running the rule, so the rule
    ''' sees that cell as the one being edited. The answers are handed to Ejecutar for any prompts
    ''' the rule raises. In the result, Item1 holds the rule's outcome and Item2 the messages shown.
    ''' </summary>
    Private Function EnRenglon(forma As BookEditForm, renglon As Integer, columna As String, regla As String, ParamArray respuestas As String()) As Tuple(Of Boolean, List(Of String))
        forma.EditarRenglon(renglon, columna)
        Return Ejecutar(Function() xBook.Validacion_Avanzada_(forma, forma.dgvdetail, regla), respuestas)
    End Function

    ''' <summary>
    ''' Reads the value from the visible grid, not from the dataset, so asserts check what the rule
    ''' wrote back to the screen.
    ''' </summary>
    Private Function Celda(forma As BookEditForm, renglon As Integer, columna As String) As Object
        Return forma.dgvdetail.Rows(renglon).Cells(columna).Value
    End Function

    <Fact>
    Public Sub ValidaClave_llena_el_renglon_y_limita_la_salida_a_la_existencia()
        ' Type 3 is the seeded exit type "Salida por consumo". Row 0 asks for 4 units of A1 with
        ' no price, and row 1 asks for 1 unit of A2 at 5.
        Dim forma = Documento(3, "A1,4,NULL,NULL", "A2,1,5,16")
        Dim r = EnRenglon(forma, 0, "Codigo", "Inventarios_ValidaClave")
        Assert.True(r.Item1)
        Assert.Equal("Tornillo", Celda(forma, 0, "Descripcion"))
        Assert.Equal(25D, CDec(Celda(forma, 0, "PrecioUnitario")))
        ' The value 116 matches the first row alone: 4 × 25 = 100, plus 16 %.
        Assert.Equal("116", forma.objDocumentUI.GetFieldValue("TotalGeneral"))
        ' Asking for 15 units exceeds A1's stock of 10. The rule rejects the row and lowers the
        ' cell to 10.
        forma.BookDataset.dtDet.Rows(0)("Cantidad") = 15
        r = EnRenglon(forma, 0, "Codigo", "Inventarios_ValidaClave")
        Assert.False(r.Item1)
        Assert.Contains("existencia en almacen es de: 10", r.Item2.Single)
        Assert.Equal(10D, CDec(Celda(forma, 0, "Cantidad")))
        ' Row 1 is changed to repeat A1, which is already captured on row 0, so the rule rejects
        ' it as a duplicate code.
        forma.BookDataset.dtDet.Rows(1)("Codigo") = "A1"
        r = EnRenglon(forma, 1, "Codigo", "Inventarios_ValidaClave")
        Assert.False(r.Item1)
        Assert.Contains("ya fue capturado : A1", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub ValidaClave_en_documento_guardado_promedia_sobre_la_existencia_guardada()
        ' Adds a second line to saved document 8: three units of A2 at 5.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO INV_DocumentoGeneralDET (CVE_ENC,NUM_DOC,IDDET,Codigo,Cantidad,PrecioUnitario) VALUES (8,8,2,'A2',3,5)", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        ' Row 0 asks for 12 units of A1, more than the 10 in stock. It passes only because this
        ' document is tied to saved document 8, which already holds 2 units, so 10 + 2 = 12.
        Dim forma = Documento(3, "A1,12,NULL,16", "A2,2,5,16")
        forma.objDocumentUI.WriteinHeaderField("Documento", "8")
        Assert.True(EnRenglon(forma, 0, "Codigo", "Inventarios_ValidaClave").Item1)
        Assert.Equal(25D, CDec(Celda(forma, 0, "PrecioUnitario")))
        Assert.True(EnRenglon(forma, 1, "Codigo", "Inventarios_ValidaClave").Item1)
        ' A2 has no stock or cost in eProduct, so the expected price of 5 matches the line just
        ' added to document 8.
        Assert.Equal(5D, CDec(Celda(forma, 1, "PrecioUnitario")))
    End Sub

    <Fact>
    Public Sub Entradas_por_devolucion_en_documento_nuevo_descuentan_lo_ya_devuelto()
        ' Adds two entry types: code 4, "Entrada por devolución", and code 15, "Entrada sin
        ' cargo". Record 30 issued 10 units of A1. Record 31 already returned 4 of them against
        ' record 30.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO INV_TipoDocumentoENC VALUES (3,3,3,4,'Entrada por devolución','E'),(4,3,4,15,'Entrada sin cargo','E');" &
            "INSERT INTO INV_DocumentoGeneralENC (CVE_ENC,CVE_BLOQ,NUM_DOC,Documento,TipodeDocumento,Estatus,DocDevolucion) VALUES (30,5,30,30,13,'A',NULL),(31,5,31,31,15,'A','30');" &
            "INSERT INTO INV_DocumentoGeneralDET (CVE_ENC,NUM_DOC,IDDET,Codigo,Cantidad,PrecioUnitario) VALUES (30,30,1,'A1',10,24),(31,31,1,'A1',4,24)", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim forma = Documento(4, "A1,1,NULL,16")
        forma.objDocumentUI.WriteinHeaderField("DocDevolucion", "8")
        Assert.True(EnRenglon(forma, 0, "Codigo", "Inventarios_ValidaClave").Item1)
        ' With DocDevolucion set to 8, the line still gets A1's average price of 25.
        Assert.Equal(25D, CDec(Celda(forma, 0, "PrecioUnitario")))
        forma.objDocumentUI.WriteinHeaderField("TipodeDocumento", "15")
        forma.objDocumentUI.WriteinHeaderField("DocDevolucion", "30")
        ' Only 10 − 4 = 6 units of record 30 remain to be returned, so asking for 8 produces the
        ' warning. Item1 stays True, so the rule reports the limit without rejecting the row.
        forma.BookDataset.dtDet.Rows(0)("Cantidad") = 8
        Dim r = EnRenglon(forma, 0, "Codigo", "Inventarios_ValidaClave")
        Assert.True(r.Item1)
        Assert.Contains("Solo se puede regresar 6 articulos", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub ValidaClave_pide_primero_el_tipo_de_documento()
        ' Type 0 stands for no document type. The rule reports the missing type but still returns
        ' True.
        Dim forma = Documento(0, "A1,4,NULL,NULL")
        Dim r = EnRenglon(forma, 0, "Codigo", "Inventarios_ValidaClave")
        Assert.True(r.Item1)
        Assert.Contains("Primero debe capturar Tipo de Documento", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub UnidadSalida_deja_la_existencia_mas_lo_que_ya_tiene_el_documento()
        ' Moves saved document 8, which holds 2 units of A1, to document number 9 of type 3. The
        ' new record then refers to it through its Documento header.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("UPDATE INV_DocumentoGeneralENC SET Documento = 9, TipodeDocumento = 3 WHERE NUM_DOC = 8", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim forma = Documento(3, "A1,20,25,16")
        forma.objDocumentUI.WriteinHeaderField("Documento", "9")
        ' The allowed quantity is 10 in stock plus the 2 units already on document 9, which gives
        ' 12. Asking for 20 is rejected, and the cell is lowered to 12.
        Dim r = EnRenglon(forma, 0, "Cantidad", "Inventarios_ValidaTotalesDet")
        Assert.False(r.Item1)
        Assert.Contains("Solo puede dar salida a 12 unidades", r.Item2.Single)
        Assert.Equal(12D, CDec(Celda(forma, 0, "Cantidad")))
    End Sub

    <Fact>
    Public Sub ValidaTotalesDet_suma_el_detalle_en_el_encabezado()
        ' Row 0 is 2 × 25 = 50 with 16 % IVA, which is 8. Row 1 has quantity 0 and adds nothing,
        ' so the header subtotal is 50 and the grand total is 58.
        Dim forma = Documento(3, "A1,2,25,16", "A2,0,5,16")
        Dim r = EnRenglon(forma, 0, "Cantidad", "Inventarios_ValidaTotalesDet")
        Assert.True(r.Item1)
        Assert.Equal(8D, CDec(Celda(forma, 0, "ValorIVA")))
        Assert.Equal("50", forma.objDocumentUI.GetFieldValue("TotalSubTotal"))
        Assert.Equal("58", forma.objDocumentUI.GetFieldValue("GranTotal"))
    End Sub

    <Fact>
    Public Sub ValidaPrecioU_pide_confirmar_fuera_de_rango_y_solo_el_nivel_1_lo_autoriza()
        ' Type 1 is a purchase entry. A price of 35 is above A1's maximum of 30, and the answer
        ' "No" to the prompt leaves the row rejected.
        Dim forma = Documento(1, "A1,1,35,16")
        Dim r = EnRenglon(forma, 0, "PrecioUnitario", "Inventarios_ValidaPrecioU", "No")
        Assert.False(r.Item1)
        Assert.Contains("mayor que el máximo definido: 30", r.Item2.Single)
        ' The user level is global state shared with the other tests. Only level 1 turns a "Yes"
        ' into acceptance; at level 2, "Yes" is still rejected.
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.Nivel = 1
        r = EnRenglon(forma, 0, "PrecioUnitario", "Inventarios_ValidaPrecioU", "Yes")
        Assert.True(r.Item1)
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.Nivel = 2
        Assert.False(EnRenglon(forma, 0, "PrecioUnitario", "Inventarios_ValidaPrecioU", "Yes").Item1)
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.Nivel = 1
        ' A2 has no minimum or maximum price, so a price of 5 passes even when the prompt is
        ' answered "No".
        forma.BookDataset.dtDet.Rows(0)("Codigo") = "A2"
        forma.BookDataset.dtDet.Rows(0)("PrecioUnitario") = 5
        Assert.True(EnRenglon(forma, 0, "PrecioUnitario", "Inventarios_ValidaPrecioU", "No").Item1)
    End Sub

    <Fact>
    Public Sub ValidaPrecioU_avisa_un_precio_lejos_del_promedio()
        ' Turns off the TopeDePrecios setting, so the minimum and maximum price no longer decide
        ' the result. A price of 29 is 4 away from the average of 25 and raises the warning. A
        ' price of 26 is 1 away and passes without any answer.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("UPDATE INV_Config_GeneralENC SET TopeDePrecios = 'N'", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim forma = Documento(1, "A1,1,29,16")
        Dim r = EnRenglon(forma, 0, "PrecioUnitario", "Inventarios_ValidaPrecioU", "No")
        Assert.False(r.Item1)
        Assert.Contains("Precio muy diferente al promedio: 25", r.Item2.Single)
        forma.BookDataset.dtDet.Rows(0)("PrecioUnitario") = 26
        Assert.True(EnRenglon(forma, 0, "PrecioUnitario", "Inventarios_ValidaPrecioU").Item1)
    End Sub

    <Fact>
    Public Sub ValidaTotalesEnc_aplica_descuento_e_IVA()
        ' Sets a 10 % discount on a subtotal of 1000, which leaves 900. IVA is 16 % of 900 = 144,
        ' so TotalGeneral is 900 + 144 = 1044. GranTotal is 1044 − 4 = 1040, after RetIVA of 4.
        Dim forma = Abrir("INV_DocumentoGeneral", 0, "TipoDescuento=1", "Descuento=10", "TotalSubTotal=1000", "TipodeIVA=1", "PorImpuestos=16", "RetIVA=4")
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "Descuento"), "Inventarios_ValidaTotalesEnc"))
        Assert.True(r.Item1)
        Assert.Equal("144", forma.objDocumentUI.GetFieldValue("TotalImpuestos"))
        Assert.Equal("1044", forma.objDocumentUI.GetFieldValue("TotalGeneral"))
        Assert.Equal("1040", forma.objDocumentUI.GetFieldValue("GranTotal"))
        Assert.True(CType(Campo(forma, "TotalImpuestos").Editor, TextBox).ReadOnly)
        ' With the discount field empty, the same rule returns False.
        forma.objDocumentUI.WriteinHeaderField("Descuento", "")
        r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "Descuento"), "Inventarios_ValidaTotalesEnc"))
        Assert.False(r.Item1)
    End Sub

    <Fact>
    Public Sub Documentos_de_entrada_y_de_salida_de_origen()
        ' Document 7 supplies the supplier and invoice for an entry. Document 8 supplies the
        ' department name for a return.
        Dim forma = Abrir("INV_DocumentoGeneral", 0, "DocumentoEntrad=7", "DocDevolucion=8")
        Assert.True(Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "DocumentoEntrad"), "Inventarios_ValidaDocEntrada")).Item1)
        Assert.Equal("P1", forma.objDocumentUI.GetFieldValue("ClaveProveedor"))
        Assert.Equal("F-1", forma.objDocumentUI.GetFieldValue("Factura"))
        Assert.True(Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "DocDevolucion"), "Inventarios_ValidaDocDevolucion")).Item1)
        Assert.Equal("Almacén central", forma.objDocumentUI.GetFieldValue("NombreDepartame"))
        ' A value that is not a number ("abc") and a number with no saved document ("99") both get
        ' the same rejection.
        For Each valor In {"abc", "99"}
            forma.objDocumentUI.WriteinHeaderField("DocumentoEntrad", valor)
            Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "DocumentoEntrad"), "Inventarios_ValidaDocEntrada"))
            Assert.False(r.Item1)
            Assert.Contains("documento de Entrada", r.Item2.Single)
        Next
    End Sub

    <Fact>
    Public Sub Devolucion_a_proveedor_toma_el_precio_de_la_entrada_y_recalcula()
        ' Adds type code 5, "Devolución a proveedor", an exit type.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO INV_TipoDocumentoENC VALUES (3,3,3,5,'Devolución a proveedor','S')", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim forma = Documento(5, "A1,5,NULL,16")
        forma.objDocumentUI.WriteinHeaderField("DocumentoEntrad", "7")
        Assert.True(EnRenglon(forma, 0, "Codigo", "Inventarios_ValidaClave").Item1)
        ' The price is taken from entry document 7, at 24, instead of the average of 25. The line
        ' total is 5 × 24 = 120, and 16 % IVA on it is 19.2.
        Assert.Equal(24D, CDec(Celda(forma, 0, "PrecioUnitario")))
        Assert.Equal(120D, CDec(Celda(forma, 0, "SubTotal")))
        Assert.Equal(19.2D, CDec(Celda(forma, 0, "ValorIVA")))
    End Sub

    <Fact>
    Public Sub ValidaProveedor_por_RFC()
        ' Registers one supplier, keyed by the RFC "PRO010101AB1", in dbEnc12.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbEnc12 VALUES (1,12,1,'PRO010101AB1','Proveedor Uno',16)", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim forma = Abrir("INV_DocumentoGeneral", 0, "ClaveProveedor=XXX010101AB1")
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "ClaveProveedor"), "Inventarios_ValidaProveedor"))
        Assert.False(r.Item1)
        Assert.Contains("No existe el proveedor XXX010101AB1", r.Item2.Single)
        forma.objDocumentUI.WriteinHeaderField("ClaveProveedor", "PRO010101AB1")
        Assert.True(xBook.Validacion_Avanzada_(forma, Campo(forma, "ClaveProveedor"), "Inventarios_ValidaProveedor"))
    End Sub

    <Fact>
    Public Sub Factura_repetida_del_proveedor()
        ' A new record with supplier P1 and invoice F-1 repeats saved document 7, so it is
        ' rejected.
        Dim forma = Abrir("INV_DocumentoGeneral", 0, "TipodeDocumento=1", "ClaveProveedor=P1", "Factura=F-1")
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "Factura"), "Inventarios_ValidarFacturaXProveedor"))
        Assert.False(r.Item1)
        Assert.Contains("Ya existe el número de factura: F-1", r.Item2.Single)
        ' Reopening document 7 itself passes, so a record's own invoice does not count as a
        ' repeat.
        forma = Abrir("INV_DocumentoGeneral", 7)
        Assert.True(xBook.Validacion_Avanzada_(forma, Campo(forma, "Factura"), "Inventarios_ValidarFacturaXProveedor"))
    End Sub

    <Fact>
    Public Sub EstatusDocumento_pide_confirmar_un_cambio_de_estatus()
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.Nivel = 1
        ' On a new record, the status prompt decides the result: "Yes" accepts and "No" rejects.
        Dim forma = Abrir("INV_DocumentoGeneral", 0, "Estatus=A")
        Assert.True(Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "Estatus"), "Inventarios_ValidaEstatusDocumento"), "Yes").Item1)
        Assert.False(Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "Estatus"), "Inventarios_ValidaEstatusDocumento"), "No").Item1)
        forma = Abrir("INV_DocumentoGeneral", 7)
        ' Document 7 opened with its saved status unchanged passes with no messages at all.
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "Estatus"), "Inventarios_ValidaEstatusDocumento"))
        Assert.True(r.Item1)
        Assert.Empty(r.Item2)
        forma.objDocumentUI.WriteinHeaderField("Estatus", "C")
        ' The level is set back to 1 before the asserts, so a failing assert cannot leave level 2
        ' behind for later tests.
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.Nivel = 2
        r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "Estatus"), "Inventarios_ValidaEstatusDocumento"), "Yes")
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.Nivel = 1
        Assert.False(r.Item1)
        Assert.Contains("cambio de Estatus", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub ClaveRequisicion_trae_descripcion_y_costo_promedio()
        ' The requisition rule also fills in the description and the average cost of 25.
        Dim forma = Documento(3, "A1,3,NULL,16")
        Dim r = EnRenglon(forma, 0, "Codigo", "Inventarios_ValidaClaveRequisicion")
        Assert.True(r.Item1)
        Assert.Equal("Tornillo", Celda(forma, 0, "Descripcion"))
        Assert.Equal(25D, CDec(Celda(forma, 0, "PrecioUnitario")))
        ' The code X9 is not in eProduct, so the rule returns False.
        forma.BookDataset.dtDet.Rows(0)("Codigo") = "X9"
        Assert.False(EnRenglon(forma, 0, "Codigo", "Inventarios_ValidaClaveRequisicion").Item1)
    End Sub

    <Fact>
    Public Sub Traspaso_trae_existencia_disponible_y_no_deja_traspasar_de_mas()
        ' Transfer record 1 is saved and moves 4 units of A1. Record 2 supplies the detail rows of
        ' the unsaved record 0: A1 and A2, both with no quantity.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO INV_TraspasoAlmacenENC VALUES (1,6,1,0,NULL),(2,6,0,0,NULL);" &
            "INSERT INTO INV_TraspasoAlmacenDET (CVE_ENC,NUM_DOC,IDDET,Articulo,Unidades) VALUES (1,1,1,'A1',4),(2,0,1,'A1',NULL),(2,0,2,'A2',NULL)", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim forma = Abrir("INV_TraspasoAlmacen", 0)
        Dim r = EnRenglon(forma, 0, "Articulo", "Inventarios_ValidaClaveTraspaso")
        Assert.True(r.Item1)
        ' The available stock is A1's 10 units minus the 4 on transfer 1, which gives 6.
        Assert.Equal(6D, CDec(Celda(forma, 0, "Existencia")))
        Assert.Equal(25D, CDec(Celda(forma, 0, "PrecioPromedio")))
        ' A2 has no stock, so the transfer rule rejects it.
        r = EnRenglon(forma, 1, "Articulo", "Inventarios_ValidaClaveTraspaso")
        Assert.False(r.Item1)
        Assert.Contains("Existencia: 0", r.Item2.Single)
        forma.BookDataset.dtDet.Rows(0)("Unidades") = 7
        ' Asking for 7 units exceeds the 6 available, so the row is rejected.
        r = EnRenglon(forma, 0, "Unidades", "Inventarios_ValidaUnidadTraspaso")
        Assert.False(r.Item1)
        Assert.Contains("Solo puede traspasar 6 unidades", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub ValidaEntradaTraspaso_carga_las_lineas_del_documento_de_entrada()
        ' Gives the new transfer an A2 line beforehand, so the test can show that loading the
        ' entry document replaces the existing lines.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO INV_TraspasoAlmacenDET (CVE_ENC,NUM_DOC,IDDET,Articulo,Unidades) VALUES (2,0,1,'A2',1)", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim forma = Abrir("INV_TraspasoAlmacen", 0, "DocEntada=7")
        Dim r = Ejecutar(Function() xBook.Funcion_Avanzada_(forma, Campo(forma, "DocEntada"), "Inventarios_ValidaEntradaTraspaso"), "Yes")
        Assert.True(r.Item1)
        ' CurrentRows leaves out deleted rows, so only the lines loaded from document 7 remain.
        ' That is one line: six units of A1, with its stock of 10.
        Dim lineas = forma.BookDataset.dtDet.Select("", "", DataViewRowState.CurrentRows)
        Assert.Equal("A1", lineas.Single()("Articulo"))
        Assert.Equal(6D, CDec(lineas.Single()("Unidades")))
        Assert.Equal(10D, CDec(lineas.Single()("Existencia")))
    End Sub

    <Fact>
    Public Sub Inventario_fisico_clave_y_validacion_del_documento()
        ' Two count lines for the new physical-count record: 10 units of A1 and 0 units of A2.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO INV_InventarioFisicoDET (CVE_ENC,NUM_DOC,IDDET,Articulo,Unidades) VALUES (3,0,1,'A1',10),(3,0,2,'A2',0)", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim forma = Abrir("INV_InventarioFisico", 0)
        Assert.True(EnRenglon(forma, 0, "Articulo", "Inventarios_ValidaClaveInvFisico").Item1)
        Assert.Equal(25D, CDec(Celda(forma, 0, "PrecioPromedio")))
        ' A2 has no cost, so the rule asks for one. The three answers feed its three prompts, the
        ' last one supplying a price of 12.
        Dim r = EnRenglon(forma, 1, "Articulo", "Inventarios_ValidaClaveInvFisico", "", "OK", "12")
        Assert.True(r.Item1)
        Assert.Equal(12D, CDec(Celda(forma, 1, "PrecioPromedio")))
        Assert.Equal(3, r.Item2.Count)
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "inventariosvalidainventariofisico", "", ""))
        ' After a counted difference of 3 is recorded on a row with no price, the whole-document
        ' check fails.
        forma.BookDataset.dtDet.Rows(1)("PrecioPromedio") = DBNull.Value
        forma.BookDataset.dtDet.Rows(1)("Diferencia") = 3
        Assert.False(Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "inventariosvalidainventariofisico", "", "")).Item1)
        ' Row 0 now shows 9 in stock against a count of 10. The document check fails and names the
        ' highlighted rows.
        forma.BookDataset.dtDet.Rows(0)("Existencia") = 9
        r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "inventariosvalidainventariofisico", "", ""))
        Assert.False(r.Item1)
        Assert.Contains("marcados de amarillo", r.Item2.Single)
        ' Repeating A1 on row 1 is rejected, and the code cell is cleared.
        forma.BookDataset.dtDet.Rows(1)("Articulo") = "A1"
        r = EnRenglon(forma, 1, "Articulo", "Inventarios_ValidaClaveInvFisico")
        Assert.False(r.Item1)
        Assert.Equal("", Celda(forma, 1, "Articulo"))
    End Sub

    <Fact>
    Public Sub Catalogo_de_productos_nombre_y_clave()
        ' A new product named "Tornillo" repeats product 1's name, so the name rule rejects it.
        Dim forma = Abrir("eProduct", 0, "Clave=A9", "Descripcion=Tornillo")
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "Descripcion"), "Inventarios_ValidarNombreArticulo"))
        Assert.False(r.Item1)
        Assert.Contains("Ya existe un articulo con el nombre: Tornillo", r.Item2.Single)
        ' On a new product the key check passes and the key stays editable.
        Assert.True(xBook.Validacion_Avanzada_(forma, Campo(forma, "Clave"), "Inventarios_ValidarClaveArticulo"))
        Assert.False(CType(Campo(forma, "Clave").Editor, TextBox).ReadOnly)
        ' Once product 1 is saved, the key becomes read-only, and its own name no longer counts as
        ' a duplicate.
        forma = Abrir("eProduct", 1)
        Assert.True(xBook.Validacion_Avanzada_(forma, Campo(forma, "Clave"), "Inventarios_ValidarClaveArticulo"))
        Assert.True(CType(Campo(forma, "Clave").Editor, TextBox).ReadOnly)
        Assert.True(xBook.Validacion_Avanzada_(forma, Campo(forma, "Descripcion"), "Inventarios_ValidarNombreArticulo"))
    End Sub

    <Fact>
    Public Sub Handlers_de_bloqueo_del_documento_y_de_la_clave()
        ' Saved document 7, with status A, is locked: saving is disabled and its fields become
        ' read-only.
        Dim forma = Abrir("INV_DocumentoGeneral", 7)
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "inventariosdeshabilitacontroles", "", ""))
        Assert.False(forma.SaveBarButtonItem.Enabled)
        Assert.True(CType(Campo(forma, "Factura").Editor, TextBox).ReadOnly)
        ' A new record with status N keeps saving enabled.
        forma = Abrir("INV_DocumentoGeneral", 0, "Estatus=N")
        BookEventHandlers.ExecuteHandler(forma, "inventariosdeshabilitacontroles", "", "")
        Assert.True(forma.SaveBarButtonItem.Enabled)
        forma = Abrir("eProduct", 1)
        BookEventHandlers.ExecuteHandler(forma, "inventariosdeshabilitarclavearticulo", "", "")
        Assert.True(CType(Campo(forma, "Clave").Editor, TextBox).ReadOnly)
    End Sub

    <Fact>
    Public Sub Validacion_del_documento_general_antes_de_guardar()
        ' A document with no detail lines is rejected before saving.
        Dim forma = Documento(3)
        Dim r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "inventariosvalidadocumentogeneral", "", ""))
        Assert.False(r.Item1)
        Assert.Contains("sin haber capturado un detalle", r.Item2.Single)
        ' A line priced at 0 is rejected, and the message names the product. Raising the price to
        ' 25 lets the check pass.
        forma = Documento(3, "A1,2,0,16")
        r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "inventariosvalidadocumentogeneral", "", ""))
        Assert.False(r.Item1)
        Assert.Contains("artículo A1 esta en 0", r.Item2.Single)
        forma.BookDataset.dtDet.Rows(0)("PrecioUnitario") = 25
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "inventariosvalidadocumentogeneral", "", ""))
        forma.objDocumentUI.WriteinHeaderField("TipodeDocumento", "1")
        ' For a purchase entry, an order number with no matching purchase order still lets the
        ' check return True.
        forma.objDocumentUI.WriteinHeaderField("OrdendeCompra", "999")
        Assert.True(Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "inventariosvalidadocumentogeneral", "", "")).Item1)
    End Sub

    <Fact>
    Public Sub Entrada_con_orden_de_compra_afecta_la_orden()
        ' Purchase order 500 starts with status N and no ProcesadaOC value.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO COM_DocumentoGeneralENC (CVE_ENC,CVE_BLOQ,NUM_DOC,TipodeDocumento,OrdendeCompra,Estatus) VALUES (1,9,1,1,'500','N')", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim forma = Abrir("INV_DocumentoGeneral", 0, "OrdendeCompra=500")
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "inventariosafectaordencompra", "", ""))
        Dim orden = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT Estatus, ProcesadaOC FROM COM_DocumentoGeneralENC", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString).Rows(0)
        ' The handler moves the order to status A and marks ProcesadaOC as S.
        Assert.Equal("A", orden("Estatus"))
        Assert.Equal("S", orden("ProcesadaOC"))
    End Sub

End Class
