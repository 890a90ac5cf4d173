' Validation handlers for document forms: a billing check that limits which users may issue from a
' branch, and purchase-order and purchase-receipt checks for the department, the supplier folio
' and the unit price of a grid line. Each handler reads header fields late-bound through
' ClientForm.objDocumentUI, takes the control being validated as ClaveControl, shows its own
' messages, and returns True to accept the value or False to reject it. The purchase handlers
' share one rule source: record 1 of the COM_Config_General book, whose ID_RC and ID_OC fields
' decide which document type gets which checks. Supplier-based price lookups turn a supplier folio
' into an RFC through the active "eSupplier" block, then read the COM_ListaPrecios book by article
' and supplier. Where a Catch block assigns no result, the function returns False, the default of
' its Boolean return variable.
Option Strict Off
Option Explicit On

Imports LORVAVEX.MINETRA.CoreFoundation.REGLAS_DE_NEGOCIO
Imports LORVAVEX.MINETRA.CoreFoundation.DATOS
Imports System.Security.Cryptography

Imports LORVAVEX.MINETRA.KERNEL.COMPONENTS.DataLayer.MetaData
Imports PROCNASA = LORVAVEX.PROCNASA
Imports CORE = LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]


Partial Public Class xBook

#Region "FACTURAR"
    ''' <summary>
    ''' Allows the form's branch (ExpedidoEn) for the logged-in user only when a user-to-branch
    ''' table is configured, has rows, and holds a row pairing this user with this branch. A missing
    ''' table, an empty table or an empty branch field means no restriction, so the result is True.
    ''' </summary>
    Private Shared Function Facturak_ValidaSucursalXUsuario(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try
            ' With no branch chosen there is nothing to check, so the value is accepted without
            ' touching the database.
            If String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("ExpedidoEn")) Then
                Facturak_ValidaSucursalXUsuario = True
                Exit Function
            Else

                Dim Sucursal As String = ClientForm.objDocumentUI.GetFieldValue("ExpedidoEn").ToString.Trim
                Dim Usuario As String = gUsuario.Login

                ' The real table name comes from the header table of the "eFact_UserSucursal"
                ' book, so the SQL below builds on whatever name the master data holds.
                Dim ctlMaestra As CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = CONFIG.CONN_STRING_BOOK}
                Dim TabUserXSucursal As String = ctlMaestra.GetHeaderTableName("eFact_UserSucursal")

                ' An empty table name means the restriction book is not set up; the Else branch
                ' below then accepts.
                If Not String.IsNullOrEmpty(TabUserXSucursal) Then
                    Dim strSql As String
                    Dim dt As New DataTable
                    strSql = String.Format("select * from {0} where num_doc>0 ", TabUserXSucursal)
                    dt = SqlHelper.ExecuteDatatable(strSql, CONFIG.CONN_STRING_BOOK)
                    ' Restrictions count as active as soon as any document exists (num_doc > 0),
                    ' for any user; with no rows every user is accepted by the Else branch.
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        ' Si hay restricciones, ¿Tiene acceso el usuario a la sucursal?
                        Dim dtUserAccess As DataTable
                        ' Single quotes in the login are doubled so the name stays inside the SQL
                        ' literal, and a Nothing login becomes an empty string.
                        strSql = String.Format("select * from {0} where num_doc>0 and AsignadoAUsuario='{1}'", TabUserXSucursal, If(Usuario, "").Replace("'", "''"))
                        dtUserAccess = SqlHelper.ExecuteDatatable(strSql, CONFIG.CONN_STRING_BOOK)
                        Dim HasAccess As Boolean = False
                        ' The user may have several rows, one per allowed branch; a single exact
                        ' match is enough. The branch read from the form is trimmed, while the
                        ' stored Sucursal is compared as stored, so "S01" matches only a stored
                        ' "S01".
                        For Each fila As DataRow In dtUserAccess.Rows
                            If fila.Item("Sucursal").ToString = Sucursal Then
                                HasAccess = True
                            End If
                        Next

                        If HasAccess Then
                            Facturak_ValidaSucursalXUsuario = True
                            Exit Function
                        Else
                            MessageBox.Show("Este Usuario (" & Usuario & ") no tiene acceso a esta sucursal.", "Sin acceso", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Facturak_ValidaSucursalXUsuario = False
                            Exit Function
                        End If
                    Else
                        Facturak_ValidaSucursalXUsuario = True
                        Exit Function
                    End If
                Else
                    Facturak_ValidaSucursalXUsuario = True
                    Exit Function
                End If
            End If
        Catch ex As Exception
            ' No result is assigned here, so any error leaves the function returning False.
            MsgBox(String.Format("Facturak_ValidaSucursalXUsuario. Error : {0}", ex.Message))
        End Try
    End Function
#End Region

#Region "ORDENES DE COMPRA"
    ''' <summary>
    ''' On a purchase document whose type equals the configured ID_RC, it refuses a department
    ''' change once the document has been saved. It does this by comparing the form's
    ''' ClaveDepartamen with the value stored in the COM_DocumentoGeneral record that has the same
    ''' folio.
    ''' </summary>
    Private Shared Function Compras_ValidaClaveDepartamento(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try

            Dim doctocompra As String = ""
            Dim ClaveDepartamen As String = ""
            Dim DoctoOrigen As String = ""

            Dim folioDependiente As Integer = 0

            doctocompra = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim
            ClaveDepartamen = ClientForm.objDocumentUI.GetFieldValue("ClaveDepartamen").ToString.Trim
            DoctoOrigen = ClientForm.objDocumentUI.GetFieldValue("DoctoOrigen").ToString.Trim

            ' Variable de documento General ?
            Dim doc As New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("COM_Config_General"))
            ' The general purchasing configuration lives in document number 1 of
            ' COM_Config_General; every purchase check in this file reads its settings from that
            ' record.
            doc.SetNumDocto(1)

            If Not doc.dtEnc Is Nothing AndAlso doc.dtEnc.Rows.Count > 0 AndAlso doc.dtEnc.Rows(0)("ID_RC") = doctocompra Then

                ' A blank folio box means the document has not been saved yet, so folioDependiente
                ' stays 0 and no stored department is compared. Non-numeric text makes
                ' Convert.ToInt32 throw, and the catch then returns False.
                If ClientForm.txtnumdoc.text.trim <> String.Empty Then
                    folioDependiente = Convert.ToInt32(ClientForm.txtnumdoc.text.trim)
                End If

                ' Both conditions must hold. For example, folio 125 with DoctoOrigen "7" is
                ' checked, while folio 125 with DoctoOrigen "0" or a new document with folio 0 is
                ' accepted as is.
                If folioDependiente > 0 And Not DoctoOrigen = "0" Then
                    Dim docDependiente As New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("COM_DocumentoGeneral"))
                    docDependiente.SetNumDocto(folioDependiente)

                    ' Si se está modificando el departamento
                    If Not docDependiente.dtEnc Is Nothing AndAlso docDependiente.dtEnc.Rows.Count > 0 AndAlso docDependiente.dtEnc.Rows(0)("ClaveDepartamen") <> ClaveDepartamen Then
                        MsgBox("No se puede cambiar el departamento, ya ha sido guardado previamente con el valor " & docDependiente.dtEnc.Rows(0)("ClaveDepartamen"))
                        Compras_ValidaClaveDepartamento = False
                        Exit Function
                    End If

                End If
            End If
            Compras_ValidaClaveDepartamento = True
        Catch ex As Exception
            ' The message names another routine, but this catch belongs to the department check;
            ' no result is assigned, so the function returns False.
            MsgBox(String.Format("Compras_ValidaFolioProv. Error : {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' When a grid line of the ID_RC document type has both an article code and a supplier folio,
    ''' it sets the line's PrecioUnitario to the last price listed for that article and supplier. If
    ''' no non-zero price is listed, it clears the cell to DBNull. Returns True unless the lookup
    ''' throws.
    ''' </summary>
    Private Shared Function Compras_ValidaFolioProv(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim numdoc_anterior As Integer = 0
        Dim codigo As String = ""

        Dim dgDatos As DataGridView
        Try
            ' Only a DataGridView can be validated here; any other control is accepted without
            ' checks.
            dgDatos = CType(ClaveControl, DataGridView)
        Catch ex As System.Exception
            Compras_ValidaFolioProv = True
            Exit Function
        End Try
        Try
            ' The folio text is converted implicitly to Integer because Option Strict is Off. An
            ' empty cell (ToString on Nothing) or a non-numeric folio throws here, and the line is
            ' accepted untouched.
            numdoc_anterior = dgDatos.CurrentRow.Cells("FolioProveedor").Value.ToString
            codigo = dgDatos.CurrentRow.Cells("Codigo").Value.ToString
        Catch ex As System.Exception
            Compras_ValidaFolioProv = True
            Exit Function
        End Try


        Try

            Dim doctocompra As String = ""
            doctocompra = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim

            ' Variable de documento General ?
            Dim doc As New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("COM_Config_General"))
            doc.SetNumDocto(1)
            ' The grid cells are read again for the blank test, so a code or folio made only of
            ' spaces skips the price lookup.
            If doc.dtEnc IsNot Nothing AndAlso doc.dtEnc.Rows.Count > 0 AndAlso doc.dtEnc.Rows(0)("ID_RC") = doctocompra AndAlso Not String.IsNullOrEmpty(dgDatos.CurrentRow.Cells("Codigo").Value) AndAlso dgDatos.CurrentRow.Cells("Codigo").Value.ToString.Trim <> "" AndAlso Not String.IsNullOrEmpty(dgDatos.CurrentRow.Cells("FolioProveedor").Value) AndAlso dgDatos.CurrentRow.Cells("FolioProveedor").Value.ToString.Trim <> "" Then

                Dim dtbloq As String = ""
                Dim RFC As String = ""
                ' The supplier master table is named dbenc plus the CVE_BLOQ key of the active
                ' "eSupplier" block. For example, key 40 gives dbenc40, where the row whose
                ' num_doc equals the folio supplies the RFC.
                dtbloq = SqlHelper.ExecuteScalar(String.Format("SELECT CVE_BLOQ FROM DBCONF_BLOQ WHERE DES_BLOQ = '{0}' AND ESTATUS = '{1}'", "eSupplier", "A"), CONFIG.SystemConnectionString)
                RFC = SqlHelper.ExecuteScalar(String.Format("select RFC from dbenc{0} where num_doc = '{1}'", dtbloq.ToString, numdoc_anterior), CONFIG.SystemConnectionString)

                ' The COM_ListaPrecios filter is a SQL-style condition with quotes doubled in both
                ' values; a missing RFC is searched for as an empty supplier key.
                Dim dt As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("COM_ListaPrecios", String.Concat("clavearticulo = '", codigo.Replace("'", "''"), "' and claveproveedor= '", If(RFC, "").Replace("'", "''"), "'"))

                Dim ultimoprecio As Double = 0
                ' Only the first matching price row is used, and a price of 0 counts as no price,
                ' so the cell is cleared instead of being set to 0.
                If Not dt.HeaderTable Is Nothing AndAlso dt.HeaderTable.Rows.Count > 0 AndAlso dt.HeaderTable.Rows(0).Item("PrecioArticulo") <> 0 Then
                    ultimoprecio = dt.HeaderTable.Rows(0).Item("PrecioArticulo")
                    dgDatos.Rows.Item(dgDatos.CurrentRow.Index).Cells("PrecioUnitario").Value = ultimoprecio
                Else
                    dgDatos.Rows.Item(dgDatos.CurrentRow.Index).Cells("PrecioUnitario").Value = DBNull.Value
                End If
            End If
            Compras_ValidaFolioProv = True
        Catch ex As Exception
            ' No result is assigned after the message, so a failed lookup returns False.
            MsgBox(String.Format("Compras_ValidaFolioProv. Error : {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Checks a grid line's unit price on purchase documents in two stages. First, when price caps
    ''' are on, the price must lie within the article's PrecioMinimo to PrecioMaximo range or be
    ''' confirmed. Second, the change from the supplier's last listed price must stay within
    ''' PorcTolerancia or be confirmed by the user. The document type is matched against the
    ''' configuration's ID_OC (supplier taken from the ClaveProveedor field) or ID_RC (supplier
    ''' resolved from the line's FolioProveedor).
    ''' </summary>
    Private Shared Function Compras_ValidaPrecioU(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Dim articulo As String
        Dim dgDatos As DataGridView
        Dim TipoDocumento As String
        Dim Cantidad As Double
        Dim SQL As String
        Try
            ' Non-grid controls, and grids whose Codigo cell cannot be read as a String, are
            ' accepted without checks.
            dgDatos = CType(ClaveControl, DataGridView)
        Catch ex As System.Exception
            Compras_ValidaPrecioU = True
            Exit Function
        End Try
        Try
            articulo = dgDatos.CurrentRow.Cells("Codigo").Value
        Catch ex As System.Exception
            Compras_ValidaPrecioU = True
            Exit Function
        End Try

        Try
            ' A blank article code falls to the Else branch at the end, which shows a message and
            ' returns False.
            If Not String.IsNullOrEmpty(dgDatos.CurrentRow.Cells("Codigo").Value) AndAlso dgDatos.CurrentRow.Cells("Codigo").Value.ToString.Trim <> "" Then
                Try
                    ' Any failure reading the quantity is ignored and leaves Cantidad at 0.
                    Cantidad = dgDatos.CurrentRow.Cells("Cantidad").Value
                Catch ex As Exception

                End Try
                If Not ClientForm.objDocumentUI Is Nothing Then
                    Dim ID_OC As Double = 0
                    Dim PorcTolerancia As Double = 0

                    SQL = ""
                    TipoDocumento = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim
                    Try

                        ' The type text is parsed with the invariant culture so the filter always
                        ' uses a dot decimal separator. For example, "12" builds the filter
                        ' "TipodeDocumento = 12", and ID_OC takes that row's TipodeDocumento.
                        ' Non-numeric text or no matching row rejects the line.
                        Dim TipoNumerico As Decimal = Decimal.Parse(TipoDocumento, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture)
                        Dim FiltroTipo As String = String.Format(Globalization.CultureInfo.InvariantCulture, "{0} = {1}", "TipodeDocumento", TipoNumerico)
                        Dim dtTipoDoc As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("COM_TipoDocumento", FiltroTipo)
                        ID_OC = dtTipoDoc.HeaderTable.Rows(0)("TipodeDocumento")
                    Catch ex As Exception
                        MsgBox(String.Format("Compras_ValidaPrecioU. Error al obtener tipo de documento : {0} SQL: {1}", ex.Message, SQL))
                        Compras_ValidaPrecioU = False
                        Exit Function
                    End Try


                    Dim docGnral As New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("COM_Config_General"))
                    docGnral.SetNumDocto(1)

                    ' The range check runs only when TopeDePrecios is "S" and the configured ID_OC
                    ' equals this document type as text. For example, ID_OC 12 gives "12".
                    If docGnral.dtEnc.Rows(0)("TopeDePrecios") = "S" AndAlso docGnral.dtEnc.Rows(0)("ID_OC") = ID_OC.ToString Then

                        ' Es Orden de Compra y debe calcularse el Tope de Precios

                        ' Traer el rango de precio minimo y maximo del articulo
                        SQL = "select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'eProduct' and bloq.estatus = 'A' and bloq.fol_init > 0;"

                        ' The product master table is the TAB_ENC of the active "eProduct" block
                        ' with a positive initial folio; only the first such block is used.
                        Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
                        SQL = String.Format("select * from {0} where num_doc > 0 and CLAVE = '{1}';", dt.Rows(0)("TAB_ENC").ToString.Trim, articulo.Replace("'", "''"))
                        Dim rango As DataTable

                        rango = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)

                        If Not rango Is Nothing AndAlso rango.Rows.Count > 0 Then
                            ' Obtener el precio minimo y maximo definido para el artículo
                            Try
                                Dim preciomin As Double = 0
                                ' A null maximum stays at Double.MaxValue, so only the minimum
                                ' limits the price.
                                Dim preciomax As Double = Double.MaxValue

                                Dim fila As DataRow = rango.Rows(0)
                                Dim precioventa As Double = dgDatos.CurrentRow.Cells("PrecioUnitario").Value

                                ' A null minimum stays 0, and a null maximum sets no upper
                                ' bound.
                                If Not IsDBNull(fila.Item("PrecioMinimo")) Then
                                    ' The limits are converted from their text form to Double
                                    ' implicitly, under Option Strict Off.
                                    preciomin = fila.Item("PrecioMinimo").ToString
                                End If

                                If Not IsDBNull(fila.Item("PrecioMaximo")) Then
                                    preciomax = fila.Item("PrecioMaximo").ToString
                                End If

                                ' Validar el precio del documento respecto al precio minimo y maximo 
                                If precioventa < preciomin Or precioventa > preciomax Then

                                    If precioventa < preciomin Then
                                        If MsgBox(String.Format("Precio menor que el mínimo definido: {0} ¿Continuar? S/N", preciomin.ToString), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                                            ' Confirming an out-of-range price is enough for users
                                            ' of level 1; any other user passes only if
                                            ' ClaveCorrecta(ClientForm) returns True.
                                            If gUsuario.Nivel <> 1 Then
                                                Compras_ValidaPrecioU = ClaveCorrecta(ClientForm)
                                                Exit Function
                                            Else
                                                Compras_ValidaPrecioU = True
                                                Exit Function
                                            End If
                                        Else
                                            Compras_ValidaPrecioU = False
                                            Exit Function
                                        End If

                                    Else
                                        If MsgBox(String.Format("Precio mayor que el máximo definido: {0} ¿Continuar? S/N", preciomax.ToString), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                            If gUsuario.Nivel <> 1 Then
                                                Compras_ValidaPrecioU = ClaveCorrecta(ClientForm)
                                                Exit Function
                                            Else
                                                Compras_ValidaPrecioU = True
                                                Exit Function
                                            End If
                                        Else
                                            Compras_ValidaPrecioU = False
                                            Exit Function
                                        End If

                                    End If
                                End If

                            Catch ex As Exception
                                ' An error while reading the range is only reported; the tolerance
                                ' check below still runs.
                                MsgBox("Error al determinar el rango de precios para este artículo. Error" & ex.Message)
                            End Try


                        End If

                    End If

                    Try


                        ' The ID_OC case takes the supplier from the header's ClaveProveedor, so
                        ' the supplier must be entered before any line price.
                        If docGnral.dtEnc.Rows(0)("ID_OC") = ID_OC.ToString Then
                            Dim ClaveProveedor = ClientForm.objDocumentUI.GetFieldValue("ClaveProveedor").ToString.Trim
                            If ClaveProveedor = "" Or ClaveProveedor = String.Empty Then
                                MsgBox("Primero capturar RFC de Proveedor")
                                Compras_ValidaPrecioU = False
                                Exit Function
                            End If

                            ' Only the first COM_ListaPrecios row for this article and supplier is
                            ' compared, and a stored price of 0 skips the tolerance check.
                            Dim dt As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("COM_ListaPrecios", String.Concat("clavearticulo = '", articulo.Replace("'", "''"), "' and claveproveedor= '", ClaveProveedor.Replace("'", "''"), "'"))

                            Dim ultimoprecio As Double = 0
                            If Not dt.HeaderTable Is Nothing AndAlso dt.HeaderTable.Rows.Count > 0 Then
                                If dt.HeaderTable.Rows(0).Item("PrecioArticulo") <> 0 Then
                                    ultimoprecio = dt.HeaderTable.Rows(0).Item("PrecioArticulo")
                                    PorcTolerancia = docGnral.dtEnc.Rows(0)("PorcTolerancia")
                                    Dim precionuevo As Double = dgDatos.CurrentRow.Cells("PrecioUnitario").Value
                                    ' The deviation is measured against the new price, not the
                                    ' last one. For example, last 100 and new 120 give 20*100/120
                                    ' = 16.67%, while new 80 gives 25%; either exceeds a tolerance
                                    ' of 10. A new price of 0 gives an infinite deviation, which
                                    ' always triggers the question.
                                    Dim porc_precio As Double = ((precionuevo - ultimoprecio) * 100) / precionuevo
                                    porc_precio = IIf(porc_precio >= 0, porc_precio, porc_precio * -1)
                                    If porc_precio > PorcTolerancia Then
                                        ' The user's answer becomes the result directly: Yes
                                        ' accepts the price and No rejects it.
                                        Return MsgBox(String.Format("Precio sobrepasa el porcentaje de tolerancia: {0}%, respecto al último precio: {1}. Correcto S/N?", Math.Round(PorcTolerancia, 5).ToString, Math.Round(ultimoprecio, 5)), MsgBoxStyle.YesNo) = MsgBoxResult.Yes
                                    End If
                                End If
                            End If
                        End If

                        ' The ID_RC case finds the supplier through the line's FolioProveedor
                        ' instead of the header, using the same eSupplier lookup as
                        ' Compras_ValidaFolioProv.
                        If docGnral.dtEnc IsNot Nothing AndAlso docGnral.dtEnc.Rows.Count > 0 AndAlso docGnral.dtEnc.Rows(0)("ID_RC") = ID_OC.ToString Then

                            If String.Empty <> dgDatos.CurrentRow.Cells("FolioProveedor").Value.ToString Then
                                If dgDatos.CurrentRow.Cells("FolioProveedor").Value.ToString.Trim <> "" Then

                                    ' The folio must convert to Integer; otherwise the exception
                                    ' reaches the catch below and the line is rejected.
                                    Dim folioanterior As Integer = dgDatos.CurrentRow.Cells("FolioProveedor").Value
                                    Dim dtbloq As String = ""
                                    Dim RFC As String = ""
                                    SQL = String.Format("SELECT CVE_BLOQ FROM DBCONF_BLOQ WHERE DES_BLOQ = '{0}' AND ESTATUS = '{1}'", "eSupplier", "A")
                                    dtbloq = SqlHelper.ExecuteScalar(SQL, CONFIG.SystemConnectionString)
                                    SQL = String.Format("select RFC from dbenc{0} where num_doc = '{1}'", dtbloq.ToString, folioanterior)
                                    RFC = SqlHelper.ExecuteScalar(SQL, CONFIG.SystemConnectionString)

                                    Dim dt As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("COM_ListaPrecios", String.Concat("clavearticulo = '", articulo.Replace("'", "''"), "' and claveproveedor= '", If(RFC, "").Replace("'", "''"), "'"))
                                    Dim ultimoprecio As Double = 0
                                    If Not dt.HeaderTable Is Nothing AndAlso dt.HeaderTable.Rows.Count > 0 Then
                                        If dt.HeaderTable.Rows(0).Item("PrecioArticulo") <> 0 Then
                                            ultimoprecio = dt.HeaderTable.Rows(0).Item("PrecioArticulo")
                                            PorcTolerancia = docGnral.dtEnc.Rows(0)("PorcTolerancia")
                                            Dim precionuevo As Double = dgDatos.CurrentRow.Cells("PrecioUnitario").Value
                                            ' Same deviation formula as the ID_OC case, relative
                                            ' to the new price.
                                            Dim porc_precio As Double = ((precionuevo - ultimoprecio) * 100) / precionuevo
                                            porc_precio = IIf(porc_precio >= 0, porc_precio, porc_precio * -1)
                                            If porc_precio > PorcTolerancia Then
                                                Return MsgBox(String.Format("Precio sobrepasa el porcentaje de tolerancia: {0}%, respecto al último precio: {1}. Correcto S/N?", Math.Round(PorcTolerancia, 5).ToString, Math.Round(ultimoprecio, 5)), MsgBoxStyle.YesNo) = MsgBoxResult.Yes
                                            End If
                                        End If
                                    End If
                                Else ' Validar proveedor cuando el documento es recepcion de compra 
                                    MsgBox("Primero capturar Campo Proveedor")
                                    Compras_ValidaPrecioU = False
                                    Exit Function
                                End If
                            Else 'Validar proveedor cuando el documento es recepcion de compra 
                                MsgBox("Primero capturar Campo Proveedor")
                                Compras_ValidaPrecioU = False
                                Exit Function
                            End If

                        End If
                    Catch ex As Exception
                        ' Any failure in either tolerance stage, including a unit price cell that
                        ' cannot be converted to Double, shows the SQL last built and rejects the
                        ' line.
                        MsgBox(String.Format("Compras_ValidaPrecioU. Error al calcular porcentaje de tolerancia : {0} sql: {1}", ex.Message, SQL))
                        Compras_ValidaPrecioU = False
                        Exit Function
                    End Try


                End If
                ' Reached when neither stage returned early, including when objDocumentUI is
                ' Nothing and no check ran.
                Compras_ValidaPrecioU = True
            Else
                ' After this message no result is assigned, so a line with no article code returns
                ' False.
                MessageBox.Show(String.Format("Compras_ValidaPrecioU: {0}", "No se puede evaluar Valor Null"))
            End If
        Catch ex As Exception
            MsgBox(String.Format("Compras_ValidaPrecioU. Error : {0}", ex.Message))
        End Try
    End Function
#End Region

End Class
