' Sends an HTML email announcing that an event has been cancelled, and fills default date and time
' fields on the event form from the calendar appointment it was opened with.
' EventosNetNotificarCancelacion checks that the late-bound form is the xEBC850010 form showing an
' ESTATUS of "Cancelado", then passes the form's ClientId as the event number to
' EventosNETEnviarCorreoCancelacion. That method reads the notification switch and recipient lists
' from the general configuration table, lets the user correct bad addresses through input boxes,
' gathers event, executive, client, contact and total data with a series of queries, and sends one
' message. Each public method catches its own exceptions and shows them in a message box instead
' of rethrowing.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL

Partial Public Class BookEventHandlers

    ''' <summary>
    ''' The form arrives as Object, so every member access on it is late-bound and resolved at run
    ''' time; a missing member raises an exception that the Catch below reports.
    ''' </summary>
    Public Shared Sub EventosNetNotificarCancelacion(ByVal eBookForm As Object)

        Try
            'Validar que la forma sea la adecuada
            Dim IsValidForm As Boolean = False
            ' AndAlso short-circuits, so the type name is read only for a non-null form and
            ' GetFieldValue only runs once objDocumentUI exists. The status must equal "Cancelado"
            ' exactly after trimming, so a differently cased value does not trigger the email.
            If ((eBookForm IsNot Nothing) AndAlso (eBookForm.GetType().Name = "xEBC850010") AndAlso (eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing) AndAlso (eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("ESTATUS").ToString().Trim() = "Cancelado")) Then
                IsValidForm = True
            End If

            If (IsValidForm) Then

                ' ClientId is converted to the Integer parameter and used as the event's NUM_DOC
                ' in the queries that follow.
                EventosNETEnviarCorreoCancelacion(eBookForm.ClientId)

            End If

        Catch ex As Exception
            ' Errors are shown as an information box prefixed with the method name and are not
            ' rethrown, so the caller continues normally.
            MessageBox.Show(String.Format("EventosNetNotificarcancelacion: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Enviar notificación de correo electronico de la cancelación de evento
    ''' </summary>
    ''' <param name="IdEvento">Id del evento</param>
    Public Shared Sub EventosNETEnviarCorreoCancelacion(ByVal IdEvento As Integer)

        Try
            ' Used only to resolve the table name that each query puts in its FROM clause.
            Dim objbusiness As New CLS_MAESTRA()

            ' Every query here uses this connection except the SMTP settings query, which uses
            ' EstuderConnectionString.
            Dim connString As String = EVRERA.GLOBAL.CONFIG.SystemConnectionString
            Dim strTableName As String = String.Empty
            Dim strSQL As String = String.Empty
            ' Reused for each lookup; each assignment replaces the previous result, so a row must
            ' be read before the next query runs.
            Dim Tabla As Data.DataTable

            Dim CorreoCancelacionPara As String = String.Empty
            Dim CorreoCancelacionCC As String = String.Empty
            ' Stays False when the configuration row is missing or its flag is blank, which makes
            ' the method return without sending.
            Dim NotificarCancelacion As Boolean = False

            strTableName = objbusiness.GetHeaderTableName("BANQ_GralConfig")
            ' Takes the first configuration row with a positive NUM_DOC; the NUM_DOC>0 filter is
            ' repeated in every query in this method.
            Tabla = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select top 1 NotificarCancelacion, CorreoCancelacionPara, CorreoCancelacionCC from {0} where NUM_DOC>0", strTableName), connString)
            If ((Tabla IsNot Nothing) AndAlso (Tabla.Rows.Count > 0)) Then
                CorreoCancelacionPara = Tabla.Rows(0)("CorreoCancelacionPara").ToString().Trim()
                CorreoCancelacionCC = Tabla.Rows(0)("CorreoCancelacionCC").ToString().Trim()
                If (Not String.IsNullOrEmpty(Tabla.Rows(0)("NotificarCancelacion").ToString().Trim())) Then
                    ' The text is converted implicitly to Boolean, so values such as "True" or "1"
                    ' enable notification and "False" or "0" disable it; any other text raises an
                    ' exception caught below.
                    NotificarCancelacion = Tabla.Rows(0)("NotificarCancelacion").ToString().Trim()
                End If
            End If

            If (Not NotificarCancelacion) Then
                Return
            End If

            ' Obtener la configuracion de email
            Dim TablaConfig As Data.DataTable = EVRERA.DataAccess.SqlHelper.ExecuteDatatable("select top 1 * from dbconfig99;", EVRERA.GLOBAL.CONFIG.EstuderConnectionString)

            If (TablaConfig IsNot Nothing) AndAlso (TablaConfig.Rows.Count > 0) Then

                ' Kept until the send call, which reads the server, port, login, password and SSL
                ' values from it.
                Dim ConfigRow As DataRow = TablaConfig.Rows(0)

                ' Inicializar variables que se utilizaran
                Dim CveEjecutivo As String = String.Empty
                ' Each field starts empty, so a lookup that finds no row leaves a blank value in
                ' the email body rather than failing.
                Dim NombreEjecutivo As String = String.Empty
                Dim NombreContacto As String = String.Empty
                Dim NombreEmpresa As String = String.Empty
                Dim NombreComercial As String = String.Empty
                Dim TelefonoFijo As String = String.Empty
                Dim TelefonoMovil As String = String.Empty
                Dim strFHAEVENTO As String = String.Empty
                Dim strFechaCancelacion As String = String.Empty
                Dim strMotivoCancelacion As String = String.Empty
                Dim strViaCancelacion As String = String.Empty
                Dim strFormaEnterarse As String = String.Empty
                Dim strTotal As String = String.Empty

                ' emails_validos stays True while every address is valid. False means the list
                ' must be corrected.
                Dim emails_validos As Boolean = True
                Dim listEmails_agregrar As New List(Of String)
                For Each email_ As String In CorreoCancelacionPara.Split(";")
                    If (Not String.IsNullOrEmpty(email_.Trim())) Then
                        listEmails_agregrar.Add(email_.Trim())
                    End If
                Next
                ' An empty To list counts as invalid, because the message needs at least one
                ' recipient.
                If (listEmails_agregrar.Count <= 0) Then
                    emails_validos = False
                End If
                For Each email_ As String In listEmails_agregrar
                    If (String.IsNullOrEmpty(email_.Trim())) Then
                        emails_validos = False
                    Else
                        If (Not EVRERA.BusinessLayer.CLS_Email.IsValidEmailAddress(email_.Trim())) Then
                            emails_validos = False
                        End If
                    End If
                Next

                If (Not emails_validos) Then
                    ' The user gets one chance to edit the stored list. InputBox returns an empty
                    ' string on Cancel, which parses to an empty list and so aborts the
                    ' notification.
                    CorreoCancelacionPara = InputBox("No se encuentran configurados los correos de los destinatarios o algunos no son válidos, verifique que sea correcto:", "Notificar cancelación", CorreoCancelacionPara)
                    listEmails_agregrar.Clear()
                    emails_validos = True
                    For Each email_ As String In CorreoCancelacionPara.Split(";")
                        If (Not String.IsNullOrEmpty(email_.Trim())) Then
                            listEmails_agregrar.Add(email_.Trim())
                        End If
                    Next
                    If (listEmails_agregrar.Count <= 0) Then
                        emails_validos = False
                    End If
                    For Each email_ As String In listEmails_agregrar
                        If (String.IsNullOrEmpty(email_.Trim())) Then
                            emails_validos = False
                        Else
                            If (Not EVRERA.BusinessLayer.CLS_Email.IsValidEmailAddress(email_.Trim())) Then
                                emails_validos = False
                            End If
                        End If
                    Next
                    ' After the second check fails, the method stops with a message instead of
                    ' sending to an incomplete list.
                    If (Not emails_validos) Then
                        MessageBox.Show("No se ha notificado la cancelación del evento.")
                        Return
                    End If
                End If

                ' Unlike the To list, an empty CC list is accepted; only malformed addresses
                ' trigger the prompt.
                Dim emailsCopia_validos As Boolean = True
                Dim listEmailsCopia As New List(Of String)
                For Each email_ As String In CorreoCancelacionCC.Split(";")
                    If (Not String.IsNullOrEmpty(email_.Trim())) Then
                        listEmailsCopia.Add(email_.Trim())
                    End If
                Next
                For Each email_ As String In listEmailsCopia
                    If (String.IsNullOrEmpty(email_.Trim())) Then
                        emailsCopia_validos = False
                    Else
                        If (Not EVRERA.BusinessLayer.CLS_Email.IsValidEmailAddress(email_.Trim())) Then
                            emailsCopia_validos = False
                        End If
                    End If
                Next

                If (Not emailsCopia_validos) Then
                    ' The edited text is parsed immediately into listEmailsCopia below. The To
                    ' recipients were already captured in listEmails_agregrar, so that list is not
                    ' rebuilt from this text.
                    CorreoCancelacionPara = InputBox("No se podrá enviar una copia del correo a algunos destinatarios, verifique que sea correcto:", "Notificar cancelación (Copias a correos)", CorreoCancelacionCC)
                    listEmailsCopia.Clear()
                    emailsCopia_validos = True
                    For Each email_ As String In CorreoCancelacionPara.Split(";")
                        If (Not String.IsNullOrEmpty(email_.Trim())) Then
                            listEmailsCopia.Add(email_.Trim())
                        End If
                    Next
                    For Each email_ As String In listEmailsCopia
                        If (String.IsNullOrEmpty(email_.Trim())) Then
                            emailsCopia_validos = False
                        Else
                            If (Not EVRERA.BusinessLayer.CLS_Email.IsValidEmailAddress(email_.Trim())) Then
                                emailsCopia_validos = False
                            End If
                        End If
                    Next
                    ' Invalid CC addresses that remain after the prompt are dropped instead of
                    ' cancelling the send, so the message still goes out with the valid copies.
                    If (Not emailsCopia_validos) Then
                        ' Removals are collected first and applied afterwards, because removing
                        ' items from listEmailsCopia while For Each enumerates it would throw an
                        ' InvalidOperationException.
                        Dim listEmails_eliminar As New List(Of String)
                        For Each email_ As String In listEmailsCopia
                            If (Not String.IsNullOrEmpty(email_.Trim())) AndAlso (Not EVRERA.BusinessLayer.CLS_Email.IsValidEmailAddress(email_.Trim())) Then
                                listEmails_eliminar.Add(email_)
                            End If
                        Next
                        For Each email_ As String In listEmails_eliminar
                            listEmailsCopia.Remove(email_)
                        Next
                        listEmails_eliminar.Clear()
                    End If
                End If

                ' Obtener la informacion del evento
                strTableName = objbusiness.GetHeaderTableName("BANQ_EVENTOS")
                ' IdEvento is an Integer, so it expands to digits only inside the SQL text. No TOP
                ' is used, but only the first row is read.
                Tabla = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select FHAEVENTO,MotivoCancelacion,ViaCancelacion,FechaCancelacion,FormaEnterarse,Ejecutivo,Empresa from {0} where NUM_DOC>0 and NUM_DOC = {1}", strTableName, IdEvento), connString)
                If ((Tabla IsNot Nothing) AndAlso (Tabla.Rows.Count > 0)) Then
                    If (Not String.IsNullOrEmpty(Tabla.Rows(0)("FHAEVENTO").ToString().Trim())) Then
                        ' CDate parses the text with the current culture, and the "f" format
                        ' renders it as a long date with a short time in that same culture.
                        strFHAEVENTO = Format(CDate(Tabla.Rows(0)("FHAEVENTO").ToString().Trim()), "f")
                    End If
                    If (Not String.IsNullOrEmpty(Tabla.Rows(0)("FechaCancelacion").ToString().Trim())) Then
                        strFechaCancelacion = Format(CDate(Tabla.Rows(0)("FechaCancelacion").ToString().Trim()), "f")
                    End If
                    strMotivoCancelacion = Tabla.Rows(0)("MotivoCancelacion").ToString().Trim()
                    strViaCancelacion = Tabla.Rows(0)("ViaCancelacion").ToString().Trim()
                    strFormaEnterarse = Tabla.Rows(0)("FormaEnterarse").ToString().Trim()

                    ' The executive key and the company reference read here drive the next two
                    ' lookups; if the event row is missing, both lookups search for an empty key.
                    CveEjecutivo = Tabla.Rows(0)("Ejecutivo").ToString().Trim()
                    NombreEmpresa = Tabla.Rows(0)("Empresa").ToString().Trim()

                End If

                ' Obtener la informacion del ejecutivo
                strTableName = objbusiness.GetHeaderTableName("BANQ_Ejecutivos")
                ' Single quotes are doubled so a key containing an apostrophe stays inside the
                ' T-SQL string literal.
                Tabla = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select top 1 Nombre from {0} where NUM_DOC>0 and Clave = '{1}'", strTableName, CveEjecutivo.Replace("'", "''")), connString)
                If ((Tabla IsNot Nothing) AndAlso (Tabla.Rows.Count > 0)) Then
                    NombreEjecutivo = Tabla.Rows(0)("Nombre").ToString().Trim()
                End If

                ' Obtener la informacion del cliente
                strTableName = objbusiness.GetHeaderTableName("eClient")
                ' The event's Empresa value is matched against RefCliente to obtain the commercial
                ' name used in both the subject and the body.
                Tabla = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select NombreComercial from {0} where NUM_DOC>0 and RefCliente = '{1}'", strTableName, NombreEmpresa.Replace("'", "''")), connString)
                If ((Tabla IsNot Nothing) AndAlso (Tabla.Rows.Count > 0)) Then
                    NombreComercial = Tabla.Rows(0)("NombreComercial").ToString().Trim()
                End If

                ' For example, NombreComercial "Grupo Sol" gives the subject "CANCELACIÓN GRUPO
                ' SOL". With no client found, the subject is just "CANCELACIÓN ".
                Dim CorreoAsunto As String = String.Format("CANCELACIÓN {0}", NombreComercial.ToUpper())

                ' Obtener la informacion del contacto principal
                strTableName = objbusiness.GetHeaderTableName("BANQ_Contactos")
                ' The T-SQL batch prefers a contact marked Principal = 1, falls back to any
                ' contact of the event, and otherwise returns one row of empty strings. This means
                ' a row comes back even when the event has no contacts.
                Tabla = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(("" +
                                                   String.Format("if exists(select NUM_DOC from <HEADERTABLE> where NUM_DOC>0 and IdEvento = <IDEVENTO>) begin {0}", vbCrLf) +
                                                   String.Format("if exists(select NUM_DOC from <HEADERTABLE> where NUM_DOC>0 and IdEvento = <IDEVENTO> and Principal = 1) begin {0}", vbCrLf) +
                                                   String.Format("select top 1 Nombre, TelefonoFijo, TelefonoMovil from <HEADERTABLE> where NUM_DOC>0 and IdEvento = <IDEVENTO> and Principal = 1 {0}", vbCrLf) +
                                                   String.Format("end else begin {0}", vbCrLf) +
                                                   String.Format("select top 1 Nombre, TelefonoFijo, TelefonoMovil from <HEADERTABLE> where NUM_DOC>0 and IdEvento = <IDEVENTO> {0}", vbCrLf) +
                                                   String.Format("end {0}", vbCrLf) +
                                                   String.Format("end else begin {0}", vbCrLf) +
                                                   String.Format("select top 1 '' as Nombre,'' as TelefonoFijo,'' as TelefonoMovil {0}", vbCrLf) +
                                                   String.Format("end {0}", vbCrLf) +
                                                   "").Replace("<HEADERTABLE>", strTableName).Replace("<IDEVENTO>", IdEvento), connString)
                If ((Tabla IsNot Nothing) AndAlso (Tabla.Rows.Count > 0)) Then
                    NombreContacto = Tabla.Rows(0)("Nombre").ToString().Trim()
                    TelefonoFijo = Tabla.Rows(0)("TelefonoFijo").ToString().Trim()
                    TelefonoMovil = Tabla.Rows(0)("TelefonoMovil").ToString().Trim()
                End If

                ' Calcular el total
                Tabla = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(("" +
                                                   String.Format("select {0}", vbCrLf) +
                                                   String.Format("isnull((select top 1 isnull(Tarifa,0) from <EVENTOS> where NUM_DOC>0 and NUM_DOC = <IDEVENTO>),0) + {0}", vbCrLf) +
                                                   String.Format("isnull((select top 1 isnull(sum(Total),0) from <EVENTOBANQUETE> where NUM_DOC>0 and IdEvento = <IDEVENTO>),0) + {0}", vbCrLf) +
                                                   String.Format("isnull((select top 1 isnull(sum(Total),0) from <EVENTOPLATILLO> where NUM_DOC>0 and IdEvento = <IDEVENTO>),0) + {0}", vbCrLf) +
                                                   String.Format("isnull((select top 1 isnull(sum(Total),0) from <EVENTOEQUIPO> where NUM_DOC>0 and IdEvento = <IDEVENTO>),0) + {0}", vbCrLf) +
                                                   String.Format("isnull((select top 1 isnull(NumeroAutos,0) * isnull(Precio,0) from <ESTACIONAMIENTO> where NUM_DOC>0 and IdEvento = <IDEVENTO>),0) {0}", vbCrLf) +
                                                   "as Total" +
                                                   "").Replace("<EVENTOS>", objbusiness.GetHeaderTableName("BANQ_EVENTOS")).Replace("<EVENTOBANQUETE>", objbusiness.GetHeaderTableName("BANQ_EventoBanquete")).Replace("<EVENTOPLATILLO>", objbusiness.GetHeaderTableName("BANQ_EventoPlatillo")).Replace("<EVENTOEQUIPO>", objbusiness.GetHeaderTableName("BANQ_EventoEquipo")).Replace("<ESTACIONAMIENTO>", objbusiness.GetHeaderTableName("BANQ_Estacionamiento")).Replace("<IDEVENTO>", IdEvento), connString)
                ' The SELECT has no FROM on its outer level, so it returns exactly one row
                ' whenever the query succeeds.
                If ((Tabla IsNot Nothing) AndAlso (Tabla.Rows.Count > 0)) Then
                    strTotal = Tabla.Rows(0)("Total").ToString().Trim()
                End If

                ' Generar estructura HTML de respuesta
                Dim CorreoCuerpo As String = String.Empty
                ' Each field becomes one paragraph with the bold label followed by the uppercased
                ' value, and each paragraph ends with a CRLF.
                Dim HtmlElements As String = "<p><strong>{0}</strong>{1}</p>" & vbCrLf
                CorreoCuerpo = CorreoCuerpo & String.Format(HtmlElements, "EJECUTIVO(A).- ", NombreEjecutivo.ToUpper())
                CorreoCuerpo = CorreoCuerpo & String.Format(HtmlElements, "CONTACTO.- ", NombreContacto.ToUpper())
                CorreoCuerpo = CorreoCuerpo & String.Format(HtmlElements, "EMPRESA.- ", NombreComercial.ToUpper())
                CorreoCuerpo = CorreoCuerpo & String.Format(HtmlElements, "TELÉFONO FIJO.- ", TelefonoFijo.ToUpper())
                CorreoCuerpo = CorreoCuerpo & String.Format(HtmlElements, "TELÉFONO MÓVIL.- ", TelefonoMovil.ToUpper())
                CorreoCuerpo = CorreoCuerpo & String.Format(HtmlElements, "FECHA DEL EVENTO.- ", strFHAEVENTO.ToUpper())
                CorreoCuerpo = CorreoCuerpo & String.Format(HtmlElements, "MOTIVO DE LA CANCELACIÓN.- ", strMotivoCancelacion.ToUpper())
                CorreoCuerpo = CorreoCuerpo & String.Format(HtmlElements, "FECHA DE LA CANCELACIÓN.- ", strFechaCancelacion.ToUpper())
                ' CDbl converts the summed total, and "c2" shows it in the current culture's
                ' currency format with two decimals.
                CorreoCuerpo = CorreoCuerpo & String.Format(HtmlElements, "INGRESOS Y CONSUMOS.- ", CDbl(strTotal).ToString("c2"))

                ' Enviar mensaje de email
                EVRERA.BusinessLayer.CLS_Email.SendEmailMessage(ConfigRow.Item("SmtpServer"),
                                      ConfigRow.Item("SmtpPort"),
                                      ConfigRow.Item("SmtpLogin"),
                                      ConfigRow.Item("SmtpPass"),
                                      ConfigRow.Item("SmtpLogin"),
                                      "Minetra Clientes",
                                      listEmails_agregrar.ToArray(),
                                      CorreoAsunto,
                                      CorreoCuerpo,
                                      True,
                                      True,
                                      Nothing,
                                      ConfigRow.Item("SmtpSSL"),
                                      listEmailsCopia.ToArray())
            End If

        Catch ex As Exception
            ' Any failure in the queries, date parsing, total conversion or sending ends here, so
            ' the user sees the error text and no email is sent.
            MessageBox.Show(String.Format("EventosNETEnviarCorreoCancelacion: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the appointment's start and end into the form header when the form is opened from a
    ''' calendar appointment.
    ''' </summary>
    Public Shared Sub EventosNetLlenarCamposDefault(ByVal eBookForm As Object)

        Try
            'Validar que la forma sea la adecuada
            If ((eBookForm IsNot Nothing) AndAlso (eBookForm.GetType().Name = "xEBC850010") AndAlso (eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing)) Then

                ' Types are matched by name only, so any object whose type name is "Appointment"
                ' or "AppointmentInstance" qualifies, whatever its namespace.
                Dim validAppointment As String() = New String() {"Appointment", "AppointmentInstance"}
                If (eBookForm.CustomObject IsNot Nothing) AndAlso (validAppointment.Contains(eBookForm.CustomObject.GetType().Name)) Then

                    Dim CustomObject As Object = eBookForm.CustomObject

                    ' Start goes into both FHAEVENTO and HRAINICIO, and End goes into both FHAFIN
                    ' and HRAFINAL. The same DateTime fills the date field and the hour field.
                    eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("FHAEVENTO", CustomObject.Start)
                    eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("FHAFIN", CustomObject.End)

                    eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("HRAINICIO", CustomObject.Start)
                    eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("HRAFINAL", CustomObject.End)

                End If
            End If

        Catch ex As Exception
            ' As in the other handlers, the error is shown with the method name and not rethrown,
            ' so the form keeps whatever fields were already written.
            MessageBox.Show(String.Format("EventosNetLlenarCamposDefault: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

End Class
