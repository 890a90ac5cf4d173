' Validation handlers for an inventory document form, written as shared functions of the partial
' xBook class. Each one receives the form as a late-bound object, reads and writes header fields
' through its objDocumentUI, and returns True to accept the edit or False to reject it. They
' recalculate header totals and the net total, fill header fields from a referenced entry or exit
' document found in INV_DocumentoGeneral, check the supplier key, and confirm status changes with
' a prompt and a password. Most failures are reported with MsgBox instead of being passed on to
' the caller.
Imports System.Data.SqlClient

Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class xBook

#Region " Validate_DocumentItemDelete_From_DocumentGrid "
#End Region

#Region " Validate_EncField_From_EncHeader "

    ''' <summary>
    ''' Recomputes the discount, tax, general and net totals from header fields and writes them
    ''' back. Example: Subtotal 1000, TipoDescuento "1", Descuento 10, TipodeIVA "1", PorImpuestos
    ''' 16, IEPS 0 gives ImporteDesc 100, TotalImpuestos (1000-100)*0.16=144 and TotalGeneral
    ''' 1000+144-100=1044. With RetIVA 10 and the other retention fields empty, GranTotal becomes
    ''' 1034.
    ''' </summary>
    Private Shared Function Inventarios_ValidaTotalesEnc(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try
            Dim Subtotal As Double = 0
            Dim TotalImpuestos As Double = 0
            Dim TotalGeneral As Double = 0
            Dim ImporteDesc As Double = 0
            Dim IEPS As Double = 0
            Dim PorImpuestos As Double = 0

            Dim TipoDescuento As String = ClientForm.objDocumentUI.GetFieldValue("TipoDescuento").ToString.Trim
            Dim Descuento As Double = 0
            ' Descuento is converted outside the per-field Try blocks. A non-numeric discount
            ' therefore falls to the outer Catch, which shows the message and returns False.
            Descuento = CType(ClientForm.objDocumentUI.GetFieldValue("Descuento").ToString.Trim, Double)
            Dim TipodeIVA As String = ClientForm.objDocumentUI.GetFieldValue("TipodeIVA").ToString.Trim

            ' Each of these four fields falls back to 0 when its text cannot be converted, so a
            ' blank field does not stop the recalculation.
            Try
                Subtotal = CType(ClientForm.objDocumentUI.GetFieldValue("TotalSubTotal").ToString.Trim, Double)
            Catch ex As Exception
                Subtotal = 0
            End Try
            Try
                IEPS = CType(ClientForm.objDocumentUI.GetFieldValue("IEPS").ToString.Trim, Double)
            Catch ex As Exception
                IEPS = 0
            End Try
            Try
                PorImpuestos = CType(ClientForm.objDocumentUI.GetFieldValue("PorImpuestos").ToString.Trim, Double)
            Catch ex As Exception
                PorImpuestos = 0
            End Try
            Try
                TotalImpuestos = CType(ClientForm.objDocumentUI.GetFieldValue("TotalImpuestos").ToString.Trim, Double)
            Catch ex As Exception
                TotalImpuestos = 0
            End Try

            ' Type "1" is a percentage of the subtotal and "2" is a fixed amount. Any other value
            ' leaves ImporteDesc at 0.
            Select Case TipoDescuento
                Case "0"
                    ImporteDesc = 0
                Case "1"
                    ImporteDesc = Subtotal * (Descuento / 100)
                Case "2"
                    ImporteDesc = Descuento
            End Select

            ' With type "1" the tax is computed on the discounted subtotal and the field is
            ' locked. Type "3" unlocks it so the typed TotalImpuestos is used as read. Any other
            ' type keeps the typed value and leaves the lock as it was.
            If TipodeIVA = "1" Then
                TotalImpuestos = (Subtotal - ImporteDesc) * (PorImpuestos / 100)
                ClientForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("TotalImpuestos", True)
            ElseIf TipodeIVA = "3" Then
                ClientForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("TotalImpuestos", False)
            End If

            ' IEPS is added after the discount, so the discount does not reduce it.
            TotalGeneral = Subtotal + TotalImpuestos - ImporteDesc + IEPS

            ' Values are rounded to five decimals only when written. The computation above uses
            ' the unrounded figures.
            ClientForm.objDocumentUI.WriteinHeaderField("TotalSubTotal", Math.Round(Subtotal, 5).ToString)
            ClientForm.objDocumentUI.WriteinHeaderField("TotalDescuentos", Math.Round(ImporteDesc, 5).ToString)
            ClientForm.objDocumentUI.WriteinHeaderField("TotalImpuestos", Math.Round(TotalImpuestos, 5).ToString)
            ClientForm.objDocumentUI.WriteinHeaderField("TotalGeneral", Math.Round(TotalGeneral, 5).ToString)

            ' TotalGeneral is read back from the form rather than taken from the local variable,
            ' so the net total starts from the rounded value as the form holds it.
            Dim GranTotal As Double = ClientForm.objDocumentUI.GetFieldValue("TotalGeneral")
            ' Each retention field counts as 0 when empty; otherwise its value is converted to
            ' Double.
            Dim RetIVA As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetIVA")), 0, ClientForm.objDocumentUI.GetFieldValue("RetIVA"))
            Dim RetISR As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetISR")), 0, ClientForm.objDocumentUI.GetFieldValue("RetISR"))
            Dim RetFlete As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetFlete")), 0, ClientForm.objDocumentUI.GetFieldValue("RetFlete"))
            Dim RetIVAxArrend As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetIVAxArren")), 0, ClientForm.objDocumentUI.GetFieldValue("RetIVAxArren"))
            Dim RetISRxArrend As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetISRxArren")), 0, ClientForm.objDocumentUI.GetFieldValue("RetISRxArren"))
            Dim TotNeto As Double = GranTotal - RetIVA - RetISR - RetFlete - RetIVAxArrend - RetISRxArrend

            ClientForm.objDocumentUI.WriteinHeaderField("GranTotal", TotNeto.ToString)

            Return True
        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidaTotalesEnc. Error : {0}", ex.Message))
            Return False
        End Try
    End Function

#End Region

#Region " Validate_DocumentInfo_From_Document "

    ''' <summary>
    ''' An empty DocumentoEntrad passes. A non-empty one must be an integer that matches an existing
    ''' document, and its supplier, invoice, purchase order and tax percentage are then copied into
    ''' this header.
    ''' </summary>
    Private Shared Function Inventarios_ValidaDocEntrada(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try
            Dim DocEntrada As String = ClientForm.objDocumentUI.GetFieldValue("DocumentoEntrad").ToString.Trim
            If Not DocEntrada = "" Then
                Dim NumDocEntrada As Long
                If Not Long.TryParse(DocEntrada, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, NumDocEntrada) Then
                    MsgBox("Favor de captura un documento de Entrada ")
                    Return False
                End If
                ' The document type to search for comes from the ID_EC column of record 1 in the
                ' INV_Config_General book. A missing record or a null value there ends in the
                ' Catch.
                Dim Book_ConfigGeneral As New eBOOK.BusinessLayer.CLS_Book_Document(New eBOOK.BusinessLayer.CLS_Book().GetBook("INV_Config_General"))

                Book_ConfigGeneral.SetNumDocto(1)
                Dim iTipoDoc As Integer = CType(Book_ConfigGeneral.dtEnc.Rows(0)("ID_EC"), Integer)

                ' Both filter values come from parsed numbers, so only digits reach the filter
                ' text.
                Dim ndtDocEntran As New CLS_BookDataset("INV_DocumentoGeneral", String.Format("documento = {0} and tipodedocumento = {1}", NumDocEntrada.ToString(System.Globalization.CultureInfo.InvariantCulture), iTipoDoc.ToString))

                If Not ndtDocEntran.HeaderTable Is Nothing AndAlso ndtDocEntran.HeaderTable.Rows.Count > 0 Then
                    ' Only the first matching header row is used. These fields are overwritten
                    ' even if the user had already typed values.
                    ClientForm.objDocumentUI.WriteinHeaderField("ClaveProveedor", ndtDocEntran.HeaderTable.Rows(0)("ClaveProveedor"))
                    ClientForm.objDocumentUI.WriteinHeaderField("NombreProveedor", ndtDocEntran.HeaderTable.Rows(0)("NombreProveedor"))
                    ClientForm.objDocumentUI.WriteinHeaderField("Factura", ndtDocEntran.HeaderTable.Rows(0)("Factura"))
                    ClientForm.objDocumentUI.WriteinHeaderField("OrdendeCompra", ndtDocEntran.HeaderTable.Rows(0)("OrdendeCompra"))
                    ClientForm.objDocumentUI.WriteinHeaderField("PorImpuestos", ndtDocEntran.HeaderTable.Rows(0)("PorImpuestos"))

                    Return True
                Else
                    MsgBox("Favor de captura un documento de Entrada ")
                    Return False
                End If


            Else
                Return True
            End If
        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidaDocEntrada. Error : {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Works like the entry-document check, but it looks up an exit document using the type from
    ''' ID_SC. It copies the department only when ClaveDepartamen is still blank, so a department
    ''' the user already chose is kept.
    ''' </summary>
    Private Shared Function Inventarios_ValidaDocDevolucion(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try
            Dim DocDevolucion As String = ClientForm.objDocumentUI.GetFieldValue("DocDevolucion").ToString.Trim
            Dim TipoDeSalida As String = ClientForm.objDocumentUI.GetFieldValue("ClaveDepartamen").ToString.Trim

            If Not DocDevolucion = "" Then
                Dim NumDocDevolucion As Long
                If Not Long.TryParse(DocDevolucion, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, NumDocDevolucion) Then
                    MsgBox("Favor de captura un documento de Salida")
                    Return False
                End If
                Dim Book_ConfigGeneral As New eBOOK.BusinessLayer.CLS_Book_Document(New eBOOK.BusinessLayer.CLS_Book().GetBook("INV_Config_General"))

                Book_ConfigGeneral.SetNumDocto(1)
                Dim iTipoDoc As Integer = CType(Book_ConfigGeneral.dtEnc.Rows(0)("ID_SC"), Integer)

                Dim ndtDocSalid As New CLS_BookDataset("INV_DocumentoGeneral", String.Format("documento = {0} and tipodedocumento = {1};", NumDocDevolucion.ToString(System.Globalization.CultureInfo.InvariantCulture), iTipoDoc))

                If Not ndtDocSalid.HeaderTable Is Nothing AndAlso ndtDocSalid.HeaderTable.Rows.Count > 0 Then
                    ' TipoDeSalida was trimmed when read, so a field holding only spaces counts as
                    ' blank here.
                    If TipoDeSalida.Trim = "" Then
                        ClientForm.objDocumentUI.WriteinHeaderField("ClaveDepartamen", ndtDocSalid.HeaderTable.Rows(0)("ClaveDepartamen"))
                        ClientForm.objDocumentUI.WriteinHeaderField("NombreDepartame", ndtDocSalid.HeaderTable.Rows(0)("NombreDepartame"))
                    End If

                    Return True
                Else
                    MsgBox("Favor de captura un documento de Salida")
                    Return False
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidaDocDevolucion. Error : {0} ", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Valida la clave del proveedor: ClaveProveedor guarda su RFC. Vacía pasa; un RFC sin registro
    ''' guardado en eSupplier se rechaza.
    ''' </summary>
    Private Shared Function Inventarios_ValidaProveedor(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try
            ' Only the trimmed key is checked. An empty key passes, and a non-empty key is
            ' accepted only when PorcIVAProveedor returns a value other than Nothing.
            Dim ClaveProveedor As String = ClientForm.objDocumentUI.GetFieldValue("ClaveProveedor").ToString.Trim
            If ClaveProveedor = String.Empty Then Return True
            Return PorcIVAProveedor(ClaveProveedor) IsNot Nothing
        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidaProveedor. Error : {0}", ex.Message))
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Confirms status changes before saving. A new document needs confirmation when its status is
    ''' anything but "N". An existing document needs it only when its stored status differs from the
    ''' one on the form. After the user answers Yes, users whose gUsuario.Nivel is 1 pass directly
    ''' and all others must pass ClaveCorrecta.
    ''' </summary>
    Private Shared Function Inventarios_ValidaEstatusDocumento(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim _Valido As Boolean
        Dim dtDocumento As New DataTable

        Dim _estatusDocumento As String = ClientForm.objDocumentUI.GetFieldValue("Estatus").ToString.Trim
        Dim _idDocumento As Object = ClientForm.objDocumentUI.GetFieldValue("Id")
        Dim idDocumento As Integer = 0

        ' A missing or blank Id is treated as a new document.
        If _idDocumento Is Nothing OrElse _idDocumento.ToString.Trim = "" Then
            idDocumento = 0
        Else
            ' This parse has no Try around it, so a non-numeric Id raises an exception to the
            ' caller instead of showing a message.
            idDocumento = Integer.Parse(_idDocumento.ToString)
        End If


        If idDocumento = 0 Then 'si es un documneto nuevo
            If Not _estatusDocumento = "N" Then 'intentar guardar un documento nuevo con estatus <> 'N' es necesaria validación
                If MsgBox("El cambio de Estatus de Documento podría afectar la integridad de la información. ¿Continuar?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    If gUsuario.Nivel <> 1 Then
                        Return ClaveCorrecta(ClientForm)
                    Else
                        Return True
                    End If
                Else
                    ' Answering No rejects the save without checking any password.
                    Return False
                End If
            Else
                Return True
            End If

        Else 'si es un documneto existente

            'revisar si el estatus dle documento es diferente al del registr que está en la BD
            dtDocumento = SqlHelper.ExecuteDatatable(String.Format("select Estatus from INV_DocumentoGeneralENC where NUM_DOC>0 and NUM_DOC='{0}' and Factura ='{1}';", _idDocumento, ClientForm.objDocumentUI.GetFieldValue("Factura").ToString.Replace("'", "''")), [GLOBAL].CONFIG.SystemConnectionString)
            ' When no row is found, or the stored status is null or equal to the form's status, no
            ' prompt is shown and the function falls through to True.
            If Not dtDocumento Is Nothing AndAlso dtDocumento.Rows.Count > 0 AndAlso Not IsDBNull(dtDocumento.Rows(0)(0)) _
                AndAlso Not dtDocumento.Rows(0)(0).ToString = _estatusDocumento Then

                If MsgBox("El cambio de Estatus de Documento podría afectar la integridad de la información. ¿Continuar?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    If gUsuario.Nivel <> 1 Then
                        Return ClaveCorrecta(ClientForm)
                    Else
                        Return True
                    End If
                Else
                    Return False
                End If

            End If

        End If
        ' Reached by an existing document whose status is unchanged or has no stored record.
        Return True

    End Function


#End Region

End Class
