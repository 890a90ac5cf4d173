' Runs named edit-form event handlers and supplies the list of handlers that a license may use.
' ExecuteHandler normalizes a handler name, picks the matching routine, and passes it the form
' and, for some keys, the in/out parameter strings. Routines that return a Boolean decide the
' result, and the others fall through to True. The form arrives as Object, and its members are
' reached through late binding, so a missing member only fails at run time. Each event routine in
' this file catches that failure and shows a message box instead of throwing. The routines read
' form state (header dataset, field values, detail grid) and change it by making controls
' read-only, disabling save, or reshaping grid columns.
Imports System.Xml
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eDESIGNER.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eDESIGNER.PresentationLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Global
Imports LORVAVEX.MINETRA.Logic
Imports LORVAVEX.EVRERA.BillingContracts
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL

Partial Public Class BookEventHandlers

#Region "Funciones Disponibles"

#Region "Función ExecuteHandler"


    ''' <summary>
    ''' Returns True for an empty name, an unknown name, or a handler that returns nothing, so only
    ''' the Boolean-returning handlers can yield False. Example: " ComprasDeshabilitaControles " is
    ''' trimmed and lowercased to "comprasdeshabilitacontroles" and runs
    ''' comprasDeshabilitaControles, while the key with a trailing "2" runs
    ''' ComprasDisableEditControls instead.
    ''' </summary>
    Public Shared Function ExecuteHandler(ByVal eBookEditForm As Form, ByVal DelegateName As String, ByVal InParameters As String, ByVal OutParameters As String) As Boolean
        If Not String.IsNullOrEmpty(DelegateName) Then
            'Convert delegatename to smallcase
            Dim lowerCasedDelegateName As String = DelegateName.Trim.ToLower
            ' Each key matches only the whole normalized name, not a prefix, so new keys must be
            ' written in lowercase here.
            Select Case lowerCasedDelegateName
                Case "deshabilitacontroles"
                    DisableEditControls(eBookEditForm)
                Case "aldeviadisableservicecontrols"
                    AldeviaDisableServiceControls(eBookEditForm)
                Case "validaimportescontrapagos"
                    Return ValidarImporteContraPagos(eBookEditForm)
                Case "enviacorreoproyectoterminado"
                    Return SendProjectFinishedEmail(eBookEditForm)
                Case "enviacorreoticketterminado"
                    Return SendTicketsEmail(eBookEditForm)
                Case "inventariosdeshabilitacontroles"
                    InventDisableEditControls(eBookEditForm)
                Case "actualizafoliomatricula"
                    Return UpdateMatriculaFol(eBookEditForm, InParameters, OutParameters)
                Case "actualizaeventoshijos"
                    Return UpdateChildrenEvent(eBookEditForm)
                Case "puedeconfirmarocancelarevento"
                    Return PuedeConfirmarOCancelarEvento(eBookEditForm)
                Case "inventariosvalidadocumentogeneral"
                    Return InventValidDocument(eBookEditForm)
                Case "inventariosvalidainventariofisico"
                    Return InventValidInventarioFisico(eBookEditForm)
                Case "comprasdeshabilitacontroles"
                    comprasDeshabilitaControles(eBookEditForm)
                Case "inventariosdeshabilitarclavearticulo"
                    InventariosDeshabilitarClaveArticulo(eBookEditForm)
                Case "comprasdeshabilitacontroles2"
                    ComprasDisableEditControls(eBookEditForm)
                Case "comprasvalidadocumentogeneral"
                    Return ComprasValidDocument(eBookEditForm)
                Case "comprasdeshabilitaoc"
                    comprasdeshabilitaoc(eBookEditForm)
                Case "inventariosafectaordencompra"
                    inventariosafectaordencompra(eBookEditForm)
                Case "hiltonvalidanotacredito"
                    Return GarberexValidaNotaCredito(eBookEditForm)
                Case "hiltonvalidafoliofactura"
                    Return GarberexValidaFolioFactura(eBookEditForm)
                Case "comprasenabledforreqcompra"
                    ComprasEnabledForReqCompra(eBookEditForm)
                Case "monyordeshabilitacontrolesrecibos"
                    MonyorDisableControlsRecibos(eBookEditForm)
                Case "memberdeshabilitacontrolesrecibos"
                    MemberDisableControlsRecibos(eBookEditForm)
                Case "deshabilitagrabarintegrador"
                    deshabilitaGrabarIntegrador(eBookEditForm)
                Case "integradordeshabilitarguardar"
                    IntegradorDeshabilitarGuardar(eBookEditForm, InParameters)
                Case "integradorocultarcamposconcondicion"
                    IntegradorOcultarMostrarCamposConCondicion(eBookEditForm, InParameters, False)
                Case "integradormostrarcamposconcondicion"
                    IntegradorOcultarMostrarCamposConCondicion(eBookEditForm, InParameters, True)
                Case "eventosnetabrireventocancelado"
                    ' A blank parameter string is replaced with a condition on the status field
                    ' plus three cancellation fields. That same string first drives the
                    ' save-disabling check and then the field display, so both steps use identical
                    ' conditions.
                    If InParameters Is Nothing OrElse String.IsNullOrEmpty(InParameters.Trim) Then InParameters = "[ESTATUS] = Cancelado [MotivoCancelacion] [ViaCancelacion] [FechaCancelacion]"
                    IntegradorDeshabilitarGuardar(eBookEditForm, InParameters)
                    IntegradorOcultarMostrarCamposConCondicion(eBookEditForm, InParameters, True)
                Case "eventosnetcancelarevento"
                    Return EventosNetCancelarEvento(eBookEditForm)
                Case "eventosnetnotificarcancelacion"
                    EventosNetNotificarCancelacion(eBookEditForm)
                Case "eventosnetllenarcamposdefault"
                    EventosNetLlenarCamposDefault(eBookEditForm)
                Case "desactivarsipedidoestafacturado"
                    DesactivarSiPedidoEstaFacturado(eBookEditForm)
                Case "enviarafacturasfijas"
                Case "combinadatosfront"
                    ' Both of these handlers receive the book connection string from configuration
                    ' rather than the system connection used elsewhere in this class.
                    combinadatosfront(eBookEditForm, InParameters, OutParameters, LORVAVEX.EVRERA.GLOBAL.CONFIG.CONN_STRING_BOOK)
                Case "insertinfdes82"
                    Return insertinfdes82(eBookEditForm, InParameters, LORVAVEX.EVRERA.GLOBAL.CONFIG.CONN_STRING_BOOK)
            End Select
        End If
        Return True
    End Function

#End Region

#Region "Otros Handlers"
    ''' <summary>
    ''' Parses the embedded XML handler definitions and keeps the rows whose LicenseCode is 0 or
    ''' equals the given code. Example: a code of 7 builds the filter "LicenseCode = 0 or
    ''' LicenseCode = 7", so rows marked 0 come back for every license. On any error it shows a
    ''' message and returns Nothing, which callers must handle.
    ''' </summary>
    Public Shared Function GetAvailableHandlers(ByVal LicenseCode As Integer) As DataTable
        Dim dtResults As DataTable = Nothing
        Try
            Dim ds As New DataSet
            Dim xRD As New XmlTextReader(New IO.StringReader(My.Resources.eBookEditionEventHandlerDefinition))
            ds.ReadXml(xRD)

            ' Clone copies only the schema, giving an empty table with the same columns, which
            ' ImportRow then fills with copies of the selected rows.
            Dim dtTmp As DataTable = ds.Tables(0).Clone
            Dim drResultset As DataRow() = ds.Tables(0).Select(String.Format("LicenseCode = 0 or LicenseCode = {0}", LicenseCode), "", DataViewRowState.CurrentRows)
            For Each dr As DataRow In drResultset
                dtTmp.ImportRow(dr)
            Next
            dtResults = dtTmp
        Catch ex As Exception
            MessageBox.Show(String.Format("GetAvailableHandlers: {0}", ex.Message))
        End Try

        Return dtResults
    End Function
#End Region

#Region "Eventos"
    ''' <summary>
    ''' A Nothing form is skipped silently. Any other object must expose objDocumentUI, or the
    ''' late-bound call throws and the message box appears.
    ''' </summary>
    Public Shared Sub DisableEditControls(ByVal eBookForm As Object)
        Try
            If eBookForm IsNot Nothing Then
                eBookForm.objDocumentUI.SetEditControlsAsReadonly()
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("DisableEditControls: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on a saved order, meaning its first header row holds a numeric NUM_DOC above zero.
    ''' It looks up the folio-series table of the active eFact_Folios block, then the header table
    ''' of the book behind the first active series "A" row. It then reads isGenerated for this order
    ''' number and, when that is true, locks the form and tells the user why.
    ''' </summary>
    Public Shared Sub DesactivarSiPedidoEstaFacturado(ByVal eBookForm As Object)
        Try

            If eBookForm IsNot Nothing Then
                If eBookForm.BookDataset IsNot Nothing AndAlso eBookForm.BookDataset.dtEnc IsNot Nothing Then
                    If eBookForm.BookDataset.dtEnc.Rows.Count > 0 Then
                        If Not String.IsNullOrEmpty(eBookForm.BookDataset.dtEnc.Rows.Item(0).Item("NUM_DOC").ToString().Trim()) AndAlso IsNumeric(eBookForm.BookDataset.dtEnc.Rows.Item(0).Item("NUM_DOC")) Then
                            If CInt(eBookForm.BookDataset.dtEnc.Rows.Item(0).Item("NUM_DOC")) > 0 Then


                                Dim strTableTab As String = CStr(SqlHelper.ExecuteScalar("SELECT TAB_ENC FROM DBMAESTRA WHERE CVE_BLOQ =( SELECT TOP 1 CVE_BLOQ FROM DBCONF_BLOQ WHERE DES_BLOQ='eFact_Folios' AND ESTATUS='A' )", CONFIG.SystemConnectionString))
                                ' An empty lookup result is turned into an exception so the catch
                                ' block reports which table was missing, instead of building SQL
                                ' with a blank table name.
                                If (String.IsNullOrEmpty(strTableTab)) Then Throw New Exception("No se encontro tabla seriesFolios")

                                Dim strTableTabA As String = CStr(SqlHelper.ExecuteScalar(String.Format("SELECT TAB_ENC FROM DBMAESTRA WHERE id =( SELECT TOP 1 Bookid FROM {0} WHERE Series='A' AND Active=1 AND NUM_DOC>0 )", strTableTab), CONFIG.SystemConnectionString))
                                If (String.IsNullOrEmpty(strTableTabA)) Then Throw New Exception("No se encontro tabla Serie A")

                                ' The order number is read from the form's text box, not from the
                                ' dataset, and Long.Parse throws on non-numeric text, which lands
                                ' in the catch block.
                                Dim numPedido As Long = Long.Parse(CStr(eBookForm.txtNumDoc.Text.Trim))
                                Dim isGenerated = SqlHelper.ExecuteScalar(String.Format("select isGenerated from {0} where Pedido ={1} and NUM_DOC>0", strTableTabA, numPedido), CONFIG.SystemConnectionString)

                                ' No matching row gives Nothing, and a null column gives DBNull.
                                ' Both are ruled out before the value is used as a Boolean, so
                                ' neither case reaches that conversion.
                                If isGenerated IsNot Nothing AndAlso Not IsDBNull(isGenerated) AndAlso isGenerated Then
                                    eBookForm.objDocumentUI.SetEditControlsAsReadonly()
                                    MessageBox.Show("No se puede editar el pedido, debido a que ya se a facturado", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("DesactivarSiPedidoEstaTimbrado: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Statuses "A", "R" and "I" lock the edit controls and also disable the save button, so such a
    ''' document can be neither edited nor saved. Any other status leaves the form as it is.
    ''' </summary>
    Public Shared Sub InventDisableEditControls(ByVal eBookForm As Object)
        Dim vEstatus As String
        Try
            vEstatus = eBookForm.objDocumentUI.GetFieldValue("Estatus").ToString().Trim()
            If eBookForm IsNot Nothing AndAlso (vEstatus = "A" Or vEstatus = "R" Or vEstatus = "I") Then
                With eBookForm
                    .objDocumentUI.SetEditControlsAsReadonly()
                    .SaveBarButtonItem.Enabled = False
                End With
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("DisableEditControls: {0}", ex.Message))
        End Try
    End Sub


    ''' <summary>
    ''' Applies only when the document type equals ID_RC from the general purchasing configuration.
    ''' When the document's origin is "0", it hides the Cantidad column, sets the header height to
    ''' 33 and makes the Codigo detail field editable.
    ''' </summary>
    Public Shared Sub ComprasEnabledForReqCompra(ByVal eBookForm As Object)
        Try
            If eBookForm IsNot Nothing Then
                Dim idrc As String
                idrc = eBookForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString().Trim()

                Dim clsConfigGeneral As New CLS_Book_Document(New CLS_Book().GetBook("COM_Config_General"))
                ' The configuration is read from document number 1 of the COM_Config_General book.
                ' An empty header table skips all the changes.
                clsConfigGeneral.SetNumDocto(1)
                If clsConfigGeneral.dtEnc IsNot Nothing AndAlso clsConfigGeneral.dtEnc.Rows.Count > 0 Then
                    ' ID_RC comes back as Object, so this comparison with the string type value is
                    ' resolved by late binding at run time.
                    If clsConfigGeneral.dtEnc.Rows(0)("ID_RC") = idrc Then
                        Dim doc_origen = eBookForm.objDocumentUI.GetFieldValue("DoctoOrigen").ToString().Trim()
                        Dim dgvdetail As DataGridView
                        If doc_origen = "0" Then 'Requisicion de compra
                            dgvdetail = eBookForm.dgvdetail
                            dgvdetail.Columns("Cantidad").Visible = False
                            dgvdetail.ColumnHeadersHeight = 33
                            eBookForm.objDocumentUI.ChangeDetailFieldReadOnlyProperty("Codigo", False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ComprasEnabledForReqCompra: {0}", ex.Message))
        End Try
    End Sub

#End Region

#End Region

End Class
