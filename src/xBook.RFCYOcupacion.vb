' Validation helpers for capture forms, each returning True to let the entry go on and False to
' stop it, after showing its own message box. Forms and controls arrive as Object and are used
' late-bound, so members such as txtnumdoc, Editor or nombre_campo are resolved at run time. Where
' a table is found through dbmaestra joined with dbconf_bloq, the TAB_ENC of the first matching
' row is used. The banquet check first reads a configuration row that names the event fields and
' the events block, then matches those names against the header controls.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.DataTransferObjects
Imports LORVAVEX.PROCNASA.Procedimientos.Modules

Partial Public Class xBook

    ''' <summary>
    ''' Checks whether the RFC already belongs to another record in the eSupplier header table. It
    ''' returns True when no saved document has that RFC, when the saved document is the one open in
    ''' the form, or when the user chooses to continue. Otherwise it returns False, and it also
    ''' returns False on any error.
    ''' </summary>
    Private Shared Function CapturaConMismoRFC(ByVal ClientForm As Object, ByVal RFC As String) As Boolean
        Dim bResultado As Boolean
        Dim iNumDocForma As Integer
        Dim iConteo As Integer
        Dim bContinuar As Boolean = True
        Dim sTabla As String = ""
        Dim dtTabla As New DataTable
        Try
            ' If no active eSupplier block is found, sTabla stays empty and the count query below
            ' cannot run, so the catch handles it and False is returned.
            dtTabla = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eSupplier' and bloq.estatus = 'A' and bloq.fol_init > 0;", CONFIG.SystemConnectionString)
            If dtTabla IsNot Nothing AndAlso dtTabla.Rows.Count > 0 AndAlso dtTabla.Rows(0)("TAB_ENC").ToString.Trim <> String.Empty Then
                sTabla = dtTabla.Rows(0)("TAB_ENC").ToString.Trim
            End If
            MsgBox("pASO")
            ' Only saved documents (NUM_DOC>0) with a non-blank RFC count, and quotes in the RFC
            ' are doubled before it goes into the literal.
            iConteo = CInt(SqlHelper.ExecuteScalar(String.Format("select count (*) from {0} where NUM_DOC>0 and RFC='{1}' and RFC<>'';", sTabla, Replace(RFC, "'", "''")), CONFIG.SystemConnectionString))
            If iConteo = 0 Then
                bContinuar = True
            Else
                ' ExecuteScalar yields the first column of the first row, so when several
                ' documents share the RFC only one of their numbers is compared with the form.
                iConteo = CInt(SqlHelper.ExecuteScalar(String.Format("select num_doc from {0} where NUM_DOC>0 and RFC='{1}' and RFC<>'';", sTabla, Replace(RFC, "'", "''")), CONFIG.SystemConnectionString))
                ' A blank document number leaves iNumDocForma at 0, which can never match because
                ' the query requires NUM_DOC>0. For example, an RFC saved on document 15 passes
                ' when the form shows 15 but prompts when the form is new. A non-numeric number
                ' makes Convert.ToInt32 throw, which ends in False.
                If ClientForm.txtnumdoc.text.trim <> String.Empty Then
                    iNumDocForma = Convert.ToInt32(ClientForm.txtnumdoc.text.trim)
                End If
                If iNumDocForma = iConteo Then
                    bContinuar = True
                Else
                    bContinuar = False
                End If
            End If
            If Not bContinuar Then
                ' Yes lets the duplicate through; any other answer stops it.
                If MsgBox(String.Format("Ya existe un Proveedor Registrado con el RFC {0}. ¿Desea continuar?", RFC), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Return True
                End If
                Return False
            End If
            bResultado = True
        Catch ex As Exception
            ' bResultado is still False here, so an error blocks the entry.
            MsgBox(String.Format("CapturaConMismoRFC. Error : {0} ", ex.Message))
        End Try
        Return bResultado
    End Function

    Private Shared Function PersonaFisica_RFCGuion(ByVal sender As Object) As Boolean
        Dim bResultado As Boolean
        Try
            ' An empty editor passes; only non-empty text must satisfy the hyphenated pattern
            ' checked by CLS_RegEx.
            If sender.Editor.text.trim <> String.Empty AndAlso Not CLS_RegEx.IsRFCValidPersonaFisica_Guion(CStr(sender.Editor.text.trim)) Then
                MsgBox("Debe escribir un RFC válido. Ejemplo: AAA-010101-AA1")
                Return False
            End If
            bResultado = True
        Catch ex As Exception
            ' bResultado stays False, so an exception is treated as a failed check.
            MessageBox.Show("Error en la función PersonaFisica_RFC: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
        Return bResultado
    End Function

    Private Shared Function General_RFC(ByVal sender As Object) As Boolean
        Dim bResultado As Boolean
        Try
            ' Same flow as PersonaFisica_RFCGuion, with the general RFC pattern and no hyphens.
            If sender.Editor.text.trim <> String.Empty AndAlso Not CLS_RegEx.IsRFCValid(CStr(sender.Editor.text.trim)) Then
                MsgBox("Debe escribir un RFC válido. Ejemplo: AAA 010101AA1")
                Return False
            End If
            bResultado = True
        Catch ex As Exception
            MessageBox.Show("Error en la función General_RFC: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
        Return bResultado
    End Function

    ''' <summary>
    ''' Rejects a banquet whose hall, date and time range overlap an already saved event, and clears
    ''' the hall field so the user has to choose again. Every path other than a found clash returns
    ''' True, including missing configuration and errors.
    ''' </summary>
    Private Shared Function Banquetes_Ocupacion(ByVal Book As Object, ByVal sender As Object) As Boolean
        Dim bResultado As Boolean
        Dim sSalon As String = ""
        Dim sFecha As String = ""
        Dim sHoraInicial As String = ""
        Dim sHoraFinal As String = ""
        Try
            ' Without gConfig or a connection string the check is skipped after a warning, and the
            ' entry is still allowed.
            If Mod_Global.gConfig IsNot Nothing AndAlso CONFIG.SystemConnectionString <> String.Empty Then
                Dim dtConfig As DataTable = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'BANQ_CONFIGGRAL' and bloq.estatus = 'A' and bloq.fol_init > 0 and bloq.interno = 1;", CONFIG.SystemConnectionString)
                If dtConfig IsNot Nothing AndAlso dtConfig.Rows.Count > 0 AndAlso dtConfig.Rows(0)("TAB_ENC").ToString.Trim <> String.Empty Then
                    ' The first row with num_doc > 0 holds the names of the date, hall, start and
                    ' end fields and the block key of the events book.
                    Dim dtConfigGral As DataTable = SqlHelper.ExecuteDatatable("select * from " & dtConfig.Rows(0)("TAB_ENC").ToString.Trim & " where num_doc > 0;", CONFIG.SystemConnectionString)
                    If dtConfigGral IsNot Nothing AndAlso dtConfigGral.Rows.Count > 0 Then
                        Dim rowConfig As DataRow = dtConfigGral.Rows(0)
                        If Book IsNot Nothing Then
                            Dim dtEventos As DataTable
                            Dim dtOcupacion As DataTable

                            For Each ctl As Object In Book.pnlencabezado.controls
                                ' Only controls whose Tag is a String, and is one of the four
                                ' field kinds, carry a nombre_campo to compare; other controls are
                                ' skipped.
                                If CType(ctl, Control).Tag IsNot Nothing AndAlso GetType(String).Equals(CType(ctl, Control).Tag.GetType) Then
                                    If CType(ctl, Control).Tag = "TEXTO" OrElse CType(ctl, Control).Tag = "FECHA" OrElse CType(ctl, Control).Tag = "CLAVE" OrElse CType(ctl, Control).Tag = "NUMERO" Then
                                        Dim oNombreCampo As Object = ctl.nombre_campo.trim.toupper
                                        Dim dFecha As Date
                                        ' Names are compared trimmed and upper-cased on both
                                        ' sides, so case differences in the configuration do not
                                        ' matter.
                                        If oNombreCampo = rowConfig("FHAEVENTFIELD").ToString.Trim.ToUpper Then
                                            Try
                                                ' Each read has its own Try, so a control without
                                                ' the expected DateTimePicker or Editor leaves that
                                                ' value empty instead of aborting the loop.
                                                dFecha = CType(ctl.DateTimePicker, DateTimePicker).Value
                                                sFecha = dFecha.ToString("MM/dd/yyyy")
                                            Catch ex As Exception
                                            End Try
                                        ElseIf oNombreCampo = rowConfig("cvesalonfield02").ToString.Trim.ToUpper Then
                                            Try
                                                sSalon = CStr(ctl.Editor.Text.Trim)
                                            Catch ex As Exception
                                            End Try
                                        ElseIf oNombreCampo = rowConfig("hrainicialfield").ToString.Trim.ToUpper Then
                                            Try
                                                ' One second is added to the start so that an event
                                                ' ending exactly when the new one starts is not a
                                                ' clash. With an existing 10:00–12:00 event and a
                                                ' new start of 12:00, the start becomes 12:00:01,
                                                ' which sorts after the existing end text
                                                ' 12:00:00:000 that style 114 produces.
                                                dFecha = DateAdd(DateInterval.Second, 1, CType(ctl.datetimepicker, DateTimePicker).Value)
                                                sHoraInicial = dFecha.ToString("HH:mm:ss")
                                            Catch ex As Exception
                                            End Try
                                        ElseIf oNombreCampo = rowConfig("hrafinalfield").ToString.Trim.ToUpper Then
                                            Try
                                                dFecha = CType(ctl.datetimepicker, DateTimePicker).Value
                                                sHoraFinal = dFecha.ToString("HH:mm:ss")
                                            Catch ex As Exception
                                            End Try
                                        End If
                                    End If
                                End If
                            Next

                            ' The overlap query runs only when all four values were found; if any
                            ' is missing, the function returns True without checking.
                            If sFecha.Trim <> String.Empty AndAlso sSalon.Trim <> String.Empty AndAlso sHoraInicial.Trim <> String.Empty AndAlso sHoraFinal.Trim <> String.Empty Then
                                ' BOOKEVENTOS is a block key, concatenated as a number rather than
                                ' matched by description.
                                dtEventos = SqlHelper.ExecuteDatatable(CStr("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.cve_bloq = " & rowConfig("BOOKEVENTOS") & " and bloq.estatus = 'A' and bloq.fol_init > 0;"), CONFIG.SystemConnectionString)
                                If dtEventos IsNot Nothing AndAlso dtEventos.Rows.Count > 0 AndAlso dtEventos.Rows(0)("TAB_ENC").ToString.Trim <> String.Empty Then
                                    ' An existing event clashes when its start or its end lies
                                    ' within the new time range, or when it holds the new start. FLOOR over the float cast
                                    ' keeps only the date part of the event field, so it can
                                    ' be compared with the MM/dd/yyyy literal. When the form
                                    ' already has a positive document number, that record is
                                    ' excluded so that it is not reported against itself. The
                                    ' hall goes in as a parameter.
                                    dtOcupacion = SqlHelper.ExecuteDatatable(CStr("select * from " & dtEventos.Rows(0)("TAB_ENC").ToString.Trim & " where num_doc > 0 and " & rowConfig("CVESALONFIELD02").ToString.Trim & " = @salon and CAST(FLOOR(CAST(" & rowConfig("FHAEVENTFIELD").ToString.Trim & " AS float)) AS datetime) = '" & sFecha & "' and (CONVERT(varchar(30), " & rowConfig("HRAINICIALFIELD").ToString.Trim & ", 114) between '" & sHoraInicial & "' and '" & sHoraFinal & "' OR CONVERT(varchar(30), " & rowConfig("HRAFINALFIELD").ToString.Trim & ", 114) between '" & sHoraInicial & "' and '" & sHoraFinal & "' OR '" & sHoraInicial & "' between CONVERT(varchar(30), " & rowConfig("HRAINICIALFIELD").ToString.Trim & ", 114) and CONVERT(varchar(30), " & rowConfig("HRAFINALFIELD").ToString.Trim & ", 114))" & IIf(Book.txtnumdoc.text.trim <> String.Empty AndAlso IsNumeric(Book.txtnumdoc.text.trim) AndAlso CInt(Book.txtnumdoc.text.trim) > 0, " and num_doc <> " & Book.txtnumdoc.text.trim, "") & ";"), CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@salon", sSalon))
                                    If dtOcupacion IsNot Nothing AndAlso dtOcupacion.Rows.Count > 0 Then
                                        MessageBox.Show("Existe un evento programado para esas fechas, favor de revisar los datos capturados.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                        ' Only TEXTO controls bound to the hall field are cleared;
                                        ' date and time values are kept.
                                        For Each ctl As Object In Book.pnlencabezado.controls
                                            If CType(ctl, Control).Tag IsNot Nothing AndAlso GetType(String).Equals(CType(ctl, Control).Tag.GetType) AndAlso CType(ctl, Control).Tag = "TEXTO" AndAlso ctl.nombre_campo.ToString.Trim.ToUpper = rowConfig("cvesalonfield02").ToString.Trim.ToUpper Then
                                                ctl.Editor.Text = ""
                                            End If
                                        Next
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                MessageBox.Show("No recibí el objeto de conexión gConfig, favor de revisar", "Importante", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            bResultado = True
        Catch ex As Exception
            MessageBox.Show("Error en la función Banquetes_Ocupacion(" & ex.TargetSite.Name & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            ' An exception is reported but still yields True, so an unexpected error does not
            ' block saving.
            bResultado = True
        End Try
        Return bResultado
    End Function

    Private Shared Function Aldevia_RazonSocial(ByVal ClientForm As Object, ByVal RazonSocialControl As Object) As Boolean
        Dim bResultado As Boolean = True
        Try
            ' The duplicate check applies only to new records, meaning a document number that is
            ' blank or "0". Editing a saved company skips it, so the company does not clash with
            ' itself.
            If Not String.IsNullOrEmpty(CStr(RazonSocialControl.Editor.Text.Trim)) AndAlso (ClientForm.txtNumDoc.Text.Trim = "" Or ClientForm.txtNumDoc.Text.trim = "0") Then
                Dim sRazonSocial As String = CStr(RazonSocialControl.Editor.Text)
                ' The match is exact against the untrimmed editor text, with quotes doubled; any
                ' returned row counts as a duplicate.
                Dim dtEmpresa As DataTable = SqlHelper.ExecuteDatatable(String.Format("select num_doc from dbenc21 where empresa = '{0}'", Replace(sRazonSocial, "'", "''")), CONFIG.SystemConnectionString)
                If dtEmpresa IsNot Nothing AndAlso dtEmpresa.Rows.Count > 0 Then
                    MessageBox.Show("La empresa que está intentando registrar ya está dada de alta.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    bResultado = False
                End If
            End If
        Catch ex As Exception
            ' bResultado starts as True, so after an error the entry is allowed.
            MessageBox.Show(String.Format("Aldevia_RazonSocial: {0}", ex.Message))
        End Try
        Return bResultado
    End Function

End Class
