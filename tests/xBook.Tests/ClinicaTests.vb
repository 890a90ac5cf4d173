Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.MINETRA.xBook
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>Clínica y Ecuador: patients (SRI identification rules, civil registry), supplier
''' invoices (book 334) and the journal-detail editor.</summary>
Public Class ClinicaTests

    ''' <summary>
    ''' Shared so that the civil-registry service is created and started once, by the first test
    ''' that needs it, and then reused by the later tests in this class.
    ''' </summary>
    Private Shared registro As RegistroCivil.Servicio
    Private ReadOnly cadena As String

    Public Sub New()
        ' Product 7 carries three prices, 40, 35 and 30, for the price-list tests to choose
        ' between; supplier document 1 holds P1's invoice 150 and retention folio R-9, which the
        ' duplicate checks run into.
        cadena = NuevaBase("INSERT INTO eProduct (CVE_ENC,CVE_BLOQ,NUM_DOC,Clave,ValorUnitario,PrecioDeVenta2,PrecioDeVenta3) VALUES (7,4,7,'CONS',40,35,30)",
                           "INSERT INTO dbEnc334 (CVE_ENC,CVE_BLOQ,NUM_DOC,IdProveedor,NumFactura,FolioRetencion) VALUES (1,334,1,'P1','150','R-9')")
    End Sub

    ''' <summary>
    ''' The header field is written only when a value is given, so Nothing checks whatever is
    ''' already there while an empty string clears the field first; the rule then runs against that
    ''' field's control.
    ''' </summary>
    Private Function Validar(forma As BookEditForm, regla As String, nombre As String, Optional valor As String = Nothing) As Tuple(Of Boolean, List(Of String))
        If valor IsNot Nothing Then forma.objDocumentUI.WriteinHeaderField(nombre, valor)
        Return Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, nombre), regla))
    End Function

    Private Function Funcion(forma As BookEditForm, nombre As String, Optional remitente As Object = Nothing) As Tuple(Of Boolean, List(Of String))
        ' The optional remitente is passed through as the sender, and the detail-row functions
        ' below receive the grid this way.
        Return Ejecutar(Function() xBook.Funcion_Avanzada_(forma, remitente, nombre))
    End Function

    <Fact>
    Public Sub RUC_segun_el_algoritmo_del_SRI()
        ' TipoIdentificacion 04 makes the RUC rule apply; each case rewrites the same RUC field
        ' and expects exactly one message when it fails.
        Dim forma = Abrir("CLI_Pacientes", 0, "TipoIdentificacion=04")
        Dim r = Validar(forma, "Clinica_RUC_validaSRI", "RUC", "")
        Assert.False(r.Item1)
        Assert.Contains("debe capturar el RUC", r.Item2.Single)
        For Each valido In {"1710034065001", "1790011674001", "1760011860001"}
            Assert.True(Validar(forma, "Clinica_RUC_validaSRI", "RUC", valido).Item1, valido)
        Next
        ' These two differ by one digit from valid RUCs, and the message names the taxpayer kind;
        ' the short, lettered and third-digit cases each fail their own earlier check.
        Assert.Contains("Empresa Privada", Validar(forma, "Clinica_RUC_validaSRI", "RUC", "1790011675001").Item2.Single)
        Assert.Contains("Persona Natural", Validar(forma, "Clinica_RUC_validaSRI", "RUC", "1710034066001").Item2.Single)
        Assert.Contains("13 dígitos", Validar(forma, "Clinica_RUC_validaSRI", "RUC", "17100340650").Item2.Single)
        Assert.Contains("solo dígitos", Validar(forma, "Clinica_RUC_validaSRI", "RUC", "17100340650AB").Item2.Single)
        Assert.Contains("tercer dígito", Validar(forma, "Clinica_RUC_validaSRI", "RUC", "1770011674001").Item2.Single)
    End Sub

    <Fact>
    Public Sub Cedula_y_pasaporte_segun_el_tipo_de_identificacion()
        Dim forma = Abrir("CLI_Pacientes", 0, "TipoIdentificacion=05")
        Assert.True(Validar(forma, "Clinica_cedula_validaSRI", "Cedula", "0926687856").Item1)
        Assert.True(Validar(forma, "Clinica_cedula_validaSRI", "Cedula", "2412345676").Item1)
        ' One has a changed final digit and the other a changed leading pair, and both get the
        ' same "not valid" message.
        Assert.Contains("NO es válida", Validar(forma, "Clinica_cedula_validaSRI", "Cedula", "0926687857").Item2.Single)
        Assert.Contains("NO es válida", Validar(forma, "Clinica_cedula_validaSRI", "Cedula", "3026687856").Item2.Single)
        Assert.Contains("debe capturar la cédula", Validar(forma, "Clinica_cedula_validaSRI", "Cedula", "").Item2.Single)
        ' Switching the type to 06 moves checking to the passport rule, which fails on an empty
        ' passport and accepts A1234567.
        forma.objDocumentUI.WriteinHeaderField("TipoIdentificacion", "06")
        Assert.False(Validar(forma, "Clinica_pasaporte_validaSRI", "Pasaporte", "").Item1)
        Assert.True(Validar(forma, "Clinica_pasaporte_validaSRI", "Pasaporte", "A1234567").Item1)
    End Sub

    <Fact>
    Public Sub Factura_de_proveedor_repetida_fuera_de_rango_o_sin_fecha()
        ' P1 with invoice 150 repeats document 1 from the constructor, so the rule rejects it and
        ' blanks NumFactura.
        Dim forma = Abrir("CXP_FacturasProveedor", 0, "IdProveedor=P1", "NumFactura=150")
        Dim r = Validar(forma, "Clinica_ValidaFacturaProveedor", "NumFactura")
        Assert.False(r.Item1)
        Assert.Contains("ya ha sido capturada en el Documento 1", r.Item2.Single)
        Assert.Equal("", forma.objDocumentUI.GetFieldValue("NumFactura"))
        ' Supplier P2 has no earlier invoice and 150 lies within folios 100 to 200, so it passes;
        ' a FechaFactura after caducidadFin fails and is reset to today, and 201 exceeds FolioFin.
        forma = Abrir("CXP_FacturasProveedor", 0, "IdProveedor=P2", "NumFactura=150", "FolioIni=100", "FolioFin=200", "caducidadIni=2026-01-01", "caducidadFin=2026-06-30")
        Assert.True(Validar(forma, "Clinica_ValidaFacturaProveedor", "NumFactura").Item1)
        r = Validar(forma, "Clinica_ValidaFacturaProveedor", "FechaFactura", "2026-07-15")
        Assert.False(r.Item1)
        Assert.Contains("es mayor al rango de Facturas", r.Item2.Single)
        Assert.Equal(Date.Today, forma.objDocumentUI.GetFieldValue("FechaFactura"))
        Assert.Contains("fuera del rango", Validar(forma, "Clinica_ValidaFacturaProveedor", "NumFactura", "201").Item2.Single)
    End Sub

    <Fact>
    Public Sub Folio_de_retencion_repetido()
        Dim forma = Abrir("CXP_FacturasProveedor", 0, "IdProveedor=P1", "FolioRetencion=R-9")
        Dim r = Validar(forma, "Clinica_ValidaRetencionProveedor", "FolioRetencion")
        Assert.False(r.Item1)
        Assert.Contains("ya ha sido capturado en el Documento 1", r.Item2.Single)
        Assert.True(Validar(forma, "Clinica_ValidaRetencionProveedor", "FolioRetencion", "R-10").Item1)
        ' Opening document 1 itself, whose own folio is R-9, passes, so the document's stored
        ' folio does not count as a repeat of itself.
        Assert.True(Validar(Abrir("CXP_FacturasProveedor", 1), "Clinica_ValidaRetencionProveedor", "FolioRetencion").Item1)
    End Sub

    <Fact>
    Public Sub Registro_civil_llena_los_datos_del_paciente()
        If registro Is Nothing Then
            ' The service is built only if no earlier test created it; the CSV next to the test
            ' binaries supplies the citizens.
            registro = New RegistroCivil.Servicio(18733, IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ciudadanos.csv"))
            registro.Iniciar()
        End If
        Dim forma = Abrir("CLI_Pacientes", 0, "Cedula=1710034065")
        Dim r = Validar(forma, "Clinica_RegistroCivil_ValidaCedula", "Cedula")
        Assert.True(r.Item1)
        Assert.Empty(r.Item2)
        Assert.Equal("PEREZ LOPEZ JUAN CARLOS", forma.objDocumentUI.GetFieldValue("nomCompleto"))
        Assert.Equal("AV. AMAZONAS N34-120 QUITO", forma.objDocumentUI.GetFieldValue("domicilio"))
        Assert.Equal("M", forma.objDocumentUI.GetFieldValue("sexo"))
        Assert.Equal(New Date(1985, 3, 15), forma.objDocumentUI.GetFieldValue("fhaNacimiento"))
        ' A cédula that is absent from the registry fails, and the fields filled by the previous
        ' lookup keep their values.
        r = Validar(forma, "Clinica_RegistroCivil_ValidaCedula", "Cedula", "0102030405")
        Assert.False(r.Item1)
        Assert.Contains("No existe cédula en Registro Civil", r.Item2.Single)
        Assert.Equal("PEREZ LOPEZ JUAN CARLOS", forma.objDocumentUI.GetFieldValue("nomCompleto"))
        Assert.Equal("M", forma.objDocumentUI.GetFieldValue("sexo"))
    End Sub

    <Fact>
    Public Sub Edad_dependiente_y_datos_de_la_factura()
        ' The birth date is 30 years ago plus one day, so the birthday falls tomorrow and the age
        ' is 29; moving the date back one day gives 30.
        Dim forma = Abrir("CLI_Pacientes", 0, "fhaNacimiento=" & Date.Today.AddYears(-30).AddDays(1).ToString("yyyy-MM-dd"), "dependiente=N", "idAfiliado=A-7", "NombreAfiliado=ANA MORA")
        Assert.True(Funcion(forma, "Clinica_CalcularEdad").Item1)
        Assert.Equal("29", forma.objDocumentUI.GetFieldValue("Edad"))
        forma.objDocumentUI.WriteinHeaderField("fhaNacimiento", Date.Today.AddYears(-30).ToString("yyyy-MM-dd"))
        Funcion(forma, "Clinica_CalcularEdad")
        Assert.Equal("30", forma.objDocumentUI.GetFieldValue("Edad"))
        ' With dependiente=N, the beneficiary name is expected to be the affiliate's name, ANA
        ' MORA.
        Assert.True(Funcion(forma, "Clinica_DependienteBeneficiario").Item1)
        Assert.Equal("ANA MORA", forma.objDocumentUI.GetFieldValue("NombreBeneficia"))
        forma.objDocumentUI.WriteinHeaderField("fhaNacimiento", "")
        ' An empty birth date makes the age function fail.
        Assert.False(Funcion(forma, "Clinica_CalcularEdad").Item1)
    End Sub

    <Fact>
    Public Sub Autorizacion_del_XML_acceso_a_la_poliza_y_total_de_la_factura()
        Dim xml = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".xml")
        IO.File.WriteAllText(xml, "<autorizacion><estado>AUTORIZADO</estado><numeroAutorizacion>1512202601179001167400120010020000001231234567812</numeroAutorizacion></autorizacion>")
        ' This ECFACTURA row carries the total 560.5, which Clinica_cxcRetencion_DatosFactura
        ' copies into TotalFactura below.
        SqlHelper.ExecuteNonQuery("INSERT INTO ECFACTURA VALUES (1,1,2,123,560.5,1,2)", cadena)
        Dim forma = Abrir("CXP_FacturasProveedor", 0, "AdjuntarXML=" & xml, "FolioPoliza=55", "NumFactura=001-002-000000123")
        Assert.True(Funcion(forma, "Clinica_SINF_ExtraerNumAutorizacionXML").Item1)
        Assert.Equal("1512202601179001167400120010020000001231234567812", forma.objDocumentUI.GetFieldValue("AutorizacionSRI"))
        Assert.True(Funcion(forma, "Clinica_cxcRetencion_DatosFactura").Item1)
        Assert.Equal("560.5", forma.objDocumentUI.GetFieldValue("TotalFactura"))
        ' The argument file is removed first so the poll below can only find one written during
        ' this run; otherwise a stale file could make the test pass.
        IO.File.Delete("SINF.argumentos.txt")
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login = "cajero" : LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password = "clave"
        Assert.True(Funcion(forma, "Clinica_AccesoDirectoPoliza").Item1)
        ' Polls up to 100 times at 100 ms, about ten seconds, because the argument file may appear
        ' only after the function has returned.
        For i = 1 To 100
            If IO.File.Exists("SINF.argumentos.txt") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' The expected line holds the login and password set above, the screen name and poliza
        ' folio 55, all joined by " | ".
        Assert.Equal("cajero | clave | PANTALLAPOLIZAS | 1 | 55", IO.File.ReadAllText("SINF.argumentos.txt").Trim)
        ' Appending ".no" points to a file that does not exist, so the extraction reports it as
        ' missing.
        forma.objDocumentUI.WriteinHeaderField("AdjuntarXML", xml & ".no")
        Dim r = Funcion(forma, "Clinica_SINF_ExtraerNumAutorizacionXML")
        Assert.False(r.Item1)
        Assert.Contains("No existe el archivo", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub Listas_de_precio_de_la_poliza()
        SqlHelper.ExecuteNonQuery("INSERT INTO dbEnc157 VALUES (1,157,1,'1101','B');INSERT INTO ePolizaENC (CVE_ENC,CVE_BLOQ,NUM_DOC) VALUES (1,41,1);" &
                                  "INSERT INTO ePoliza (CVE_ENC,NUM_DOC,IDDET,CveCtaContable,idProducto) VALUES (1,1,1,'1101','7')", cadena)
        ' The inserted rows link account 1101 to list B and put product 7 on the poliza line, so
        ' list B yields PrecioDeVenta2 of 35 and a cleared list falls back to ValorUnitario of 40.
        Dim forma = Abrir("ePoliza", 1)
        Assert.True(Funcion(forma, "Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio").Item1)
        Assert.Equal("B", forma.objDocumentUI.GetFieldValue("ListaDePrecios"))
        Assert.True(Funcion(forma, "Clinica_ListaDePrecio_Polizas").Item1)
        Assert.Equal("35", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("Precio"))
        forma.objDocumentUI.WriteinHeaderField("ListaDePrecios", "")
        Funcion(forma, "Clinica_ListaDePrecio_Polizas")
        Assert.Equal("40", forma.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("Precio"))
    End Sub

    <Fact>
    Public Sub Clinica_ListaDePrecio_por_SQL_Server_escribe_la_lista_y_su_precio()
        ' Patient list C applies to both lines; product 7 on line one gets PrecioDeVenta3 of 30,
        ' while product 99 is not in eProduct and its price stays DBNull.
        SqlHelper.ExecuteNonQuery("INSERT INTO dbEnc158 VALUES (1,158,1,'PAC-1','C');INSERT INTO dbDet158 (CVE_ENC,NUM_DOC,IDDET,CodigoPrincipal,idProducto) VALUES (1,1,1,'CONS','7'),(1,1,2,'CONS','99')", cadena)
        Dim forma = Abrir("CLI_CargosPacientes", 1)
        ' The row is put under edit in CodigoPrincipal first, and the grid is then passed in as
        ' the sender.
        forma.EditarRenglon(0, "CodigoPrincipal")
        Dim r = Funcion(forma, "Clinica_ListaDePrecio", forma.dgvdetail)
        Assert.True(r.Item1)
        Assert.Empty(r.Item2)
        Assert.Equal("C", forma.dgvdetail.Rows(0).Cells("ListaPrecioDet").Value)
        Assert.Equal(30D, CDec(forma.dgvdetail.Rows(0).Cells("PrecioUnitario").Value))
        forma.EditarRenglon(1, "CodigoPrincipal")
        Assert.True(Funcion(forma, "Clinica_ListaDePrecio", forma.dgvdetail).Item1)
        Assert.True(IsDBNull(forma.dgvdetail.Rows(1).Cells("PrecioUnitario").Value))
    End Sub

    <Fact>
    Public Sub Datos_de_factura_manual_de_Ecuador()
        SqlHelper.ExecuteNonQuery("INSERT INTO ecFacturasManualesENC VALUES (1,42,1,'1122334455','001-002','IMP-77','2026-01-01','2027-12-31','1','500');" &
                                  "INSERT INTO ecFact_FoliosENC VALUES (1,43,1,'1','001-002','431')", cadena)
        ' TipoComprobante 1 with serie 001-002 matches both inserted rows and fills the
        ' authorization, validity end and current folio; 0 empties the authorization and still
        ' succeeds, while X fails.
        Dim forma = Abrir("CXP_FacturasProveedor", 0, "TipoComprobante=1", "Serie=001-002")
        Assert.True(Funcion(forma, "Ecuador_DatosFacturaManual").Item1)
        Assert.Equal("1122334455", forma.objDocumentUI.GetFieldValue("AutorizacionManual"))
        Assert.Equal(New Date(2027, 12, 31), forma.objDocumentUI.GetFieldValue("VigenciaHasta"))
        Assert.Equal("431", forma.objDocumentUI.GetFieldValue("FolioActual"))
        forma.objDocumentUI.WriteinHeaderField("TipoComprobante", "0")
        Assert.True(Funcion(forma, "Ecuador_DatosFacturaManual").Item1)
        Assert.Equal("", forma.objDocumentUI.GetFieldValue("AutorizacionManual"))
        forma.objDocumentUI.WriteinHeaderField("TipoComprobante", "X")
        Assert.False(Funcion(forma, "Ecuador_DatosFacturaManual").Item1)
    End Sub

End Class
