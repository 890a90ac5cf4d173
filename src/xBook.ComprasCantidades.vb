' Cell validators for a purchasing document grid take the client form and the control that raised
' the check, and return True to accept the edit or False to reject it. A control that is not a
' DataGridView is accepted without any check. Two routines read document 1 of the
' COM_Config_General book and compare the form's TipodeDocumento with document-type ids in its
' first header row to choose which rule applies. The quantity checks report problems in a message
' box and reset the offending cell. The totals routine rewrites the current line's amounts, then
' rebuilds every header total from all grid rows, so the header matches the grid only as of its
' last run.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.Entidades
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.DataAccess
Imports LORVAVEX.MINETRA.CompanyLogic
Imports LORVAVEX.MINETRA.ApplicationCore
Imports System.Windows.Forms
Imports System.Data.Common
Imports System.Xml.Serialization
Imports System.ServiceModel
Imports System.Drawing
Imports LORVAVEX.MINETRA.ServiceAgent
Partial Public Class xBook

#Region "Validaciones"

    ''' <summary>
    ''' Applies only when TipodeDocumento matches the configured ID_REQ and the CantSurtir column is
    ''' visible. It then checks the current row's quantity to supply against stock and splits the
    ''' requested quantity. Any other document type, a hidden column, or a blank CantSurtir or
    ''' Cantidad passes with True.
    ''' </summary>
    Private Shared Function Compras_ValidaCantidadASurtir(ClientForm As Object, ClaveControl As Object) As Boolean
        Dim dgv As DataGridView

        ' If ClaveControl is not a grid the cast throws, and the edit is accepted without a check.
        Try
            dgv = CType(ClaveControl, DataGridView)
        Catch ex As Exception
            Return True
        End Try

        Try

            Dim dtDocumentos As New DataTable
            Dim dtMovimientosDetDocto As New DataTable

            Dim Id_ReqSuministrado As String = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim

            ' Selects document 1 of the general configuration book, whose first header row holds
            ' the ID_REQ compared below. An empty header table skips every check and returns True.
            Dim objBook As New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("COM_Config_General"))
            objBook.SetNumDocto(1)

            If objBook.dtEnc IsNot Nothing AndAlso objBook.dtEnc.Rows.Count > 0 Then

                If objBook.dtEnc.Rows(0)("ID_REQ") = Id_ReqSuministrado Then

                    If dgv.Columns("CantSurtir").Visible Then

                        If Not String.IsNullOrEmpty(dgv.CurrentRow.Cells("CantSurtir").Value) Then
                            If dgv.CurrentRow.Cells("CantSurtir").Value.ToString.Trim <> "" Then
                                If Not String.IsNullOrEmpty(dgv.CurrentRow.Cells("Cantidad").Value) Then
                                    If dgv.CurrentRow.Cells("Cantidad").Value.ToString.Trim <> "" Then
                                        Dim dblCantidadASurtir As Double = 0
                                        Dim dblCantReq As Double = 0
                                        Dim dblExistencia As Double = 0

                                        dblCantidadASurtir = dgv.CurrentRow.Cells("CantSurtir").Value
                                        ' A negative value is rejected, and the cell keeps what
                                        ' the user typed.
                                        If dblCantidadASurtir < 0 Then
                                            MsgBox("El campo Cant. Surtir no puede contener negativos.")
                                            Return False
                                        End If

                                        dblCantReq = dgv.CurrentRow.Cells("Cantidad").Value
                                        dblExistencia = dgv.CurrentRow.Cells("Existencia").Value

                                        ' When the quantity to supply exceeds stock, the cell is
                                        ' reset to the requested quantity, or to the stock when
                                        ' that is less. Example: Cantidad 10, Existencia 6,
                                        ' CantSurtir 8 shows the message and puts 6.
                                        If dblCantidadASurtir > dblExistencia Then
                                            MsgBox("La cantidad a surtir no puede ser mayor que la Existencia Actual")
                                            dgv.CurrentRow.Cells("CantSurtir").Value = Math.Min(dblCantReq, dblExistencia)
                                            Return False
                                        Else
                                            ' The quantity is within stock here, and a value equal
                                            ' to Existencia is allowed. Example: Cantidad 10,
                                            ' Existencia 12 and CantSurtir 7 give CantSalidas 7
                                            ' and CantReqAlmacen 3, the part still to be requested
                                            ' from the warehouse.
                                            dgv.CurrentRow.Cells("CantSalidas").Value = dblCantidadASurtir
                                            dgv.CurrentRow.Cells("CantReqAlmacen").Value = dblCantReq - dblCantidadASurtir

                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            End If

            Return True

        Catch ex As Exception
            ' After the message the function ends without a Return, so an exception yields the
            ' default False and rejects the edit.
            MsgBox(String.Format("Compras_ValidaCantidadASurtir. Error : {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Rejects a Cantidad of zero or less on the current row and resets the cell to 0. A blank or
    ''' null cell passes.
    ''' </summary>
    Private Shared Function Compras_ValidaCantidad(ClientForm As Object, ClaveControl As Object) As Boolean
        Dim dgv As DataGridView

        Try
            dgv = CType(ClaveControl, DataGridView)
        Catch ex As Exception
            Return True
        End Try

        Try

            If Not String.IsNullOrEmpty(Convert.ToString(dgv.CurrentRow.Cells("Cantidad").Value)) Then
                If dgv.CurrentRow.Cells("Cantidad").Value.ToString.Trim <> "" Then
                    ' CDbl on non-numeric text throws, and the Catch below handles it.
                    If CDbl(dgv.CurrentRow.Cells("Cantidad").Value) <= 0 Then
                        MsgBox("El campo cantidad no puede contener negativos, ni cero.")
                        dgv.CurrentRow.Cells("Cantidad").Value = 0
                        Return False
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            ' As in the other validators, an exception shows its message and falls through to the
            ' default False.
            MsgBox(String.Format("Compras_ValidaCantidad. Error : {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Recomputes SubTotal, ValorIVA and ValorIEPS for the current row. It then sums those columns
    ''' over the whole grid and writes subtotal, discount, IVA, IEPS, general total and grand total
    ''' into the header.
    ''' </summary>
    Private Shared Function Compras_ValidaTotalesDet(ClientForm As Object, ClaveControl As Object) As Boolean
        Dim dgv As DataGridView

        Try
            dgv = CType(ClaveControl, DataGridView)
        Catch ex As Exception
            Return True
        End Try

        Try

            Dim objBook As New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook("COM_Config_General"))
            objBook.SetNumDocto(1)


            Dim Id_Requis As String = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim
            Dim Prov_Origen As String = ClientForm.objDocumentUI.GetFieldValue("DoctoOrigen").ToString.Trim
            ' Nothing is calculated until a document type is chosen, and the edit is still
            ' accepted.
            If Id_Requis = "" Or Id_Requis = "0" Then
                MessageBox.Show("Primero debe capturar Tipo de Documento", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If

            Dim TotalIVA As Double = 0
            Dim TotalImpDifIVA As Double = 0
            Dim Total_IEPS As Double = 0

            Dim SubTotal As Double = 0
            Dim TotalGeneral As Double = 0

            ' TipoDescuento selects how Descuento is applied to the subtotal further down. A blank
            ' Descuento counts as 0.
            Dim strTipoDescuento = ClientForm.objDocumentUI.GetFieldValue("TipoDescuento").ToString.Trim
            Dim dblDescuento As Double = 0
            If Not String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("Descuento")) Then
                dblDescuento = ClientForm.objDocumentUI.GetFieldValue("Descuento")

            End If

            Dim Cantidad As Double = 0
            Dim PrecioUnitario As Double = 0

            Dim SubTotalDet As Double = 0

            If dgv.CurrentRow.Cells("Cantidad").ToString.Trim <> "" AndAlso dgv.CurrentRow.Cells("PrecioUnitario").ToString.Trim <> "" AndAlso Not IsDBNull(dgv.CurrentRow.Cells("Cantidad").Value) AndAlso Not IsDBNull(dgv.CurrentRow.Cells("PrecioUnitario").Value) Then

                ' If the price check fails, the function returns False before any cell or header
                ' field is written.
                If Not Compras_ValidaPrecioU(ClientForm, ClaveControl) Then
                    Return False
                End If

                ' The quantity column depends on the document type. The four ID_OC* types use
                ' Cantidad, and ID_RC uses CantAutCompra. Any other type leaves Cantidad at 0,
                ' which zeroes the row's amounts.
                If objBook.dtEnc.Rows(0)("ID_OC") = Id_Requis OrElse
                   objBook.dtEnc.Rows(0)("ID_OCS") = Id_Requis OrElse
                   objBook.dtEnc.Rows(0)("ID_OCF") = Id_Requis OrElse
                   objBook.dtEnc.Rows(0)("ID_OCD") = Id_Requis Then

                    Cantidad = dgv.CurrentRow.Cells("Cantidad").Value
                ElseIf objBook.dtEnc.Rows(0)("ID_RC") = Id_Requis Then
                    Cantidad = dgv.CurrentRow.Cells("CantAutCompra").Value
                End If

                PrecioUnitario = dgv.CurrentRow.Cells("PrecioUnitario").Value

                Dim IVA_Actual As String = ClientForm.objDocumentUI.GetFieldValue("TipodeIVA").ToString.Trim
                Dim dblPorcTotalIVA As Double

                ' Header fields arrive as text. A blank or non-numeric value makes the conversion
                ' throw and becomes 0.
                Try
                    dblPorcTotalIVA = ClientForm.objDocumentUI.GetFieldValue("PorcTotalIVA").ToString.Trim
                Catch ex As Exception
                    dblPorcTotalIVA = 0
                End Try

                Dim TotalivaActual As Double = 0

                Try
                    TotalivaActual = ClientForm.objDocumentUI.GetFieldValue("TotalIVA").ToString.Trim
                Catch ex As Exception
                    TotalivaActual = 0
                End Try

                ' Example: Cantidad 3 and PrecioUnitario 50 give SubTotal 150. With PorcIVA 16 and
                ' PorcIEPS 8, the lines below give ValorIVA 24 and ValorIEPS 12. Amounts are
                ' rounded to five decimals.
                SubTotalDet = Cantidad * PrecioUnitario
                dgv.CurrentRow.Cells("SubTotal").Value = Math.Round(SubTotalDet, 5)

                Dim dblPorcIVA As Double = 0
                Dim dblIVADet As Double = 0
                If Not IsDBNull(dgv.CurrentRow.Cells("PorcIVA").Value) Then dblPorcIVA = dgv.CurrentRow.Cells("PorcIVA").Value

                Dim dblPorcIEPS As Double = 0
                Dim dblIEPSDet As Double = 0

                If Not IsDBNull(dgv.CurrentRow.Cells("PorcIEPS").Value) Then dblPorcIEPS = dgv.CurrentRow.Cells("PorcIEPS").Value

                dblIVADet = Math.Round((dblPorcIVA / 100) * (Cantidad * PrecioUnitario), 5)
                dblIEPSDet = Math.Round((dblPorcIEPS / 100) * (Cantidad * PrecioUnitario), 5)

                dgv.CurrentRow.Cells("ValorIVA").Value = dblIVADet
                dgv.CurrentRow.Cells("ValorIEPS").Value = dblIEPSDet


                '----------------[ INICIO ]---------------
                'MOTIVO: Corregir cálculo para agregar IEPS al total neto

                Dim dblSubTotal As Double
                Dim dblValorIVA As Double = 0
                Dim dblValorIEPS As Double = 0

                ' Totals are rebuilt from every row instead of being adjusted by the edited row's
                ' change, so earlier rows' stored amounts feed in as they stand. A cell that fails
                ' conversion, such as an empty one, adds 0.
                For Each Row As DataGridViewRow In dgv.Rows
                    Try
                        dblSubTotal = Row.Cells("SubTotal").Value
                    Catch ex As Exception
                        dblSubTotal = 0
                    End Try
                    Try
                        dblValorIVA = Row.Cells("ValorIVA").Value
                    Catch ex As Exception
                        dblValorIVA = 0
                    End Try
                    Try
                        dblValorIEPS = Row.Cells("ValorIEPS").Value
                    Catch ex As Exception
                        dblValorIEPS = 0
                    End Try

                    SubTotal += dblSubTotal

                    TotalIVA += dblValorIVA
                    Total_IEPS += dblValorIEPS
                Next

                ' Code "0" means no discount, "1" a percentage of the summed subtotal and "2" a
                ' fixed amount. Any other code also leaves the discount at 0. Example: SubTotal
                ' 1000 with code "1" and Descuento 10 gives 100.
                If strTipoDescuento = "0" Then
                    TotalImpDifIVA = 0
                ElseIf strTipoDescuento = "1" Then
                    TotalImpDifIVA = SubTotal * (dblDescuento / 100)
                ElseIf strTipoDescuento = "2" Then
                    TotalImpDifIVA = dblDescuento
                End If

                ' In mode "1", IVA is the header percentage applied to the discounted subtotal,
                ' and the field is locked. Example: (1000 - 100) * 16 / 100 = 144.
                If IVA_Actual = "1" Then
                    TotalivaActual = (SubTotal - TotalImpDifIVA) * (dblPorcTotalIVA / 100)
                    ClientForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("TotalIVA", True)
                End If

                ' In mode "2", IVA is the sum of the per-row ValorIVA amounts, and the field is
                ' locked.
                If IVA_Actual = "2" Then
                    TotalivaActual = TotalIVA
                    ClientForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("TotalIVA", True)
                End If

                ' In mode "3", the user may edit TotalIVA, and the value read from the header is
                ' kept. Any other code also keeps the header value and leaves the read-only state
                ' unchanged.
                If IVA_Actual = "3" Then
                    ClientForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("TotalIVA", False)
                End If

                ' IEPS is added on top of the discounted, taxed subtotal. Continuing the example
                ' with IEPS 0 gives 1000 + 144 - 100 + 0 = 1044.
                TotalGeneral = SubTotal + TotalivaActual - TotalImpDifIVA + Total_IEPS

                ClientForm.objDocumentUI.WriteinHeaderField("TotalSubTotal", Math.Round(SubTotal, 5).ToString)
                ClientForm.objDocumentUI.WriteinHeaderField("TotalDescuentos", Math.Round(TotalImpDifIVA, 5).ToString)
                ClientForm.objDocumentUI.WriteinHeaderField("TotalIVA", Math.Round(TotalivaActual, 5).ToString)
                ClientForm.objDocumentUI.WriteinHeaderField("TotalGeneral", Math.Round(TotalGeneral, 5).ToString)
                ClientForm.objDocumentUI.WriteinHeaderField("IEPS", Math.Round(Total_IEPS, 5).ToString)

                ' Reads back the rounded TotalGeneral just written, so the grand total builds on
                ' the five-decimal value.
                Dim dblTotalGeneral As Double = ClientForm.objDocumentUI.GetFieldValue("TotalGeneral")
                ' Each of the five retention fields counts as 0 when blank.
                Dim dblImpRet As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetIVA")), 0, ClientForm.objDocumentUI.GetFieldValue("RetIVA"))
                Dim dblImpDifIVA As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetISR")), 0, ClientForm.objDocumentUI.GetFieldValue("RetISR"))
                Dim dblRetFlete As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetFlete")), 0, ClientForm.objDocumentUI.GetFieldValue("RetFlete"))
                Dim dblRetIVAxArren As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetIVAxArren")), 0, ClientForm.objDocumentUI.GetFieldValue("RetIVAxArren"))
                Dim dblRetISRxArren As Double = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetISRxArren")), 0, ClientForm.objDocumentUI.GetFieldValue("RetISRxArren"))

                ' Example: TotalGeneral 1044 with RetIVA 20 and the other retentions blank gives
                ' GranTotal 1024. This value is written without rounding.
                Dim dblGranTotal As Double = dblTotalGeneral - dblImpRet - dblImpDifIVA - dblRetFlete - dblRetIVAxArren - dblRetISRxArren
                ClientForm.objDocumentUI.WriteinHeaderField("GranTotal", dblGranTotal.ToString)

            End If

            Return True

        Catch ex As Exception
            ' An exception shows its message and returns the default False. Header fields written
            ' before the failure keep their new values.
            MsgBox(String.Format("Compras_ValidaTotalesDet. Error : {0}", ex.Message))
        End Try

    End Function

#End Region

#Region "Generar Movimientos"


#End Region

End Class
