Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.MINETRA.xBook
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>Eventos y banquetes: event documents (book BANQ_EVENTOS) and their handlers.</summary>
Public Class EventosTests

    ''' <summary>
    ''' Connection string of this test's database, used to add rows and to read back what handlers
    ''' wrote.
    ''' </summary>
    Private ReadOnly cadena As String

    Public Sub New()
        ' The general configuration row names the fields FHAEVENTO, CVESALON, HRAINICIO and
        ' HRAFINAL. Event 1 'Boda' is cancelled, takes salon S1 from 09:00 to 18:00 on 2026-12-20,
        ' and has no parent. Events 2 and 3 are confirmed children of event 1 (EVENTOPADRE 1), in
        ' S2 and S3.
        cadena = NuevaBase("INSERT INTO BANQ_ConfigGralENC VALUES (1,21,1,'FHAEVENTO','CVESALON','HRAINICIO','HRAFINAL',20)",
                  "INSERT INTO BANQ_EventosENC (CVE_ENC,CVE_BLOQ,NUM_DOC,Descripcion,CVESALON,FHAEVENTO,FHAFIN,HRAINICIO,HRAFINAL,ESTATUS,EVENTOPADRE,Empresa,Ejecutivo,Tarifa,MotivoCancelacion) VALUES " &
                  "(1,20,1,'Boda','S1','2026-12-20 00:00:00','2026-12-20 00:00:00','2026-12-20 09:00:00','2026-12-20 18:00:00','Cancelado',0,'E1','EJ1',5000,'Clima')," &
                  "(2,20,2,'Misa','S2','2026-12-21 00:00:00','2026-12-21 00:00:00','2026-12-21 09:00:00','2026-12-21 10:00:00','Confirmado',1,NULL,NULL,NULL,NULL)," &
                  "(3,20,3,'Cena','S3','2026-12-22 00:00:00','2026-12-22 00:00:00','2026-12-22 20:00:00','2026-12-22 23:00:00','Confirmado',1,NULL,NULL,NULL,NULL)")
    End Sub

    ''' <summary>
    ''' Opens event numDoc; number 0 gives a new document. Then it writes each "name=value" pair
    ''' into the header.
    ''' </summary>
    Private Function Evento(numDoc As Integer, ParamArray campos As String()) As BookEditForm
        Dim forma = BookEditForm.Abrir("BANQ_EVENTOS", numDoc, "xEBC850010")
        For Each c In campos
            ' The value is everything after the first '='. So "HRAINICIO=2026-12-20 12:00" writes
            ' "2026-12-20 12:00" into HRAINICIO.
            forma.objDocumentUI.WriteinHeaderField(c.Split("="c)(0), c.Substring(c.IndexOf("="c) + 1))
        Next
        Return forma
    End Function

    ''' <summary>
    ''' Runs a named event handler with its parameter string and the queued dialog answers. Nothing
    ''' becomes an empty answer array.
    ''' </summary>
    Private Function Manejar(forma As BookEditForm, handler As String, Optional entrada As String = "", Optional respuestas As String() = Nothing) As Tuple(Of Boolean, List(Of String))
        Return Ejecutar(Function() BookEventHandlers.ExecuteHandler(forma, handler, entrada, ""), If(respuestas, {}))
    End Function

    <Fact>
    Public Sub Banquetes_Ocupacion_rechaza_un_evento_dentro_de_otro_en_el_mismo_salon()
        ' With gConfig cleared, the rule only shows a message saying it received no connection
        ' object, and it returns True.
        Mod_Global.gConfig = Nothing
        Dim forma = Evento(0, "CVESALON=S1", "FHAEVENTO=2026-12-20", "HRAINICIO=2026-12-20 12:00", "HRAFINAL=2026-12-20 14:00")
        Dim r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "CVESALON"), "Banquetes_Ocupación"))
        Assert.True(r.Item1)
        Assert.Contains("No recibí el objeto de conexión gConfig", r.Item2.Single)
        ' A field-function call with an empty name comes first. After it, the rule can reach its
        ' data and finds the clash, so this order is needed.
        xBook.Funcion_Avanzada_(forma, Campo(forma, "CVESALON"), "")
        r = Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "CVESALON"), "Banquetes_Ocupación"))
        Assert.False(r.Item1)
        Assert.Contains("Existe un evento programado", r.Item2.Single)
        ' A rejected salon is blanked. That is why each loop pass below writes S1 again.
        Assert.Equal("", forma.objDocumentUI.GetFieldValue("CVESALON"))
        ' 08:00–10:00 overlaps the start of Boda's 09:00–18:00, and 17:00–19:00 overlaps its end.
        ' Both are rejected.
        For Each horas In {"08:00|10:00", "17:00|19:00"}
            forma.objDocumentUI.WriteinHeaderField("CVESALON", "S1")
            forma.objDocumentUI.WriteinHeaderField("HRAINICIO", "2026-12-20 " & horas.Split("|"c)(0))
            forma.objDocumentUI.WriteinHeaderField("HRAFINAL", "2026-12-20 " & horas.Split("|"c)(1))
            Assert.False(Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "CVESALON"), "Banquetes_Ocupación")).Item1)
        Next
        ' 18:00–20:00 starts exactly when Boda ends and is accepted, so touching end points do not
        ' clash.
        forma.objDocumentUI.WriteinHeaderField("CVESALON", "S1")
        forma.objDocumentUI.WriteinHeaderField("HRAINICIO", "2026-12-20 18:00")
        forma.objDocumentUI.WriteinHeaderField("HRAFINAL", "2026-12-20 20:00")
        Assert.True(Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "CVESALON"), "Banquetes_Ocupación")).Item1)
        ' Boda checked against itself passes, so its own record is not counted as occupying S1.
        forma = Evento(1)
        Assert.True(Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, "CVESALON"), "Banquetes_Ocupación")).Item1)
    End Sub

    <Fact>
    Public Sub Duracion_renta_y_totales_del_evento()
        ' An end of 02:00 before a start of 22:00 wraps past midnight: 2 hours + 2 hours = 4. Rent
        ' is 4 × 150 = 600. Subtotal is 600 + 400 services = 1000. Total is 1000 × 1.16 = 1160.
        ' Each function reads the field written by the one before, so this order is needed.
        Dim forma = Evento(0, "HRAINICIO=2026-12-20 22:00", "HRAFINAL=2026-12-20 02:00", "PRECIOHORA=150", "SERVICIOS=400", "PORCIVA=16")
        Assert.True(xBook.Funcion_Avanzada_(forma, Campo(forma, "HRAFINAL"), "DuracionEvento"))
        Assert.Equal("4", forma.objDocumentUI.GetFieldValue("DURACION"))
        Assert.True(xBook.Funcion_Avanzada_(forma, Campo(forma, "HRAFINAL"), "RentaSalon"))
        Assert.Equal("600", forma.objDocumentUI.GetFieldValue("RENTASALON"))
        Assert.True(xBook.Funcion_Avanzada_(forma, Campo(forma, "HRAFINAL"), "Totales"))
        Assert.Equal("1000", forma.objDocumentUI.GetFieldValue("SUBTOTAL"))
        Assert.Equal("1160", forma.objDocumentUI.GetFieldValue("TOTAL"))
    End Sub

    <Fact>
    Public Sub Las_funciones_de_duracion_y_precio_de_cada_sistema_hacen_los_tres_pasos()
        ' Each combined function does all three steps. 10:00–13:00 is 3 hours, times 100 gives
        ' 300, plus 16% gives 348. Closing each form keeps them from piling up.
        For Each nombre In {"EventoDuracPrecio", "TecmEventoDuracPrecio", "DorrariaEventoDuracPrecio", "CamBanqEventoDuracPrecio", "VillBanqEventoDuracPrecio"}
            Dim forma = Evento(0, "HRAINICIO=2026-12-20 10:00", "HRAFINAL=2026-12-20 13:00", "PRECIOHORA=100", "PORCIVA=16")
            Assert.True(xBook.Funcion_Avanzada_(forma, Campo(forma, "HRAFINAL"), nombre), nombre)
            Assert.Equal("348", forma.objDocumentUI.GetFieldValue("TOTAL"))
            forma.Close()
        Next
    End Sub

    <Fact>
    Public Sub Una_renta_sin_duracion_falla()
        ' Removing the DURACION control from the header panel makes RentaSalon fail with its error
        ' message, because it reads that field.
        Dim forma = Evento(0, "PRECIOHORA=100")
        forma.pnlencabezado.Controls.Remove(Campo(forma, "DURACION"))
        Dim r = Ejecutar(Function() xBook.Funcion_Avanzada_(forma, Campo(forma, "PRECIOHORA"), "RentaSalon"))
        Assert.False(r.Item1)
        Assert.Contains("Error en funcion RentaSalon", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub actualizaeventoshijos_copia_el_evento_a_sus_hijos()
        ' The handler on event 1 writes its Descripcion and CVESALON into events 2 and 3.
        Dim forma = Evento(1)
        Assert.True(BookEventHandlers.ExecuteHandler(forma, "actualizaeventoshijos", "", ""))
        Dim hijos = SqlHelper.ExecuteDatatable("SELECT Descripcion, CVESALON, FHAEVENTO FROM BANQ_EventosENC WHERE EVENTOPADRE = 1 ORDER BY NUM_DOC", cadena)
        Assert.All(hijos.Rows.Cast(Of DataRow), Sub(h) Assert.Equal("Boda", h("Descripcion")))
        ' Rows(1) is event 3, by NUM_DOC. It takes salon S1 but keeps its own date, 2026-12-22.
        Assert.Equal("S1", hijos.Rows(1)("CVESALON"))
        Assert.Equal(New Date(2026, 12, 22), CDate(hijos.Rows(1)("FHAEVENTO")))
    End Sub

    <Fact>
    Public Sub Confirmar_o_cancelar_requiere_el_permiso_del_sistema_de_eventos()
        ' With the EVENTOS system known but no permission row, the handler refuses.
        SqlHelper.ExecuteNonQuery("INSERT INTO SISTEMAS VALUES (5,'EVENTOS')", cadena)
        Dim forma = Evento(2)
        Dim r = Manejar(forma, "puedeconfirmarocancelarevento")
        Assert.False(r.Item1)
        Assert.Contains("no tiene permiso", r.Item2.Single)
        ' After this PERMISOS row and setting the user's group to 1, the same handler passes.
        ' GroupId is global state that stays set after the test.
        SqlHelper.ExecuteNonQuery("INSERT INTO PERMISOS VALUES (5,NULL,NULL,1,0,1)", cadena)
        LORVAVEX.PROCNASA.GLOBAL.gUsuario.GroupId = 1
        Assert.True(Manejar(forma, "puedeconfirmarocancelarevento").Item1)
    End Sub

    <Fact>
    Public Sub Integrador_guardar_y_campos_segun_condicion()
        Dim forma = Evento(1)
        ' The parameter holds a condition "[FIELD] = value" and the bracketed fields to act on.
        ' Boda's ESTATUS is Cancelado, so Tarifa and Empresa are hidden.
        Manejar(forma, "integradorocultarcamposconcondicion", "[ESTATUS] = Cancelado [Tarifa] [Empresa]")
        Assert.False(Campo(forma, "Tarifa").Visible)
        ' The value and the bracketed field names may come in either order.
        Manejar(forma, "integradorocultarcamposconcondicion", "[ESTATUS] = [Descripcion] Cancelado")
        Assert.False(Campo(forma, "Descripcion").Visible)
        ' Tarifa becomes visible again, Empresa stays hidden from the first call, and Save is
        ' turned off.
        Manejar(forma, "eventosnetabrireventocancelado", "[ESTATUS] = Cancelado [Tarifa]")
        Assert.True(Campo(forma, "Tarifa").Visible)
        Assert.False(Campo(forma, "Empresa").Visible)
        Assert.False(forma.SaveBarButtonItem.Enabled)
        ' Event 2 is confirmed, so "= Cancelado" is false and Save stays enabled.
        forma = Evento(2, "lGrabarContrato=NO")
        Manejar(forma, "integradordeshabilitarguardar", "[ESTATUS] = Cancelado")
        Assert.True(forma.SaveBarButtonItem.Enabled)
        ' "<>" is accepted as an operator. The condition is true for event 2, so Tarifa is shown.
        Manejar(forma, "integradormostrarcamposconcondicion", "[ESTATUS] <> Cancelado [Tarifa]")
        Assert.True(Campo(forma, "Tarifa").Visible)
        ' This handler takes no condition and turns Save off.
        Manejar(forma, "deshabilitagrabarintegrador")
        Assert.False(forma.SaveBarButtonItem.Enabled)
        ' A condition with no value gets only the message about wrong parameters.
        Dim r = Manejar(forma, "integradordeshabilitarguardar", "[ESTATUS] =")
        Assert.Contains("No se recibieron los parámetros correctos", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub Cancelar_evento_pide_el_motivo_del_catalogo_o_por_escrito()
        Dim forma = Evento(1)
        ' With no catalog rows yet, the reason is typed in the dialog and stored in
        ' MotivoCancelacion.
        Dim r = Manejar(forma, "eventosnetcancelarevento", respuestas:={"Mi motivo"})
        Assert.True(r.Item1)
        Assert.Equal("Mi motivo", forma.objDocumentUI.GetFieldValue("MotivoCancelacion"))
        SqlHelper.ExecuteNonQuery("INSERT INTO BANQ_CatalogosENC VALUES (1,23,1,'CNL','Clima'),(2,23,2,'CNL','Cambio de fecha'),(3,23,3,'OTR','Otro')", cadena)
        ' With catalog rows present, "row:1" picks the second row of the list, 'Cambio de fecha'.
        r = Manejar(forma, "eventosnetcancelarevento", respuestas:={"row:1"})
        Assert.True(r.Item1)
        Assert.Equal("Cambio de fecha", forma.objDocumentUI.GetFieldValue("MotivoCancelacion"))
        ' Cancelling the dialog makes the handler return False.
        Assert.False(Manejar(forma, "eventosnetcancelarevento", respuestas:={"Cancel"}).Item1)
        ' An end of 08:00 before the 09:00 start on the same date is refused before any reason is
        ' asked for.
        forma.objDocumentUI.WriteinHeaderField("HRAFINAL", "2026-12-20 08:00")
        r = Manejar(forma, "eventosnetcancelarevento")
        Assert.False(r.Item1)
        Assert.Contains("no puede ser menor o igual", r.Item2.Single)
        ' A blank FHAFIN also makes the handler fail.
        forma.objDocumentUI.WriteinHeaderField("FHAFIN", "")
        Assert.False(Manejar(forma, "eventosnetcancelarevento").Item1)
    End Sub

    <Fact>
    Public Sub Campos_por_omision_desde_la_cita_del_calendario()
        Dim forma = Evento(0)
        ' The calendar appointment crosses midnight. Its Start becomes HRAINICIO, and its End
        ' becomes FHAFIN on the next day.
        forma.CustomObject = New Appointment With {.Start = New Date(2026, 12, 24, 19, 0, 0), .End = New Date(2026, 12, 25, 1, 0, 0)}
        Manejar(forma, "eventosnetllenarcamposdefault")
        Assert.Equal(New Date(2026, 12, 24, 19, 0, 0), forma.objDocumentUI.GetFieldValue("HRAINICIO"))
        Assert.Equal(New Date(2026, 12, 25, 1, 0, 0), forma.objDocumentUI.GetFieldValue("FHAFIN"))
    End Sub

    <Fact>
    Public Sub Notificar_cancelacion_envia_el_correo()
        ' The SMTP sink writes each received mail into carpeta. The configuration points SmtpPort
        ' at the sink.
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString)
        Dim sink As New SmtpSink.Servidor(0, carpeta)
        sink.Iniciar()
        SqlHelper.ExecuteNonQuery($"UPDATE dbconfig99 SET SmtpPort = {sink.Puerto}, SmtpLogin = 'eventos@salones.example';" &
                                  "INSERT INTO BANQ_GralConfigENC VALUES (1,22,1,1,'gerente@salones.example','mal correo');" &
                                  "INSERT INTO eClientENC VALUES (1,25,1,'E1','Empresa Uno');INSERT INTO BANQ_EventoEquipoENC VALUES (1,29,1,1,1500);" &
                                  "INSERT INTO BANQ_ContactosENC (CVE_ENC,CVE_BLOQ,NUM_DOC,IdEvento,Nombre) VALUES (1,26,1,1,NULL)", cadena)
        ' One mail is expected. It goes to the manager address from BANQ_GralConfigENC and to the
        ' copy address typed in the only dialog.
        Dim forma = Evento(1)
        Dim r = Manejar(forma, "eventosnetnotificarcancelacion", respuestas:={"copia@salones.example"})
        Assert.Contains("Notificar cancelación (Copias a correos)", r.Item2.Single)
        Dim correo = IO.File.ReadAllText(IO.Directory.GetFiles(carpeta).Single)
        Assert.Contains("RCPT TO:<gerente@salones.example>", correo)
        Assert.Contains("RCPT TO:<copia@salones.example>", correo)
    End Sub

End Class
