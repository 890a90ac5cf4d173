Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.MINETRA.xBook
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>Facturación, ventas, contratos y otros: book Ventas (dbEnc80) and the clients' own books.</summary>
Public Class VentasTests

    ''' <summary>
    ''' Connection string to this test's fresh database. It is used both by Sql and by the direct
    ''' queries in the asserts.
    ''' </summary>
    Private ReadOnly cadena As String

    Public Sub New()
        cadena = NuevaBase()
        ' The rules read the global user; the branch check names this login in its message.
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.ID = 1
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login = "admin"
    End Sub

    ''' <summary>
    ''' Runs the statements in the order given against this test's database and returns how many
    ''' were run.
    ''' </summary>
    Private Function Sql(ParamArray sentencias As String()) As Integer
        For Each s In sentencias
            SqlHelper.ExecuteNonQuery(s, cadena)
        Next
        Return sentencias.Length
    End Function

    Private Function Ventas(ParamArray campos As String()) As BookEditForm
        ' Opens an unsaved record 0 of the Ventas book, with header values given as "Field=value".
        Return Abrir("Ventas", 0, campos)
    End Function

    ''' <summary>
    ''' The sender argument tells the rule which control triggered it, such as a header field or the
    ''' detail grid.
    ''' </summary>
    Private Function Validar(forma As BookEditForm, regla As String, remitente As Object, ParamArray respuestas As String()) As Tuple(Of Boolean, List(Of String))
        Return Ejecutar(Function() xBook.Validacion_Avanzada_(forma, remitente, regla), respuestas)
    End Function

    Private Function Funcion(forma As BookEditForm, nombre As String, remitente As Object) As Tuple(Of Boolean, List(Of String))
        Return Ejecutar(Function() xBook.Funcion_Avanzada_(forma, remitente, nombre))
    End Function

    <Fact>
    Public Sub Serie_de_facturas_almacen_del_proyecto_y_sucursal_del_usuario()
        ' Warehouse series A is already configured, and the user admin is linked only to the NORTE
        ' branch.
        Sql("INSERT INTO eFact_AlmacenENC VALUES (1,82,1,'A')", "INSERT INTO eFact_UserSucursalENC VALUES (1,83,1,'admin','NORTE')")
        Dim forma = Ventas("SerieFactura=A", "ExpedidoEn=SUR", "IDAlmacen=2")
        Dim r = Validar(forma, "eFact_ValidaSerieFacturas", Campo(forma, "SerieFactura"))
        Assert.False(r.Item1)
        Assert.Contains("Ya se ha configurado un almacen para ésta serie: A", r.Item2.Single)
        r = Validar(forma, "Facturak_ValidaSucursalXUsuario", Campo(forma, "ExpedidoEn"))
        Assert.False(r.Item1)
        Assert.Contains("Este Usuario (admin) no tiene acceso a esta sucursal", r.Item2.Single)
        forma.objDocumentUI.WriteinHeaderField("ExpedidoEn", "NORTE")
        Assert.True(Validar(forma, "Facturak_ValidaSucursalXUsuario", Campo(forma, "ExpedidoEn")).Item1)
        ' The project list is read from the file named in the ProjectsFile app setting. Project 2
        ' maps to the database ALMACEN_NORTE.
        Dim proyectos = Configuration.ConfigurationManager.AppSettings("ProjectsFile")
        IO.File.WriteAllText(proyectos, "<ArrayOfCLS_ProjectInfo><CLS_ProjectInfo><Id>2</Id><EbookDatabase>ALMACEN_NORTE</EbookDatabase></CLS_ProjectInfo></ArrayOfCLS_ProjectInfo>")
        Assert.True(Validar(forma, "eFact_ValidaIDAlmacen", Campo(forma, "IDAlmacen")).Item1)
        Assert.Equal("ALMACEN_NORTE", forma.objDocumentUI.GetFieldValue("BaseDatos"))
        ' Without the project file, the same warehouse check returns False.
        IO.File.Delete(proyectos)
        Assert.False(Validar(forma, "eFact_ValidaIDAlmacen", Campo(forma, "IDAlmacen")).Item1)
    End Sub

    <Fact>
    Public Sub Garberex_folio_de_orden_facturado_o_en_prefactura()
        ' Record 1 is generated invoice A-10 for order 50001. Its detail lines pair the prefix R
        ' with 7001 and S with 12. Record 2 is not generated, holds order 50002, and has a line
        ' with an empty prefix and 9001. The unsaved record's rows carry the numbers R7001, 8001
        ' and 8002.
        Sql("INSERT INTO dbEnc60 (CVE_ENC,CVE_BLOQ,NUM_DOC,FolioSerie,FolioNumber,IsGenerated,IsCancelled,NoDeOrden) VALUES (1,60,1,'A',10,1,0,'50001'),(2,60,2,NULL,NULL,0,0,'50002')",
            "INSERT INTO dbDet60 (CVE_ENC,NUM_DOC,IDDET,ObservacionesDET10,Extranumericodet10) VALUES (1,1,1,'R','7001'),(1,1,2,'S','12'),(2,2,1,NULL,NULL),(2,2,2,'','9001')",
            "INSERT INTO dbDet60 (CVE_ENC,NUM_DOC,IDDET,ClaveProducto,ObservacionesDET8,Descripcion) VALUES (3,0,1,'HAB','R7001',NULL),(3,0,2,'HAB','8001',NULL),(3,0,3,'CEN','8002','X1 - Cena - Vino')",
            "INSERT INTO eProduct (CVE_ENC,CVE_BLOQ,NUM_DOC,Clave,Descripcion,PrecioDeVenta4) VALUES (1,4,1,'HAB','Habitación','0'),(2,4,2,'CEN','Cena','1')")
        Dim forma = Abrir("FAC_Hilton", 0, "NoDeOrden=50001")
        Dim r = Validar(forma, "Garberex_BuscaFactura", Campo(forma, "NoDeOrden"))
        Assert.False(r.Item1)
        Assert.Contains("ya está facturado en el Folio :  A-10", r.Item2.Single)
        forma.objDocumentUI.WriteinHeaderField("NoDeOrden", "50002")
        Assert.Contains("ya está en la pre factura :  2", Validar(forma, "Garberex_BuscaFactura", Campo(forma, "NoDeOrden")).Item2.Single)
        ' "S12" joins the prefix S and the number 12 from one of invoice 1's detail lines, so it
        ' counts as already invoiced.
        forma.objDocumentUI.WriteinHeaderField("NoDeOrden", "S12")
        Assert.Contains("ya está facturado en el Folio :  A-10", Validar(forma, "Garberex_BuscaFactura", Campo(forma, "NoDeOrden")).Item2.Single)
        ' "9001" matches record 2's line, whose prefix is empty, so it is reported as a
        ' pre-invoice.
        forma.objDocumentUI.WriteinHeaderField("NoDeOrden", "9001")
        Assert.Contains("ya está en la pre factura :  2", Validar(forma, "Garberex_BuscaFactura", Campo(forma, "NoDeOrden")).Item2.Single)
        forma.objDocumentUI.WriteinHeaderField("NoDeOrden", "50003")
        Assert.True(Validar(forma, "Garberex_BuscaFactura", Campo(forma, "NoDeOrden")).Item1)
        ' An order number that is found nowhere passes and is copied into NoControl.
        Assert.Equal("50003", forma.objDocumentUI.GetFieldValue("NoControl"))
        ' Row 0 refers to R7001, which belongs to invoice A-10, so the detail check rejects it.
        forma.EditarRenglon(0, "ObservacionesDET8")
        r = Validar(forma, "Garberex_BuscaFactura_Det", forma.dgvdetail)
        Assert.False(r.Item1)
        Assert.Contains("ya está facturado en el Folio :  A-10", r.Item2.Single)
        forma.EditarRenglon(1, "ObservacionesDET8")
        Assert.True(Validar(forma, "Garberex_BuscaFactura_Det", forma.dgvdetail).Item1)
        ' Row 1's description becomes its number followed by the product description of HAB.
        Assert.Equal("8001 - Habitación", forma.dgvdetail.Rows(1).Cells("Descripcion").Value)
        Assert.True(Validar(forma, "Garberex_ValidaEditable_Det", forma.dgvdetail).Item1)
        Assert.True(forma.dgvdetail.Rows(1).Cells("Descripcion").ReadOnly)
        forma.EditarRenglon(2, "ClaveProducto")
        Assert.True(Validar(forma, "Garberex_ValidaEditable_Det", forma.dgvdetail).Item1)
        ' For the CEN row, the part before the first " - " is replaced by the row's number, and
        ' the rest of the description is kept.
        Assert.Equal("8002 - Cena - Vino", forma.dgvdetail.Rows(2).Cells("Descripcion").Value)
        ' With an empty number, the detail check passes silently.
        forma.BookDataset.dtDet.Rows(1)("ObservacionesDET8") = DBNull.Value
        r = Validar(forma, "Garberex_BuscaFactura_Det", forma.dgvdetail)
        Assert.True(r.Item1)
        Assert.Empty(r.Item2)
    End Sub

    <Fact>
    Public Sub Hilton_nota_de_credito_y_folio_por_registro()
        ' Invoice A-10 totals 500.
        Sql("INSERT INTO eFact_FoliosENC VALUES (1,62,1,60,'A',1)",
            "INSERT INTO dbEnc60 (CVE_ENC,CVE_BLOQ,NUM_DOC,FolioSerie,FolioNumber,IsGenerated,IsCancelled,TotalAPagar) VALUES (1,60,1,'A',10,1,0,500)",
            "INSERT INTO dbDet60 (CVE_ENC,NUM_DOC,IDDET,ObservacionesDET8,ObservacionesDET10,Extranumericodet10) VALUES (3,0,1,NULL,'X','9')")
        ' A credit note of 600 against invoice A-10 exceeds its 500 total and is rejected. A note
        ' of 450 passes.
        Dim forma = Abrir("FAC_Hilton", 0, "Observaciones8=A", "Extranumerico4=10", "TotalAPagar=600")
        Dim r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "hiltonvalidanotacredito", "", ""))
        Assert.False(r.Item1)
        Assert.Contains("mayor a la Factura A-10", r.Item2.Single)
        forma.objDocumentUI.WriteinHeaderField("TotalAPagar", "450")
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "hiltonvalidanotacredito", "", ""))
        ' With no order number in the header, the check fails and clears the detail row's
        ' ObservacionesDET10. Once NoDeOrden is filled in, the check passes.
        r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "hiltonvalidafoliofactura", "", ""))
        Assert.False(r.Item1)
        Assert.Contains("capturar el folio en cada registro", r.Item2.Single)
        Assert.Equal("", forma.BookDataset.dtDet.Rows(0)("ObservacionesDET10"))
        forma.objDocumentUI.WriteinHeaderField("NoDeOrden", "5001")
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "hiltonvalidafoliofactura", "", ""))
    End Sub

    <Fact>
    Public Sub Producto_por_tipo_de_cliente_y_costo_por_tipo()
        ' Client type MAY allows product P1 in packs of 12 priced 120 and packs of 6 priced 60.
        ' Kit P1 costs 33.5.
        Sql("INSERT INTO dbENC102 VALUES (1,0,1,'C1','Distribuidor','Mayoreo','MAY')", "INSERT INTO dbDET102 VALUES (1,1,1,'P1','Caja',120,150,'12'),(1,1,2,'P1','Caja',60,75,'6')",
            "INSERT INTO dbEnc35 VALUES (1,0,1,'P1')", "INSERT INTO dbDet35 VALUES (1,1,1,'Kit',33.5)",
            "INSERT INTO dbDet80 (CVE_ENC,NUM_DOC,IDDET,ClaveProducto,Cantidad,Tipo) VALUES (1,0,1,'P1','12','Kit'),(1,0,2,'P1','5',NULL)")
        Dim forma = Ventas("TipodeCliente=MAY")
        forma.EditarRenglon(0, "ClaveProducto")
        Assert.True(Validar(forma, "Promovamos_ValidaProducto", forma.dgvdetail).Item1)
        ' 120 / 12 = 10, the unit value for the pack of 12.
        Assert.Equal(10D, CDec(forma.dgvdetail.Rows(0).Cells("ValorUnitario").Value))
        forma.EditarRenglon(1, "ClaveProducto")
        ' A quantity of 5 matches neither pack size, so the message lists the allowed quantities
        ' 12 and 6.
        Dim r = Validar(forma, "Promovamos_ValidaProducto", forma.dgvdetail)
        Assert.False(r.Item1)
        Assert.Contains("solo se permiten cantidades de 12,6", r.Item2.Single)
        forma.EditarRenglon(0, "Tipo")
        For Each nombre In {"MaxiClean", "ZenreVik"}
            ' The value is cleared before each function, so the 33.5 checked after the second one
            ' cannot be left over from the first.
            forma.BookDataset.dtDet.Rows(0)("ValorUnitario") = DBNull.Value
            Assert.True(Funcion(forma, nombre, forma.dgvdetail).Item1, nombre)
            Assert.Equal(33.5D, CDec(forma.dgvdetail.Rows(0).Cells("ValorUnitario").Value))
        Next
        ' With no product code, ZenreVik returns True with no messages and leaves the earlier
        ' value in place.
        forma.BookDataset.dtDet.Rows(0)("ClaveProducto") = DBNull.Value
        Dim sinClave = Funcion(forma, "ZenreVik", forma.dgvdetail)
        Assert.True(sinClave.Item1)
        Assert.Empty(sinClave.Item2)
        Assert.Equal(33.5D, CDec(forma.dgvdetail.Rows(0).Cells("ValorUnitario").Value))
    End Sub

    <Fact>
    Public Sub Aldevia_razon_social_no_facturar_y_servicio_bloqueado()
        ' The company name ACME is already registered in dbenc21.
        Sql("INSERT INTO dbenc21 VALUES (1,0,1,'ACME')")
        Dim forma = Ventas("Empresa=ACME", "Facturado=NO", "NumeroSolicitud=7")
        Dim r = Validar(forma, "Aldevia_RazonSocial", Campo(forma, "Empresa"))
        Assert.False(r.Item1)
        Assert.Contains("ya está dada de alta", r.Item2.Single)
        For Each nombre In {"Coparmex_NoFacturar", "Aldevia_NoFacturar"}
            ' Total is cleared before each call, so each function must set "1" on its own.
            forma.objDocumentUI.WriteinHeaderField("Total", "")
            Assert.True(Funcion(forma, nombre, Campo(forma, "Facturado")).Item1, nombre)
            Assert.Equal("1", forma.objDocumentUI.GetFieldValue("Total"))
        Next
        ' Writes the request number into the dataset row directly. With it set, the handler locks
        ' Empresa and leaves SerieFactura editable.
        forma.BookDataset.dtEnc.Rows(0)("NumeroSolicitud") = 7
        BookEventHandlers.ExecuteHandler(forma, "aldeviadisableservicecontrols", "", "")
        Assert.True(CType(Campo(forma, "Empresa").Editor, TextBox).ReadOnly)
        Assert.False(CType(Campo(forma, "SerieFactura").Editor, TextBox).ReadOnly)
    End Sub

    <Fact>
    Public Sub Prefactura_descripcion_de_orden_y_matricula()
        ' Record 4 of the country and state table ends with Texas, project 9 belongs to "Empresa
        ' Nueve", and the counter variable Matricula holds 41.
        Sql("INSERT INTO eFact_SAAA09ENC VALUES (1,81,4,'MEX','México','JAL','Jalisco','USA','Estados Unidos','TX','Texas')",
            "INSERT INTO dbenc393 VALUES (1,0,9,'E9','Empresa Nueve','Implantación')",
            "INSERT INTO iProjectVariablesENC VALUES (1,84,1,'Minetra','Minetra','Matricula','41')")
        Dim forma = Ventas("ProyectoInterno=9")
        For Each nombre In {"AutoExpress_ObtenPaisEstadoDePrefactura", "NorvoVia_ObtenPaisEstadoDePrefactura"}
            forma.objDocumentUI.WriteinHeaderField("StateST", "")
            ' The pre-invoice key is read from the editor's Tag, here record 4. StateST is cleared
            ' first, so each function must fill it on its own.
            Campo(forma, "Prefactura").Editor.Tag = "4"
            Assert.True(Funcion(forma, nombre, Campo(forma, "Prefactura")).Item1, nombre)
            Assert.Equal("Texas", forma.objDocumentUI.GetFieldValue("StateST"))
        Next
        Assert.True(Funcion(forma, "GetProjectOrderDescription", Campo(forma, "ProyectoInterno")).Item1)
        Assert.Equal("Empresa Nueve", forma.objDocumentUI.GetFieldValue("RazonSocial"))
        Assert.True(Funcion(forma, "MinetraMatricula", Campo(forma, "Matricula")).Item1)
        Assert.Equal("41", forma.objDocumentUI.GetFieldValue("Matricula"))
        ' The enrollment number handed out is 41, and the stored counter is advanced to 42.
        Assert.Equal("42", SqlHelper.ExecuteScalar("SELECT TextoValue FROM iProjectVariablesENC", cadena))
    End Sub

    <Fact>
    Public Sub Contratos_tipo_de_renta_conceptos_importe_y_periodo()
        ' Detail row 0 is a FIXED RENT of 10 units of M2. Row 1 is a VARIABLE RENT.
        Sql("INSERT INTO dbDet80 (CVE_ENC,NUM_DOC,IDDET,TipoDeCargo,TipoDeConcepto,Unidades,Cantidad) VALUES (1,0,1,'FIJO','RENTA','M2','10'),(1,0,2,'VARIABLE','RENTA',NULL,NULL)")
        Dim forma = Ventas("TipoDeRenta=RF", "FrecuenciaClcul=MENSUAL", "Moneda=MXN")
        ' Rent type RF clears the calculation frequency and makes it read-only.
        Assert.True(Funcion(forma, "GSM_Contratos_TipoDeRenta", Campo(forma, "TipoDeRenta")).Item1)
        Assert.True(CType(Campo(forma, "FrecuenciaClcul").Editor, TextBox).ReadOnly)
        Assert.Equal("", forma.objDocumentUI.GetFieldValue("FrecuenciaClcul"))
        forma.EditarRenglon(1)
        Dim concepto = forma.HeaderDetail_Editor.objDocumentUI_Det.Campo("TipoDeConcepto")
        ' The VARIABLE/RENTA pair is refused in Conceptos, and the concept field is emptied.
        Dim r = Validar(forma, "GSM_Contratos_ValidaConceptos", concepto)
        Assert.False(r.Item1)
        Assert.Contains("no puede aceptar en Conceptos VARIABLE/RENTA", r.Item2.Single)
        Assert.Equal("", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("TipoDeConcepto"))
        forma.EditarRenglon(0)
        forma.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("PrecioXUnidad", "25")
        Dim cantidad = forma.HeaderDetail_Editor.objDocumentUI_Det.Campo("Cantidad")
        ' Importe is 25 per unit × 10 units = 250.
        Assert.True(Funcion(forma, "GSM_ContratosRentas_CalculaImporte", cantidad).Item1)
        Assert.Equal("250", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("Importe"))
        forma.objDocumentUI.WriteinHeaderField("FrecuenciaClcul", "TRIMESTRAL")
        ' Copies the header's frequency and currency into the detail row's period and currency
        ' fields.
        Assert.True(Funcion(forma, "GSM_VentasRentaVariable_PeriodoMoneda", cantidad).Item1)
        Assert.Equal("TRIMESTRAL", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("PeriodoVentas"))
        Assert.Equal("MXN", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("MonedaDeVentas"))
    End Sub

    <Fact>
    Public Sub actualizafoliomatricula_asigna_el_folio_y_lo_avanza()
        ' The counter for JAL stands at 15. Saved record 5 uses JAL.
        Sql("INSERT INTO MATRICULAS VALUES ('JAL',15)", "INSERT INTO dbEnc80 (CVE_ENC,CVE_BLOQ,NUM_DOC,Matricula) VALUES (5,80,5,'JAL')")
        Dim forma = Ventas("Matricula=JAL")
        ' Pointing the dataset row at NUM_DOC 5 makes the handler write to that saved record.
        forma.BookDataset.dtEnc.Rows(0)("NUM_DOC") = 5
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "actualizafoliomatricula", "[Matricula]", "[FolioMatricula]"))
        Assert.Equal(15L, CLng(SqlHelper.ExecuteScalar("SELECT FolioMatricula FROM dbEnc80 WHERE NUM_DOC = 5", cadena)))
        ' The record receives 15, and the counter moves on to 16.
        Assert.Equal(16L, CLng(SqlHelper.ExecuteScalar("SELECT Folio FROM MATRICULAS", cadena)))
        ' A second call that also lists Sucursal stores 16 on the same record.
        Assert.True(Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "actualizafoliomatricula", "[Matricula] [Sucursal]", "[FolioMatricula]")).Item1)
        Assert.Equal(16L, CLng(SqlHelper.ExecuteScalar("SELECT FolioMatricula FROM dbEnc80 WHERE NUM_DOC = 5", cadena)))
    End Sub

    <Fact>
    Public Sub Correos_de_proyecto_y_ticket_terminados()
        ' The sink listens on a free port, because port 0 is requested. It writes each message it
        ' receives as a file in this new temp folder.
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString)
        Dim sink As New SmtpSink.Servidor(0, carpeta)
        sink.Iniciar()
        ' Sends the system's mail to the sink's port. Project 12 and ticket 30 start in open
        ' states; the forms then move them to finished states.
        Sql($"UPDATE dbconfig99 SET SmtpPort = {sink.Puerto}, SmtpLogin = 'proyectos@empresa.example'",
            "INSERT INTO dbenc135 (CVE_ENC,CVE_BLOQ,NUM_DOC,Estatus,TipoProyecto) VALUES (1,135,12,'EN PROCESO','Proyecto')",
            "INSERT INTO dbenc169 (CVE_ENC,CVE_BLOQ,NUM_DOC,Estatus,Email) VALUES (1,169,30,'ABIERTO','cliente@cliente.example')")
        Dim forma = Abrir("Proyectos", 12, "Estatus=TERMINADO", "RaznSocial=ACME", "Instalador=Luis")
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "enviacorreoproyectoterminado", "", ""))
        forma = Abrir("Tickets", 30, "Estatus=CERRADO", "Cliente=ACME", "Asunto=Impresora")
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "enviacorreoticketterminado", "", ""))
        ' The files are sorted by name to pair them with the send order. Each contains the SMTP
        ' dialogue, including the RCPT TO line and the headers.
        Dim correos = IO.Directory.GetFiles(carpeta).OrderBy(Function(f) f).Select(Function(f) IO.File.ReadAllText(f)).ToList
        Assert.Equal(2, correos.Count)
        Assert.Contains("RCPT TO:<supervisor@mail.example>", correos(0))
        Assert.Contains("Subject: Proyecto 12 Terminado", correos(0))
        Assert.Contains("RCPT TO:<cliente@cliente.example>", correos(1))
        Assert.Contains("Subject: Ticket 30 Terminado", correos(1))
    End Sub

    <Fact>
    Public Sub Recibos_bloqueados_por_pago_permiso_o_factura()
        ' Product system 7 is INMOB. Record 2 carries "P-9" and is listed in PagoDocumento, while
        ' record 1 does not.
        Sql("INSERT INTO SISTEMAS VALUES (7,'INMOB')", "INSERT INTO dbEnc61 VALUES (1,61,1,'',NULL,100),(2,61,2,'P-9',NULL,100)", "INSERT INTO PagoDocumento VALUES (4,2)")
        Dim forma = Abrir("Recibos", 2)
        BookEventHandlers.ExecuteHandler(forma, "monyordeshabilitacontrolesrecibos", "", "")
        Assert.False(forma.SaveBarButtonItem.Enabled)
        ' A new receipt stays locked until a PERMISOS row for system 7 and user 1 exists.
        forma = Abrir("Recibos", 0)
        BookEventHandlers.ExecuteHandler(forma, "monyordeshabilitacontrolesrecibos", "", "")
        Assert.False(forma.SaveBarButtonItem.Enabled)
        Sql("INSERT INTO PERMISOS VALUES (7,1,NULL,NULL,1,1)")
        forma = Abrir("Recibos", 0)
        BookEventHandlers.ExecuteHandler(forma, "monyordeshabilitacontrolesrecibos", "", "")
        Assert.True(forma.SaveBarButtonItem.Enabled)
        forma = Abrir("Recibos", 2)
        BookEventHandlers.ExecuteHandler(forma, "memberdeshabilitacontrolesrecibos", "", "")
        Assert.False(forma.SaveBarButtonItem.Enabled)
        forma = Abrir("Recibos", 1)
        BookEventHandlers.ExecuteHandler(forma, "memberdeshabilitacontrolesrecibos", "", "")
        Assert.True(forma.SaveBarButtonItem.Enabled)
    End Sub

    <Fact>
    Public Sub Pedido_facturado_queda_de_solo_lectura()
        ' Invoice record 1 is generated for order 5. Order 6 has no invoice.
        Sql("INSERT INTO eFact_FoliosENC VALUES (1,62,1,60,'A',1)", "INSERT INTO dbEnc60 (CVE_ENC,CVE_BLOQ,NUM_DOC,Pedido,IsGenerated) VALUES (1,60,1,5,1)",
            "INSERT INTO dbEnc80 (CVE_ENC,CVE_BLOQ,NUM_DOC) VALUES (5,80,5),(6,80,6)")
        Dim forma = Abrir("Ventas", 5)
        Dim r = Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "desactivarsipedidoestafacturado", "", ""))
        ' The handler warns that the order is already invoiced and makes the header read-only.
        Assert.Contains("ya se a facturado", r.Item2.Single)
        Assert.True(CType(Campo(forma, "Empresa").Editor, TextBox).ReadOnly)
        forma = Abrir("Ventas", 6)
        Assert.Empty(Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, "desactivarsipedidoestafacturado", "", "")).Item2)
    End Sub

    <Fact>
    Public Sub Front_combina_datos_e_inserta_el_registro_82()
        ' Table T1 is Clientes and T2 is Proveedores.
        Sql("INSERT INTO F_TABCONFENC VALUES (1,'T1','Clientes'),(2,'T2','Proveedores')", "INSERT INTO F_TAB_DESCENC (CVE_ENC,CVE_BLOQ,NUM_DOC) VALUES (3,64,3)")
        Dim forma = CType(BookEditForm.Abrir("F_TAB_DESC", 3, "xEBC110014"), BookEditForm)
        forma.objDocumentUI.WriteinHeaderField("defcves", "T1")
        forma.objDocumentUI.WriteinHeaderField("defcves2", "T2")
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "combinadatosfront", "", ""))
        ' The two selected table descriptions are joined with " + ".
        Assert.Equal("Clientes + Proveedores", forma.objDocumentUI.GetFieldValue("descves"))
        forma.objDocumentUI.WriteinHeaderField("cve_sm81", "S1")
        ' Called twice with S1 and then S2. Only one row remains, holding S2 and NUM_DOC 3, so the
        ' second call takes the place of the first.
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "insertinfdes82", "F_INFDES82ENC", ""))
        forma.objDocumentUI.WriteinHeaderField("cve_sm81", "S2")
        BookEventHandlers.ExecuteHandler(forma, "insertinfdes82", "F_INFDES82ENC", "")
        Dim filas = SqlHelper.ExecuteDatatable("SELECT NUM_DOC, cve_sm82, USUARIO FROM F_INFDES82ENC", cadena)
        Assert.Equal(1, filas.Rows.Count)
        Assert.Equal("S2", filas.Rows(0)("cve_sm82"))
        Assert.Equal(3L, CLng(filas.Rows(0)("NUM_DOC")))
    End Sub

End Class
