Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.MINETRA.xBook
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>Compras: purchase orders (type 1), requisitions (2) and purchase receptions (3).</summary>
Public Class ComprasTests

    ''' <summary>
    ''' Holds the connection string of the database that NuevaBase builds for each test instance.
    ''' </summary>
    Private ReadOnly cadena As String

    Public Sub New()
        ' Seeds the configuration, three document types and product A1 with IVA 16 and price
        ' bounds 20 to 30; it also adds supplier PRO010101AB1's list price 22 and a supplier
        ' record whose trailing 8 ends up as PorcTotalIVA.
        cadena = NuevaBase("INSERT INTO COM_Config_GeneralENC VALUES (1,8,1, 1,2,3,4,5,6, 'S',10)",
                  "INSERT INTO COM_TipoDocumentoENC VALUES (1,10,1,1,'Orden de compra'),(2,10,2,2,'Requisición'),(3,10,3,3,'Recepción de compra')",
                  "INSERT INTO INV_Config_GeneralENC VALUES (1,2,1, 5,1,4,2,3, 'N',10)",
                  "INSERT INTO eProduct (CVE_ENC,CVE_BLOQ,NUM_DOC,Clave,Descripcion,Exis_TeorU,Exis_TeorC,Impuesto,IEPS,PrecioMinimo,PrecioMaximo) VALUES (1,4,1,'A1','Tornillo',10,250,16,0,20,30)",
                  "INSERT INTO COM_ListaPreciosENC VALUES (1,11,1,'A1','PRO010101AB1',22)",
                  "INSERT INTO dbEnc12 VALUES (1,12,1,'PRO010101AB1','Proveedor Uno',8)")
    End Sub

    ''' <summary>A purchase document of the given type and header values, with detail lines "Codigo,Cantidad,PrecioUnitario,..." of the given columns.</summary>
    Private Function Documento(numDoc As Integer, columnas As String, lineas As String(), ParamArray campos As String()) As BookEditForm
        ' For a saved document, a header row is added only if its NUM_DOC is missing, using
        ' CVE_ENC numDoc + 20; numDoc 0 gets detail rows only.
        If numDoc > 0 AndAlso CInt(SqlHelper.ExecuteScalar($"SELECT COUNT(*) FROM COM_DocumentoGeneralENC WHERE NUM_DOC = {numDoc}", cadena)) = 0 Then
            SqlHelper.ExecuteNonQuery($"INSERT INTO COM_DocumentoGeneralENC (CVE_ENC,CVE_BLOQ,NUM_DOC) VALUES ({numDoc + 20},9,{numDoc})", cadena)
        End If
        For i = 0 To lineas.Length - 1
            ' Each entry of lineas is pasted verbatim as the SQL value list for columnas, so
            ' strings need quotes and empty cells need NULL; IDDET numbers the lines from 1 in
            ' order.
            SqlHelper.ExecuteNonQuery($"INSERT INTO COM_DocumentoGeneralDET (CVE_ENC,NUM_DOC,IDDET,{columnas}) VALUES ({numDoc + 20},{numDoc},{i + 1},{lineas(i)})", cadena)
        Next
        Return Abrir("COM_DocumentoGeneral", numDoc, campos)
    End Function

    Private Function EnRenglon(forma As BookEditForm, columna As String, regla As String, ParamArray respuestas As String()) As Tuple(Of Boolean, List(Of String))
        ' Puts row 0 under edit in the given column, then runs the rule on the grid; respuestas
        ' are handed to Ejecutar along with it, as with "No" below.
        forma.EditarRenglon(0, columna)
        Return Ejecutar(Function() xBook.Validacion_Avanzada_(forma, forma.dgvdetail, regla), respuestas)
    End Function

    Private Function Celda(forma As BookEditForm, columna As String) As Decimal
        ' Reads row 0 only, which is the row that every EnRenglon call edits.
        Return CDec(forma.dgvdetail.Rows(0).Cells(columna).Value)
    End Function

    <Fact>
    Public Sub ValidaClave_en_orden_de_compra_trae_precio_de_lista_y_totales()
        ' Two A1 at list price 22 make 44, and IVA 16 adds 7.04, giving TotalGeneral 51.04; once
        ' the supplier is cleared, the rule refuses before pricing.
        Dim forma = Documento(0, "Codigo,Cantidad,PorcIVA", {"'A1',2,NULL"}, "TipodeDocumento=1", "TipodeIVA=2", "ClaveProveedor=PRO010101AB1")
        Dim r = EnRenglon(forma, "Codigo", "Compras_ValidaClave")
        Assert.True(r.Item1)
        Assert.Equal("Tornillo", forma.dgvdetail.Rows(0).Cells("Descripcion").Value)
        Assert.Equal(22D, Celda(forma, "PrecioUnitario"))
        Assert.Equal("51.04", forma.objDocumentUI.GetFieldValue("TotalGeneral"))
        forma.objDocumentUI.WriteinHeaderField("ClaveProveedor", "")
        r = EnRenglon(forma, "Codigo", "Compras_ValidaClave")
        Assert.False(r.Item1)
        Assert.Contains("Primero capturar RFC de Proveedor", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub ValidaClave_en_documento_guardado_otro_articulo_toma_el_IVA_del_catalogo()
        Dim forma = Documento(5, "Codigo,Cantidad,PorcIVA", {"'A0',2,4"}, "TipodeDocumento=1", "TipodeIVA=2", "ClaveProveedor=PRO010101AB1")
        ' The saved line had A0 at IVA 4; switching its code to A1 takes A1's catalog IVA of 16.
        forma.BookDataset.dtDet.Rows(0)("Codigo") = "A1"
        Assert.True(EnRenglon(forma, "Codigo", "Compras_ValidaClave").Item1)
        Assert.Equal(16D, Celda(forma, "PorcIVA"))
    End Sub

    <Fact>
    Public Sub ValidaPrecioU_tope_de_precios_y_tolerancia_sobre_el_ultimo_precio()
        Dim forma = Documento(0, "Codigo,Cantidad,PrecioUnitario", {"'A1',2,35"}, "TipodeDocumento=1", "ClaveProveedor=PRO010101AB1")
        ' 35 exceeds PrecioMaximo 30, and 25 is under the maximum but above 22 plus 10%, which is
        ' 24.2; 23 passes both checks and still passes once the maximum is NULL.
        Dim r = EnRenglon(forma, "PrecioUnitario", "Compras_ValidaPrecioU", "No")
        Assert.False(r.Item1)
        Assert.Contains("mayor que el máximo definido: 30", r.Item2.Single)
        forma.BookDataset.dtDet.Rows(0)("PrecioUnitario") = 25
        r = EnRenglon(forma, "PrecioUnitario", "Compras_ValidaPrecioU", "No")
        Assert.False(r.Item1)
        Assert.Contains("tolerancia: 10%, respecto al último precio: 22", r.Item2.Single)
        forma.BookDataset.dtDet.Rows(0)("PrecioUnitario") = 23
        Assert.True(EnRenglon(forma, "PrecioUnitario", "Compras_ValidaPrecioU").Item1)
        SqlHelper.ExecuteNonQuery("UPDATE eProduct SET PrecioMaximo = NULL", cadena)
        Assert.True(EnRenglon(forma, "PrecioUnitario", "Compras_ValidaPrecioU", "No").Item1)
    End Sub

    <Fact>
    Public Sub ValidaTotalesDet_suma_renglones_y_descuento()
        Dim forma = Documento(0, "Codigo,Cantidad,PrecioUnitario,PorcIVA,PorcIEPS", {"'A1',10,22,16,0"}, "TipodeDocumento=1", "TipodeIVA=1", "PorcTotalIVA=16",
                              "TipoDescuento=1", "Descuento=10", "ClaveProveedor=PRO010101AB1")
        ' 10 × 22 = 220; TipoDescuento 1 takes 10% off, which is 22; IVA 16% on 198 is 31.68, and
        ' 198 + 31.68 gives GranTotal 229.68.
        Assert.True(EnRenglon(forma, "Cantidad", "Compras_ValidaTotalesDet").Item1)
        Assert.Equal(220D, Celda(forma, "SubTotal"))
        Assert.Equal("22", forma.objDocumentUI.GetFieldValue("TotalDescuentos"))
        Assert.Equal("31.68", forma.objDocumentUI.GetFieldValue("TotalIVA"))
        Assert.Equal("229.68", forma.objDocumentUI.GetFieldValue("GranTotal"))
    End Sub

    <Fact>
    Public Sub ValidaTotalesEnc_y_ValidaProveedor_en_el_encabezado()
        Dim forma = Documento(0, "Codigo", {}, "TotalSubTotal=1000", "TipoDescuento=2", "Descuento=50", "TipodeIVA=1", "RetISR=10", "ClaveProveedor=PRO010101AB1")
        ' Called directly, the rule returns a Boolean; it copies the supplier's IVA of 8 into
        ' PorcTotalIVA for the totals that follow.
        Assert.True(xBook.Validacion_Avanzada_(forma, Campo(forma, "ClaveProveedor"), "Compras_ValidaProveedor"))
        Assert.Equal("8", forma.objDocumentUI.GetFieldValue("PorcTotalIVA"))
        ' TipoDescuento 2 subtracts 50 as an amount: 950 × 8% = 76, TotalGeneral is 1026, and
        ' GranTotal is 1016 after RetISR 10.
        Assert.True(xBook.Validacion_Avanzada_(forma, Campo(forma, "TipodeIVA"), "Compras_ValidaTotalesEnc"))
        Assert.Equal("76", forma.objDocumentUI.GetFieldValue("TotalIVA"))
        Assert.Equal("1026", forma.objDocumentUI.GetFieldValue("TotalGeneral"))
        Assert.Equal("1016", forma.objDocumentUI.GetFieldValue("GranTotal"))
        forma.objDocumentUI.WriteinHeaderField("ClaveProveedor", "XXX010101AB1")
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "ClaveProveedor"), "Compras_ValidaProveedor"))
        Assert.False(r.Item1)
        Assert.Contains("No existe el proveedor XXX010101AB1", r.Item2.Single)
        ' The culture is restored in Finally so that es-EC does not carry over into later tests on
        ' this thread.
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-EC")
        Try
            ' With a comma decimal, 1050,5 less 50 is 1000,5, and its 8% is 80,04, written back in
            ' the same culture.
            forma.objDocumentUI.WriteinHeaderField("TotalSubTotal", "1050,5")
            Assert.True(xBook.Validacion_Avanzada_(forma, Campo(forma, "TipodeIVA"), "Compras_ValidaTotalesEnc"))
            Assert.Equal("80,04", forma.objDocumentUI.GetFieldValue("TotalIVA"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

    <Fact>
    Public Sub ValidaOrdenCompra_carga_la_orden_en_la_entrada()
        ' Purchase order 500 has one line of 4 A1 at 22 with IVA 16, so 88 plus 14.08 gives
        ' TotalGeneral 102.08 in the entry that loads it.
        SqlHelper.ExecuteNonQuery("INSERT INTO COM_DocumentoGeneralENC (CVE_ENC,CVE_BLOQ,NUM_DOC,TipodeDocumento,OrdendeCompra,Estatus,ClaveProveedor,NombreProveedor,TipodeIVA,PorcTotalIVA,Descuento) " &
                                  "VALUES (1,9,1,1,'500','N','PRO010101AB1','Proveedor Uno','2',16,0);" &
                                  "INSERT INTO COM_DocumentoGeneralDET (CVE_ENC,NUM_DOC,IDDET,Codigo,Descripcion,Cantidad,PrecioUnitario,PorcIVA,PorcIEPS) VALUES (1,1,1,'A1','Tornillo',4,22,16,0)", cadena)
        Dim forma = Abrir("INV_DocumentoGeneral", 0, "TipodeDocumento=1", "OrdendeCompra=500", "TipoDescuento=0")
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "OrdendeCompra"), "Compras_ValidaOrdenCompra"))
        Assert.True(r.Item1)
        Assert.Equal("Proveedor Uno", forma.objDocumentUI.GetFieldValue("NombreProveedor"))
        Assert.Equal("A1", forma.BookDataset.dtDet.Rows(0)("Codigo"))
        Assert.Equal("102.08", forma.objDocumentUI.GetFieldValue("TotalGeneral"))
        forma.objDocumentUI.WriteinHeaderField("OrdendeCompra", "501")
        r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "OrdendeCompra"), "Compras_ValidaOrdenCompra"))
        Assert.Contains("No se encuentran datos con la orden de compra: 501", r.Item2.Single)
        ' An order number that contains a comma, 1,500, is still found when the stored value
        ' matches it.
        SqlHelper.ExecuteNonQuery("UPDATE COM_DocumentoGeneralENC SET OrdendeCompra = '1,500'", cadena)
        forma.objDocumentUI.WriteinHeaderField("OrdendeCompra", "1,500")
        Assert.True(Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "OrdendeCompra"), "Compras_ValidaOrdenCompra")).Item1)
    End Sub

    <Fact>
    Public Sub Cantidades_de_requisicion_y_de_recepcion()
        ' Existencia 3 caps CantSurtir, so 5 is refused and cut back to 3; with 2 to supply,
        ' CantReqAlmacen becomes 6 − 2 = 4.
        Dim forma = Documento(0, "Codigo,Cantidad,CantSurtir,CantCompra,Existencia,Minimo,Maximo", {"'A1',6,5,0,3,4,8"}, "TipodeDocumento=2")
        Dim r = EnRenglon(forma, "CantSurtir", "Compras_ValidaCantidadASurtir")
        Assert.False(r.Item1)
        Assert.Contains("no puede ser mayor que la Existencia", r.Item2.Single)
        Assert.Equal(3D, Celda(forma, "CantSurtir"))
        forma.BookDataset.dtDet.Rows(0)("CantSurtir") = 2
        Assert.True(EnRenglon(forma, "CantSurtir", "Compras_ValidaCantidadASurtir").Item1)
        Assert.Equal(4D, Celda(forma, "CantReqAlmacen"))
        ' One unit is left after supplying 2 of 3, so the rule suggests 3 to reach Minimo 4 but
        ' still accepts 1; a negative amount fails.
        forma.BookDataset.dtDet.Rows(0)("CantCompra") = 1
        r = EnRenglon(forma, "CantCompra", "Compras_ValidaCantidadAComprar")
        Assert.True(r.Item1)
        Assert.Contains("Se recomienda capturar 3 para alcanzar el stock mínimo", r.Item2.Single)
        Assert.Equal(1D, Celda(forma, "CantReqCompra"))
        forma.BookDataset.dtDet.Rows(0)("CantCompra") = -1
        Assert.False(EnRenglon(forma, "CantCompra", "Compras_ValidaCantidadAComprar").Item1)
        ' A quantity of zero is refused, while an empty quantity passes with no message.
        forma.BookDataset.dtDet.Rows(0)("Cantidad") = 0
        r = EnRenglon(forma, "Cantidad", "Compras_ValidaCantidad")
        Assert.False(r.Item1)
        Assert.Contains("ni cero", r.Item2.Single)
        forma.BookDataset.dtDet.Rows(0)("Cantidad") = DBNull.Value
        r = EnRenglon(forma, "Cantidad", "Compras_ValidaCantidad")
        Assert.True(r.Item1)
        Assert.Empty(r.Item2)
    End Sub

    <Fact>
    Public Sub Recepcion_de_compra_cantidad_autorizada_folio_de_proveedor_y_departamento()
        ' This stored header for document 2 has DoctoOrigen 0 and department D1, so Documento adds
        ' only the detail lines.
        SqlHelper.ExecuteNonQuery("INSERT INTO COM_DocumentoGeneralENC (CVE_ENC,CVE_BLOQ,NUM_DOC,TipodeDocumento,DoctoOrigen,Estatus,ClaveDepartamen) VALUES (2,9,2,3,'0','N','D1')", cadena)
        Dim forma = Documento(2, "Codigo,Cantidad,CantAutCompra,Minimo,Maximo,Existencia,FolioProveedor", {"'A1',1,5,0,0,0,1"})
        ' CantAutCompra 5 is copied into Cantidad and -1 fails; the folio rule then fills in the
        ' supplier list price of 22.
        Assert.True(EnRenglon(forma, "CantAutCompra", "Compras_ValidaCantAutCompra").Item1)
        Assert.Equal(5D, Celda(forma, "Cantidad"))
        forma.BookDataset.dtDet.Rows(0)("CantAutCompra") = -1
        Assert.False(EnRenglon(forma, "CantAutCompra", "Compras_ValidaCantAutCompra").Item1)
        Assert.True(EnRenglon(forma, "FolioProveedor", "Compras_ValidaFolioProv").Item1)
        Assert.Equal(22D, Celda(forma, "PrecioUnitario"))
        ' With DoctoOrigen 1 and the document reopened, changing the department to D2 fails
        ' against the saved D1.
        SqlHelper.ExecuteNonQuery("UPDATE COM_DocumentoGeneralENC SET DoctoOrigen = '1'", cadena)
        forma = Abrir("COM_DocumentoGeneral", 2, "ClaveDepartamen=D2")
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "ClaveDepartamen"), "Compras_ValidaClaveDepartamento"))
        Assert.False(r.Item1)
        Assert.Contains("guardado previamente con el valor D1", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub Handlers_de_bloqueo_de_compras()
        ' With Autorizada N, the handler fills the empty CantAutorizada with Cantidad 7; S locks
        ' Codigo but leaves docProveedor editable, and ProcesadaOC S disables deleting and saving.
        Dim forma = Documento(0, "Codigo,Cantidad,CantAutorizada", {"'A1',7,NULL"}, "ProcesadaOC=N", "Autorizada=N")
        BookEventHandlers.ExecuteHandler(forma, "comprasdeshabilitacontroles", "", "")
        Assert.Equal(7D, Celda(forma, "CantAutorizada"))
        forma.objDocumentUI.WriteinHeaderField("Autorizada", "S")
        BookEventHandlers.ExecuteHandler(forma, "comprasdeshabilitacontroles", "", "")
        Assert.True(forma.dgvdetail.Columns("Codigo").ReadOnly)
        Assert.False(forma.dgvdetail.Columns("docProveedor").ReadOnly)
        forma.objDocumentUI.WriteinHeaderField("ProcesadaOC", "S")
        BookEventHandlers.ExecuteHandler(forma, "comprasdeshabilitacontroles", "", "")
        Assert.False(forma.DeleteDocumentBarButtonItem.Enabled)
        Assert.False(forma.SaveBarButtonItem.Enabled)
        ' A type-3 document at Estatus A cannot be saved, and its Cantidad column is hidden.
        forma = Documento(1, "Codigo,Cantidad,FolioProveedor", {"'A1',7,0"}, "Estatus=A", "TipodeDocumento=3", "DoctoOrigen=0")
        BookEventHandlers.ExecuteHandler(forma, "comprasdeshabilitacontroles2", "", "")
        Assert.False(forma.SaveBarButtonItem.Enabled)
        Assert.False(forma.dgvdetail.Columns("Cantidad").Visible)
        forma = Documento(2, "Codigo,Cantidad", {"'A1',7"}, "TipodeDocumento=3", "DoctoOrigen=0")
        ' Codigo is locked by hand so the test can show that the requisition handler opens it
        ' again while hiding Cantidad.
        forma.dgvdetail.Columns("Codigo").ReadOnly = True
        BookEventHandlers.ExecuteHandler(forma, "comprasenabledforreqcompra", "", "")
        Assert.False(forma.dgvdetail.Columns("Cantidad").Visible)
        Assert.False(forma.dgvdetail.Columns("Codigo").ReadOnly)
    End Sub

    <Fact>
    Public Sub Validacion_del_documento_de_compras_y_de_la_orden_surtida()
        ' A zero price on A1 in an order makes the whole-document check fail with a message naming
        ' the article.
        Dim forma = Documento(0, "Codigo,Cantidad,PrecioUnitario", {"'A1',2,0"}, "TipodeDocumento=1")
        Dim r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "comprasvalidadocumentogeneral", "", ""))
        Assert.False(r.Item1)
        Assert.Contains("artículo A1 esta en 0", r.Item2.Single)
        ' In a requisition, CantSurtir 4 above Existencia 3 fails the same check.
        forma = Documento(1, "Codigo,Cantidad,CantSurtir,Existencia,CantCompra", {"'A1',5,4,3,1"}, "TipodeDocumento=2")
        r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "comprasvalidadocumentogeneral", "", ""))
        Assert.False(r.Item1)
        Assert.Contains("no puede ser mayor que la existencia", r.Item2.Single)
        ' This reception with DoctoOrigen 1 passes with no message, even though A2 has price 0 and
        ' no folio.
        forma = Documento(4, "Codigo,Cantidad,CantAutCompra,PrecioUnitario,FolioProveedor", {"'A1',2,2,22,1", "'A2',1,1,0,NULL"}, "TipodeDocumento=3", "DoctoOrigen=1")
        r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "comprasvalidadocumentogeneral", "", ""))
        Assert.True(r.Item1)
        Assert.Empty(r.Item2)
        ' Order 700 is stored at Estatus A; after the handler runs, OrdendeCompra is locked and
        ' the stored status reads N.
        SqlHelper.ExecuteNonQuery("INSERT INTO COM_DocumentoGeneralENC (CVE_ENC,CVE_BLOQ,NUM_DOC,TipodeDocumento,OrdendeCompra,Estatus,FueFaltante) VALUES (3,9,3,1,'700','A','N')", cadena)
        forma = Abrir("INV_DocumentoGeneral", 0, "OrdendeCompra=700", "Estatus=N")
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "comprasdeshabilitaoc", "", ""))
        Assert.True(CType(Campo(forma, "OrdendeCompra").Editor, TextBox).ReadOnly)
        Assert.Equal("N", SqlHelper.ExecuteScalar("SELECT Estatus FROM COM_DocumentoGeneralENC WHERE NUM_DOC = 3", cadena))
    End Sub

End Class
