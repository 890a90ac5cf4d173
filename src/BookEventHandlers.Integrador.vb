' Shared handlers that take an eBook form as Object, so every member access on it is late-bound
' and resolved at run time. They read header fields through objDocumentUI and then lock fields,
' enable or disable the Save and Delete buttons, show or hide header controls, or check an event
' before it goes ahead. Two handlers take a rule string that GetParametersLists splits into a
' field list under key "F" and an operator-and-value list under key "C". Each handler catches its
' own exceptions and shows them in a message box instead of passing them on.
' EventosNetCancelarEvento is the only one that returns a result the caller can act on.
Imports LORVAVEX.EVRERA.SERVICELAYER.ServiceLayerClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.UserInterfaceLayer
Imports LORVAVEX.EVRERA.Models
Imports LORVAVEX.EVRERA

Partial Public Class BookEventHandlers

    ''' <summary>
    ''' Applies one of three states, checked in order: ProcesadaOC "S" locks the whole document and
    ''' disables Delete and Save; otherwise Autorizada "S" locks header and detail fields except
    ''' docProveedor; otherwise the detail rows' authorized quantities may be prefilled.
    ''' </summary>
    Public Shared Sub comprasDeshabilitaControles(eBookForm As Object)
        Try
            Dim strProcesadaOC As String = eBookForm.objDocumentUI.GetFieldValue("ProcesadaOC").ToString.Trim
            ' ProcesadaOC takes precedence, so when it is "S" the Autorizada field is never read.
            If eBookForm IsNot Nothing AndAlso strProcesadaOC = "S" Then
                With eBookForm
                    .objDocumentUI.SetEditControlsAsReadonly()
                    .DeleteDocumentBarButtonItem.Enabled = False
                    .SaveBarButtonItem.Enabled = False
                End With
            Else
                Dim strAutorizada As String
                strAutorizada = eBookForm.objDocumentUI.GetFieldValue("Autorizada").ToString.Trim
                If eBookForm IsNot Nothing AndAlso strAutorizada = "S" Then
                    With eBookForm
                        .objDocumentUI.ChangeHeaderFieldsReadOnlyProperty(True)
                        .DeleteDocumentBarButtonItem.Enabled = False
                        ' Save stays enabled here, which lets the one detail field left editable,
                        ' docProveedor, still be saved.
                        .SaveBarButtonItem.Enabled = True
                        .objDocumentUI.ChangeDetailFieldsdReadOnlyProperty(True)
                        ' Must run after the blanket detail lock above; reversing the two calls
                        ' would leave docProveedor read-only as well.
                        .objDocumentUI.ChangeDetailFieldReadOnlyProperty("docProveedor", False)
                    End With
                Else
                    ' An empty filter and sort with CurrentRows returns every row not marked
                    ' deleted. The cast requires the grid's DataSource to be a DataTable; any
                    ' other source throws into the outer Catch.
                    Dim drs As DataRow() = CType(CType(eBookForm.dgvdetail, DataGridView).DataSource, DataTable).Select("", "", DataViewRowState.CurrentRows)
                    Dim sumCantAutorizada As Integer = 0
                    Dim cantAutorizada As Integer

                    ' An empty grid skips both loops and changes nothing.
                    If drs IsNot Nothing AndAlso drs.Length > 0 Then
                        For Each dr As DataRow In drs
                            Try
                                ' A value that cannot convert, such as DBNull or non-numeric text,
                                ' throws and counts as 0, so blank quantities do not stop the
                                ' total.
                                sumCantAutorizada += CType(dr("CantAutorizada"), Integer)
                            Catch ex As Exception
                                ' No es un valor que se pueda convertir a entero
                                sumCantAutorizada += 0
                            End Try

                        Next
                        ' Prefill happens only when no row has a nonzero total of authorized
                        ' quantity. For example, rows whose CantAutorizada are 0 and DBNull sum to
                        ' 0, so each copies its Cantidad (Cantidad 5 becomes CantAutorizada 5). If
                        ' any row already holds 3, nothing is overwritten.
                        If sumCantAutorizada = 0 Then
                            cantAutorizada = 0
                            For Each dr As DataRow In drs
                                ' This conversion has no inner Try, so a Cantidad that cannot
                                ' convert ends the loop in the outer Catch, and the rows already
                                ' visited keep their new values.
                                cantAutorizada = CType(dr("Cantidad"), Integer)
                                dr("CantAutorizada") = cantAutorizada
                            Next
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            ' Errors are only displayed, so the caller carries on as if the handler had finished.
            MessageBox.Show(String.Format("comprasDeshabilitaControles: {0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' deshabilita el boton grabar cuando se genera del integrador 
    ''' </summary>
    ''' <param name="eBookForm"></param>
    Public Shared Sub deshabilitaGrabarIntegrador(eBookForm As Object)
        Try
            If eBookForm IsNot Nothing Then
                ' FUNCIONALIDADES CON CABECERA
                If eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                    ' DESHABILITA GRABAR SI EL CAMPO LGRABARCONTRATO = NO
                    Dim _DebeGrabarContrato As String = eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("lGrabarContrato").ToString.Trim
                    ' An empty lGrabarContrato is read as "SI", so only an explicit "NO" disables
                    ' Save; any other value leaves the button as it was.
                    If String.IsNullOrEmpty(_DebeGrabarContrato) Then _DebeGrabarContrato = "SI"
                    If _DebeGrabarContrato = "NO" Then
                        ' This only disables; nothing in this method turns Save back on.
                        eBookForm.SaveBarButtonItem.Enabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("deshabilitaGrabarIntegrador: {0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' LEE EL PARAMETRO DEL CAMPO Y DEL VALOR PARA DESHABILITAR EL BOTON GRABAR 
    ''' </summary>
    ''' <param name="eBookForm"></param>
    ''' <param name="InParameters">[Campo] = Valor</param>
    Public Shared Sub IntegradorDeshabilitarGuardar(eBookForm As Object, InParameters As String)
        Try
            ' A form whose run-time type name differs from "xEBC850010" is ignored without any
            ' message.
            If eBookForm IsNot Nothing AndAlso eBookForm.GetType().Name = "xEBC850010" Then ' NOMBRE DEL FORMULARIO
                If eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                    ' OBTIENE LOS PARAMETROS DEL INTEGRADOR
                    Dim newHash As Hashtable = GetParametersLists(InParameters)
                    Dim fieldList As New List(Of String)
                    Dim ValueList As New List(Of String)
                    Dim campo As String
                    Dim operador As String
                    Dim value As String

                    If newHash IsNot Nothing Then
                        ' The code reads key "F" as the field names and key "C" as the operator
                        ' followed by the comparison value; only the first field and the first two
                        ' values are used here.
                        fieldList = newHash("F")
                        ValueList = newHash("C")

                        ' Requiring more than one value ensures both the operator and the
                        ' comparison value are present; otherwise the message is shown and Save is
                        ' left untouched.
                        If fieldList.Count > 0 AndAlso ValueList.Count > 1 Then
                            campo = fieldList.Item(0)
                            operador = ValueList.Item(0)
                            value = ValueList.Item(1)
                        Else
                            MessageBox.Show("No se recibieron los parámetros correctos (Eventos del book). ([Campo] Valor)", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    Else
                        ' A Nothing hashtable means no parameters were parsed, so the method shows
                        ' a message and exits.
                        MessageBox.Show("No se recibieron parámetros (Eventos del book).", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' If any of field, operator or value is empty, the method ends without a
                    ' message and without changing Save.
                    If String.IsNullOrEmpty(campo) = False AndAlso String.IsNullOrEmpty(operador) = False AndAlso String.IsNullOrEmpty(value) = False Then

                        ' The field value is trimmed before the comparison, while value is
                        ' compared exactly as GetParametersLists returned it.
                        Dim pCampo As String = eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue(campo).ToString.Trim
                        Dim OldValue As Boolean = False

                        ' Comparisons are between strings, not numbers. With operator ">" and
                        ' value "9", a field holding "10" compares lower because "1" sorts before
                        ' "9", so Save stays enabled.
                        Select Case operador
                            Case "="
                                OldValue = (pCampo = value)
                            Case "<>"
                                OldValue = (pCampo <> value)
                            Case ">"
                                OldValue = (pCampo > value)
                            Case "<"
                                OldValue = (pCampo < value)
                            Case ">="
                                OldValue = (pCampo >= value)
                            Case "<="
                                OldValue = (pCampo <= value)
                            ' After this message OldValue is still False, so an unknown operator
                            ' leaves Save unchanged.
                            Case Else
                                MessageBox.Show("No se recibió un operador válido (=, <>, >, <, >=, <=)", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End Select

                        If OldValue = True Then
                            eBookForm.SaveBarButtonItem.Enabled = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("NotificarCancelacionEvento: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' OCULTA/MUESTRA LOS CAMPOS CUANDO SE CUMPLA LA CONDICION
    ''' </summary>
    ''' <param name="eBookForm"></param>
    ''' <param name="InParameters"> [CAMPO1], [CAMPO2]... = Valor</param>
    Public Shared Sub IntegradorOcultarMostrarCamposConCondicion(eBookForm As Object, InParameters As String, Visible As Boolean)
        Try
            ' Uses the same form filter and parameter parsing as IntegradorDeshabilitarGuardar,
            ' but acts on every field named after the first instead of on the Save button.
            If eBookForm IsNot Nothing AndAlso eBookForm.GetType().Name = "xEBC850010" Then ' NOMBRE DEL FORMULARIO
                If eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                    ' OBTIENE LOS PARAMETROS DEL INTEGRADOR
                    Dim newHash As Hashtable = GetParametersLists(InParameters)
                    Dim fieldList As New List(Of String)
                    Dim ValueList As New List(Of String)
                    Dim campo As String
                    Dim operador As String
                    Dim value As String

                    If newHash IsNot Nothing Then
                        fieldList = newHash("F")
                        ValueList = newHash("C")

                        ' The operator and value are read from the "C" list the same way, and the
                        ' field list may hold several names here.
                        If fieldList.Count > 0 AndAlso ValueList.Count > 1 Then
                            campo = fieldList.Item(0)
                            operador = ValueList.Item(0)
                            value = ValueList.Item(1)
                        Else
                            MessageBox.Show("No se recibieron los parámetros correctos (Eventos del book). ejemplo: [Campo] = Valor", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    Else
                        MessageBox.Show("No se recibieron parámetros (Eventos del book).", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' The operator is not checked for empty here; an empty operator falls to Case
                    ' Else, shows the message and changes nothing.
                    If String.IsNullOrEmpty(campo) = False AndAlso String.IsNullOrEmpty(value) = False Then
                        Dim pCampo As String = eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue(campo).ToString.Trim
                        Dim OldValue As Boolean = False
                        Select Case operador
                            Case "="
                                OldValue = (pCampo = value)
                            Case "<>"
                                OldValue = (pCampo <> value)
                            Case ">"
                                OldValue = (pCampo > value)
                            Case "<"
                                OldValue = (pCampo < value)
                            Case ">="
                                OldValue = (pCampo >= value)
                            Case "<="
                                OldValue = (pCampo <= value)
                            Case Else
                                MessageBox.Show("No se recibió un operador válido (=, <>, >, <, >=, <=)", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End Select

                        ' A false condition changes nothing; the opposite of Visible is never
                        ' applied.
                        If OldValue = True Then
                            ' The first entry of fieldList is the condition field and is skipped;
                            ' the rest are targets. For "[A], [B], [C] = X", A is tested and B and
                            ' C receive Visible.
                            Dim primero As Boolean = True
                            For Each f As String In fieldList
                                If primero = True Then
                                    primero = False
                                Else
                                    ' Targets are looked up by name among the direct children of
                                    ' the first control inside the header user control. Nested
                                    ' controls are not searched, and a name with no match returns
                                    ' Nothing and is skipped.
                                    Dim ctrControl As Control = eBookForm.BookHeaderXtraUserControlPrincipal.Controls.Item(0)
                                    If Not ctrControl Is Nothing Then
                                        Dim c As Control = ctrControl.Controls.Item(f)
                                        If Not c Is Nothing Then
                                            c.Visible = Visible
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("IntegradorOcultarMostrarCamposConCondicion: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' CANCELA EL EVENTO SI LA FCHA Y HORA FINAL ES MENOR O IGUAL
    ''' </summary>
    ''' <param name="eBookForm"></param>
    Public Shared Function EventosNetCancelarEvento(eBookForm As Object) As Boolean
        ' The default allows the event. False is returned for a bad date range, a missing
        ' cancellation reason, or after an exception.
        EventosNetCancelarEvento = True
        Try
            ' Forms with another type name, or without objDocumentUI, keep the default True.
            If eBookForm IsNot Nothing AndAlso eBookForm.GetType().Name = "xEBC850010" Then ' NOMBRE DEL FORMULARIO
                If eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                    ' ******************************************************************************************************************
                    ' CONDICION DE QUE LA FECHA/HORA DE INICIO SEA MENOR QUE LA FECHA/HORA DE FIN
                    ' ******************************************************************************************************************
                    Dim Fecha As Date = eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("FHAEVENTO")
                    ' Each field is converted to Date by late binding; a value that cannot convert
                    ' throws, and the Catch returns False.
                    Dim FechaFinal As Date = eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("FHAFIN")
                    Dim HoraInicio As Date = eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("HRAINICIO")
                    Dim HoraFinal As Date = eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("HRAFINAL")

                    ' Date parts come from FHAEVENTO and FHAFIN, and time parts from HRAINICIO and
                    ' HRAFINAL; milliseconds are dropped. On the same day, a start of 09:30:00 and
                    ' an end of 09:30:00 are equal and rejected, while an end of 09:30:01 passes.
                    Dim dInicio As Date = New Date(Fecha.Year, Fecha.Month, Fecha.Day, HoraInicio.Hour, HoraInicio.Minute, HoraInicio.Second)
                    Dim dFin As Date = New Date(FechaFinal.Year, FechaFinal.Month, FechaFinal.Day, HoraFinal.Hour, HoraFinal.Minute, HoraFinal.Second)

                    If dFin <= dInicio Then
                        MessageBox.Show("La fecha y hora final del evento no puede ser menor o igual a la fecha y hora inicial.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        EventosNetCancelarEvento = False
                        Exit Function
                    End If
                    ' ******************************************************************************************************************
                    ' ******************************************************************************************************************
                    '' CONDICION DE PEDIR EL MOTIVO DE CANCELACION AL CANCELAR EL EVENTO
                    If eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("ESTATUS").ToString.Trim = "Cancelado" Then

                        ' The reason prompt runs only when ESTATUS is exactly "Cancelado" after
                        ' trimming, and only after the date range has passed.
                        Dim objMaestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA()
                        Dim headerTable As String = String.Empty
                        Dim sqlComm As String = String.Empty

                        ' The table name for "BANQ_Catalogos" is resolved first. Its Descripcion
                        ' values with Tipo 'CNL' are then loaded through the system connection
                        ' string.
                        headerTable = objMaestra.GetHeaderTableName("BANQ_Catalogos")
                        sqlComm += $"select Descripcion from {headerTable} where Tipo = 'CNL'"

                        Dim tblProdExternoSelected As DataTable = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sqlComm, EVRERA.GLOBAL.CONFIG.SystemConnectionString)

                        Dim motivoCancelacion As String = String.Empty
                        If Not tblProdExternoSelected Is Nothing AndAlso tblProdExternoSelected.Rows.Count > 0 Then
                            ' When the catalog has rows, the user picks one from a lookup list; a
                            ' Nothing result leaves the reason empty.
                            Dim row As DataRow = EVRERA.Funciones.ayudaF4x_(tblProdExternoSelected, "", "Motivo de cancelación", "Descripcion", "Descripción", "", "", "", "", "", "")
                            If Not row Is Nothing Then
                                motivoCancelacion = row("Descripcion").ToString().Trim()
                            End If
                        Else
                            ' Without catalog rows the user types a free-text reason; InputBox
                            ' returns an empty string when closed with Cancel.
                            motivoCancelacion = InputBox("Debe definir un motivo por el cual se está cancelando este evento.", "Motivo de cancelación")
                        End If

                        ' An empty reason from either path returns False and writes nothing to the
                        ' header.
                        If String.IsNullOrEmpty(motivoCancelacion) Then
                            EventosNetCancelarEvento = False
                            Exit Function
                        Else
                            ' The chosen reason and the current local time are written to the
                            ' header, and the function keeps its True result.
                            eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("MotivoCancelacion", motivoCancelacion)
                            eBookForm.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("FechaCancelacion", Date.Now)

                        End If
                    End If
                    ' ******************************************************************************************************************
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("EventosNetCancelarEvento: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            EventosNetCancelarEvento = False
        End Try

    End Function


End Class
