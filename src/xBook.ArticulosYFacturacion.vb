' Field validators for an inventory and invoicing document form; each takes the form and the
' triggering control as late-bound objects and returns True to accept the value. Most follow one
' pattern. A validator reads a header field through objDocumentUI and counts saved rows
' (NUM_DOC>0) that hold the same value. If one exists, it accepts only when that row's num_doc
' equals the number in the form's txtnumdoc box, so a document can be saved again under its own
' value. Article and warehouse header table names are looked up at run time from dbmaestra joined
' to dbconf_bloq, while the remaining validators copy a project's database name into the form or
' price a grid line from the price lists.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Interfaces
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Partial Public Class xBook
    ''' <summary>
    ''' Rejects a supplier invoice number already used by another saved inventory document. The
    ''' check runs only for the two document types named in the INV_Config_General book's ID_EC and
    ''' ID_EDI columns; any other type is accepted unchanged.
    ''' </summary>
    Private Shared Function Inventarios_ValidarFacturaXProveedor(ByVal ClientForm As Object,
                                                   ByVal ClaveControl As Object) As Boolean
        Dim rslt As Boolean = True
        Try

            ' Configuration record 1 of the INV_Config_General book supplies those two type ids in
            ' its header row dtEnc.Rows(0).
            Dim doc As New CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("INV_Config_General"))
            doc.SetNumDocto(1)
            Dim clave As String = ClientForm.objDocumentUI.GetFieldValue("ClaveProveedor").ToString.Trim
            Dim factura As String = ClientForm.objDocumentUI.GetFieldValue("Factura").ToString.Trim
            ' A blank Documento is an unsaved document.
            Dim NumDoc As Integer = IIf(ClientForm.objDocumentUI.GetFieldValue("Documento").ToString.Trim = "", 0, ClientForm.objDocumentUI.GetFieldValue("Documento").ToString.Trim)
            ' TipodeDocumento must hold a number; text that cannot convert to Integer throws and
            ' lands in the Catch.
            Dim iTipoDocumento As Integer = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim
            ' A blank ID_EDI becomes 0, so it only matches when the document type itself is 0.
            Dim iIDTipoDocumento As Integer = IIf(doc.dtEnc.Rows(0).Item("ID_EDI").ToString.Trim() = "", 0, doc.dtEnc.Rows(0).Item("ID_EDI").ToString())
            If iTipoDocumento = doc.dtEnc.Rows(0).Item("ID_EC") Or iTipoDocumento = iIDTipoDocumento Then
                ' Only saved documents (NUM_DOC>0) with a non-empty invoice are counted; quotes in
                ' the inputs are doubled so they stay inside the SQL literals.
                Dim iConteo As Integer = CInt(SqlHelper.ExecuteScalar(
                            String.Format(
                            "select count (*) from INV_DocumentoGeneralENC where NUM_DOC>0 and ClaveProveedor='{0}' and Factura ='{1}' and Factura<>'';",
                            Replace(clave, "'", "''"), Replace(factura, "'", "''")), CONFIG.SystemConnectionString))
                If iConteo = 0 Then
                    rslt = True
                Else
                    ' ExecuteScalar returns the num_doc of the first row, so with several
                    ' duplicates only that one is compared.
                    Dim iNumDoc As Integer = CInt(SqlHelper.ExecuteScalar(
                            String.Format(
                            "select num_doc from INV_DocumentoGeneralENC where num_doc>0 and ClaveProveedor='{0}' and Factura ='{1}' and Factura<>'';",
                            Replace(clave, "'", "''"), Replace(factura, "'", "''")), CONFIG.SystemConnectionString))

                    ' A blank txtnumdoc leaves this at 0, which never equals a saved num_doc, so a
                    ' new document with a duplicate invoice is rejected. Example: invoice A-10
                    ' saved as document 57 passes when txtnumdoc is 57 and fails when it is 58 or
                    ' blank.
                    Dim numdoc_salvado_control_usuario As Integer
                    If ClientForm.txtnumdoc.text.trim <> String.Empty Then
                        numdoc_salvado_control_usuario = Convert.ToInt32(ClientForm.txtnumdoc.text.trim)
                    End If
                    If numdoc_salvado_control_usuario = iNumDoc Then
                        rslt = True
                    Else
                        MsgBox(String.Format("Error en la captura. Ya existe el número de factura: {0} para el proveedor: {1}.", factura, clave))
                        rslt = False
                    End If
                End If

            End If

        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidarFacturaXProveedor. Error : {0} ", ex.Message))
        End Try

        Return rslt

    End Function


    ''' <summary>
    ''' Rejects an article description already used by another saved article, unless that article is
    ''' the one being edited.
    ''' </summary>
    Private Shared Function Inventarios_ValidarNombreArticulo(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim rslt As Boolean = True

        Dim TablaMaestra As New DataTable
        Dim TryTabEnc As String = ""

        Try

            Dim clave As String = ClientForm.objDocumentUI.GetFieldValue("Descripcion").ToString.Trim

            ' The article header table is the TAB_ENC of the first active eProduct block with a
            ' positive initial folio. If none is found, TryTabEnc stays empty, the count query has
            ' no table name and fails, and the Catch shows the error.
            TablaMaestra = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;", CONFIG.SystemConnectionString)
            If Not TablaMaestra Is Nothing AndAlso TablaMaestra.Rows.Count > 0 Then
                If TablaMaestra.Rows(0).Item("TAB_ENC").ToString.Trim <> String.Empty Then
                    TryTabEnc = TablaMaestra.Rows(0).Item("TAB_ENC").ToString.Trim
                End If
            End If
            ' Descripcion <> '' keeps blank descriptions from ever counting as duplicates.
            Dim iConteo As Integer = CInt(SqlHelper.ExecuteScalar(
                            String.Format(
                            "select count (*) from {0} where NUM_DOC>0 and Descripcion='{1}' and Descripcion <> '';", TryTabEnc,
                            Replace(clave, "'", "''")), CONFIG.SystemConnectionString))
            If iConteo = 0 Then
                rslt = True
            Else
                Dim iNumDoc As Integer = CInt(SqlHelper.ExecuteScalar(
                            String.Format(
                            "select num_doc from {0} where num_doc>0 and Descripcion='{1}' and Descripcion <> '';", TryTabEnc,
                            Replace(clave, "'", "''")), CONFIG.SystemConnectionString))

                ' Uses the same rule as the invoice check: a blank txtnumdoc compares as 0 and
                ' fails against any saved num_doc.
                Dim numdoc_salvado_control_usuario As Integer
                If ClientForm.txtnumdoc.text.trim <> String.Empty Then
                    numdoc_salvado_control_usuario = Convert.ToInt32(ClientForm.txtnumdoc.text.trim)
                End If
                If numdoc_salvado_control_usuario = iNumDoc Then
                    rslt = True
                Else
                    MsgBox(String.Format("Ya existe un articulo con el nombre: {0}", clave))
                    rslt = False
                End If
            End If
        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidarNombreArticulo. Error : {0} ", ex.Message))
        End Try

        Return rslt

    End Function

    ''' <summary>
    ''' Accepts the article key in both branches. When the key already exists in a saved article, it
    ''' locks the Clave header control read-only instead of rejecting the value.
    ''' </summary>
    Private Shared Function Inventarios_ValidarClaveArticulo(ByVal ClientForm As Object,
                                                   ByVal ClaveControl As Object) As Boolean
        Dim rslt As Boolean = True

        Dim TablaMaestra As New DataTable
        Dim TryTabEnc As String = ""

        Try
            Dim Clave As String = ClientForm.objDocumentUI.GetFieldValue("Clave").ToString.Trim

            TablaMaestra = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;", CONFIG.SystemConnectionString)
            If Not TablaMaestra Is Nothing AndAlso TablaMaestra.Rows.Count > 0 Then
                If TablaMaestra.Rows(0).Item("TAB_ENC").ToString.Trim <> String.Empty Then
                    TryTabEnc = TablaMaestra.Rows(0).Item("TAB_ENC").ToString.Trim
                End If
            End If

            Dim iConteo As Integer = CInt(SqlHelper.ExecuteScalar(
                            String.Format(
                            "select count (*) from {0} where NUM_DOC>0 and Clave='{1}' and Clave <> '';", TryTabEnc,
                            Replace(Clave, "'", "''")), CONFIG.SystemConnectionString))
            ' Locking the field is the only visible effect of a duplicate key; the result is True
            ' either way.
            If iConteo = 0 Then
                rslt = True
            Else
                ClientForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("Clave", True)
                rslt = True
            End If

        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidarClaveArticulo. Error : {0} ", ex.Message))
        End Try

        Return rslt

    End Function

    ''' <summary>
    ''' Copies into the BaseDatos header field the EbookDatabase of the project whose Id, as text,
    ''' equals the IDAlmacen field. With no match the field is left unchanged, and with several
    ''' matches the last one wins.
    ''' </summary>
    Public Shared Function eFact_ValidaIDAlmacen(ByVal ClientForm As Object,
                                                   ByVal ClaveControl As Object) As Boolean
        Dim rslt As Boolean = True
        Try
            Dim BaseDatos As String = ""
            ' Any exception while loading the projects or writing the field makes this validator
            ' return False without showing a message.
            Dim ListaProyectos As List(Of CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo) = New CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().DeserializeProjects()

            For Each CurrentProject As CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo In ListaProyectos
                If CurrentProject.Id.ToString = ClientForm.objDocumentUI.GetFieldValue("IDAlmacen").ToString.Trim Then
                    BaseDatos = CurrentProject.EbookDatabase
                    ClientForm.objDocumentUI.WriteinHeaderField("BaseDatos", BaseDatos)
                End If
            Next
            rslt = True

        Catch ex As Exception

            rslt = False
        End Try
        Return rslt
    End Function


    ''' <summary>
    ''' Rejects an invoice series already assigned to another saved warehouse record in the
    ''' eFact_Almacen block's header table.
    ''' </summary>
    Public Shared Function eFact_ValidaSerieFacturas(ByVal ClientForm As Object,
                                                   ByVal ClaveControl As Object) As Boolean
        Dim rslt As Boolean = True

        Try

            Dim TablaEncabezado As String = ""
            Dim dTableMaestra As DataTable = SqlHelper.ExecuteDatatable("select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eFact_Almacen' and bloq.estatus = 'A' and bloq.fol_init > 0;", CONFIG.SystemConnectionString)
            If Not dTableMaestra Is Nothing AndAlso dTableMaestra.Rows.Count > 0 Then
                If dTableMaestra.Rows(0).Item("TAB_ENC").ToString.Trim <> String.Empty Then
                    TablaEncabezado = dTableMaestra.Rows(0).Item("TAB_ENC").ToString.Trim
                End If
            End If

            Dim SerieFactura As String = ClientForm.objDocumentUI.GetFieldValue("SerieFactura").ToString.Trim
            ' There is no non-empty filter here, so a blank series counts as a duplicate of other
            ' saved blank series.
            Dim iConteo As Integer = CInt(SqlHelper.ExecuteScalar(
                        String.Format(
                        "select count (*) from {0} where NUM_DOC>0 and SerieFactura='{1}' ;",
                        TablaEncabezado, Replace(SerieFactura, "'", "''")), CONFIG.SystemConnectionString))
            If iConteo = 0 Then
                rslt = True
            Else
                Dim iNumDoc As Integer = CInt(SqlHelper.ExecuteScalar(
                    String.Format(
                    "select num_doc from {0} where num_doc>0 and SerieFactura='{1}' ;",
                    TablaEncabezado, Replace(SerieFactura, "'", "''")), CONFIG.SystemConnectionString))
                ' The saved record may keep its own series: a match against txtnumdoc passes,
                ' while a blank txtnumdoc (0) fails.
                Dim numdoc_salvado_control_usuario As Integer
                If ClientForm.txtnumdoc.text.trim <> String.Empty Then
                    numdoc_salvado_control_usuario = Convert.ToInt32(ClientForm.txtnumdoc.text.trim)
                End If
                If numdoc_salvado_control_usuario = iNumDoc Then
                    rslt = True
                Else
                    MsgBox(String.Format("Error en la captura. Ya se ha configurado un almacen para ésta serie: {0} ", SerieFactura))
                    rslt = False
                End If
            End If

        Catch ex As Exception
            MsgBox(String.Format("eFact_ValidaSerieFacturas. Error : {0} ", ex.Message))
        End Try
        Return rslt

    End Function

    ''' <summary>
    ''' Prices the current line of a concepts grid from the price lists for the form's customer
    ''' type. The quantity is accepted only when it equals an Unidades value listed for that
    ''' product.
    ''' </summary>
    Private Shared Function Promovamos_ValidaProducto(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim DG_Conceptos As DataGridView

        Try
            ' A control that is not a DataGridView makes CType throw, and the inner Catch accepts
            ' it, so the validator only acts on grid edits.
            Try
                DG_Conceptos = CType(ClaveControl, DataGridView)
            Catch ex As Exception
                Return True
            End Try

            ' A blank product key skips every check. The function then reaches End Function
            ' without a Return, which in Visual Basic yields False; the outer Catch ends the same
            ' way.
            If Not String.IsNullOrEmpty(CStr(DG_Conceptos.CurrentRow.Cells("ClaveProducto").Value)) _
                AndAlso DG_Conceptos.CurrentRow.Cells("ClaveProducto").Value.ToString.Trim <> "" Then

                Dim ClaveProducto As String = CStr(DG_Conceptos.CurrentRow.Cells("ClaveProducto").Value)
                Dim Cantidad As String = CStr(DG_Conceptos.CurrentRow.Cells("Cantidad").Value)
                Dim TipoClienteActual As String = ClientForm.objDocumentUI.GetFieldValue("TipodeCliente").ToString.Trim
                ' The quantity is compared as text with the Unidades column, so it must match a
                ' listed package size exactly.
                Dim _rslt As DataTable = SqlHelper.ExecuteDatatable(
                    String.Format("SELECT dbENC102.Clave, dbENC102.Nombre, dbENC102.DescTpoCliente, " &
                     "dbDET102.CveProd, dbDET102.Descripcion, dbDET102.PrecioDist, " &
                     "dbDET102.PrecioPublico, dbDET102.Unidades FROM dbENC102 " &
                     "INNER JOIN dbDET102 ON dbENC102.CVE_ENC = dbDET102.CVE_ENC " &
                     "WHERE (dbENC102.TipoCliente = '{0}') and (dbDET102.cveProd = '{1}') AND (dbDET102.UNIDADES = '{2}')", Replace(TipoClienteActual, "'", "''"), Replace(ClaveProducto, "'", "''"), Replace(Cantidad, "'", "''")),
                    CONFIG.SystemConnectionString)
                If Not _rslt Is Nothing AndAlso _rslt.Rows.Count > 0 Then
                    Dim productoValido As DataRow = _rslt.Rows(0)
                    ' The unit value is PrecioDist divided by the quantity and rounded to five
                    ' decimals: PrecioDist 100 for Cantidad 3 gives 33.33333.
                    DG_Conceptos.CurrentRow.Cells("ValorUnitario").Value = Math.Round(productoValido.Item("PrecioDist") / Cantidad, 5)
                    Return True
                Else
                    ' With no exact match, the product is looked up again for any quantity so the
                    ' user can be told which quantities exist.
                    _rslt = SqlHelper.ExecuteDatatable(
                   String.Format("SELECT dbENC102.Clave, dbENC102.Nombre, dbENC102.DescTpoCliente, " &
                    "dbDET102.CveProd, dbDET102.Descripcion, dbDET102.PrecioDist, " &
                    "dbDET102.PrecioPublico, dbDET102.Unidades FROM dbENC102 " &
                    "INNER JOIN dbDET102 ON dbENC102.CVE_ENC = dbDET102.CVE_ENC " &
                    "WHERE (dbENC102.TipoCliente = '{0}') and (dbDET102.cveProd = '{1}')", Replace(TipoClienteActual, "'", "''"), Replace(ClaveProducto, "'", "''")),
                   CONFIG.SystemConnectionString)
                    If Not _rslt Is Nothing AndAlso _rslt.Rows.Count > 0 Then
                        Dim sUnidades As String = ""
                        For Each itemrow As DataRow In _rslt.Rows
                            ' Builds a comma-separated list of the allowed quantities; for
                            ' example, rows with 6 and 12 give "6,12".
                            sUnidades = IIf(sUnidades = "", itemrow.Item("unidades").ToString, String.Format("{0},{1}", sUnidades, itemrow.Item("unidades").ToString))

                        Next
                        MsgBox(String.Format("Para el producto {0} solo se permiten cantidades de {1}", ClaveProducto, sUnidades))
                        Return False
                    Else
                        ' Reached when there is no price-list row at all for this customer type
                        ' and product.
                        MsgBox("El articulo no se encuentra en listas de precio.")
                        Return False
                    End If
                End If

            End If

        Catch ex As Exception
            MsgBox(String.Format("Inventarios_ValidaClave. Error : {0}", ex.Message))
        End Try
    End Function
End Class
