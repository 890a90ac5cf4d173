' Recalculates a document's line and header amounts after a row of the detail grid is edited. It
' first runs the unit and unit-price checks on the current row and then writes that row's
' subtotal, IVA and IEPS. It then sums those three columns over every grid row, applies the header
' discount and tax rule, and writes the totals back to the header through
' ClientForm.objDocumentUI. Finally it subtracts the retention fields from the header's
' TotalGeneral to get GranTotal. A False result comes only from the two line checks or from an
' exception.
Imports LORVAVEX.MINETRA
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports IO = System.IO
Imports LORVAVEX.MINETRA.GralFunctions
Imports LORVAVEX.MINETRA.APIClasses


Partial Public Class xBook


    ''' <summary>
    ''' ClientForm is late-bound, so every objDocumentUI call is resolved at run time. Returning
    ''' True lets the edit stand; False rejects it.
    ''' </summary>
    Private Shared Function Inventarios_ValidaTotalesDet(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean

        Try

            Dim dgvDetalle As DataGridView
            Try
                dgvDetalle = CType(ClaveControl, DataGridView)
            Catch ex As Exception
                ' If the control is not a grid, there is nothing to total, so the edit is accepted
                ' unchanged.
                Return True
            End Try

            ' Nothing is recalculated until the current row has both a quantity and a product
            ' code.
            If (Convert.ToString(dgvDetalle.CurrentRow.Cells("Cantidad").Value).Trim <> "" AndAlso Not IsDBNull(dgvDetalle.CurrentRow.Cells("Cantidad").Value)) AndAlso (Convert.ToString(dgvDetalle.CurrentRow.Cells("Codigo").Value).Trim <> "" AndAlso Not IsDBNull(dgvDetalle.CurrentRow.Cells("Codigo").Value)) Then

                'Si existe UnidadSalida en el row actual, validarla

                If Not Inventarios_ValidaUnidadSalida(ClientForm, ClaveControl) Then
                    Return False
                End If


                Dim vTipoDocumento As String
                vTipoDocumento = ClientForm.objDocumentUI.GetFieldValue("TipodeDocumento").ToString.Trim
                ' A missing document type still returns True, so the row is kept but totals stay
                ' as they were.
                If vTipoDocumento = "" Or vTipoDocumento = "0" Then
                    MessageBox.Show("Primero debe capturar Tipo de Documento", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return True

                End If

                Dim vTotalIVA, vTotalIEPS, vIVADet, vIEPSDet, vSubTotal, vTotalSubTotal As Double
                Dim vTotalImpuestos, vTotalGeneral, vDescuento As Double
                vTotalSubTotal = 0
                vTotalIVA = 0
                vTotalIEPS = 0
                vTotalImpuestos = 0
                vTotalGeneral = 0
                vDescuento = 0
                ' The code handles "1" as a percentage of the subtotal, "2" as a fixed amount and
                ' "0" as no discount. Any other value leaves the discount at 0.
                Dim vTipoDescuento As String = ClientForm.objDocumentUI.GetFieldValue("TipoDescuento").ToString.Trim


                Dim vDescto As Double = 0
                ' An empty Descuento header field keeps the discount base at 0.
                If Not String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("Descuento")) Then
                    vDescto = ClientForm.objDocumentUI.GetFieldValue("Descuento")
                End If


                Dim vCanxPrecio, vCantidad, vPrecioU, vIVaPorc, vIEPSPorc As Double : vCanxPrecio = 0
                Dim vPorcReten As Double = 0
                vCantidad = 0
                vPrecioU = 0
                vIVaPorc = 0
                vIEPSPorc = 0

                ' Amounts are computed only when the unit price is also filled in.
                If (Convert.ToString(dgvDetalle.CurrentRow.Cells("Cantidad").Value).Trim <> "" AndAlso Convert.ToString(dgvDetalle.CurrentRow.Cells("PrecioUnitario").Value).Trim <> "" AndAlso Not IsDBNull(dgvDetalle.CurrentRow.Cells("Cantidad").Value) AndAlso Not IsDBNull(dgvDetalle.CurrentRow.Cells("PrecioUnitario").Value)) AndAlso (Convert.ToString(dgvDetalle.CurrentRow.Cells("Codigo").Value).Trim <> "" AndAlso Not IsDBNull(dgvDetalle.CurrentRow.Cells("Codigo").Value)) Then

                    If Not Inventarios_ValidaPrecioU(ClientForm, ClaveControl) Then
                        Return False
                    End If

                    vCantidad = dgvDetalle.CurrentRow.Cells("Cantidad").Value
                    vPrecioU = dgvDetalle.CurrentRow.Cells("PrecioUnitario").Value
                    Dim vTipoIVA As String = ClientForm.objDocumentUI.GetFieldValue("TipodeIVA").ToString.Trim

                    Try
                        ' A PorImpuestos value that cannot convert to a number is treated as 0%.
                        vPorcReten = ClientForm.objDocumentUI.GetFieldValue("PorImpuestos").ToString.Trim
                    Catch ex As Exception
                        vPorcReten = 0
                    End Try

                    Try
                        ' This header value is kept as is when TipodeIVA is neither "1" nor "2".
                        vTotalImpuestos = ClientForm.objDocumentUI.GetFieldValue("TotalImpuestos").ToString.Trim
                    Catch ex As Exception
                        vTotalImpuestos = 0
                    End Try

                    vCanxPrecio = vCantidad * vPrecioU
                    ' For example, Cantidad 2 at PrecioUnitario 50 gives SubTotal 100.
                    dgvDetalle.CurrentRow.Cells("SubTotal").Value = Math.Round(vCanxPrecio, 5)

                    vIEPSPorc = 0
                    ' A null percentage leaves the rate at 0, so that tax comes out as 0 for the
                    ' row.
                    If Not IsDBNull(dgvDetalle.CurrentRow.Cells("PorcIVA").Value) Then
                        vIVaPorc = dgvDetalle.CurrentRow.Cells("PorcIVA").Value
                    End If
                    If Not IsDBNull(dgvDetalle.CurrentRow.Cells("PorcIEPS").Value) Then
                        vIEPSPorc = dgvDetalle.CurrentRow.Cells("PorcIEPS").Value
                    End If
                    ' Continuing the example, PorcIVA 16 gives ValorIVA 16 on a subtotal of 100.
                    vIVADet = Math.Round((vIVaPorc / 100) * (vCantidad * vPrecioU), 5)
                    vIEPSDet = Math.Round((vIEPSPorc / 100) * (vCantidad * vPrecioU), 5)

                    dgvDetalle.CurrentRow.Cells("ValorIVA").Value = vIVADet
                    dgvDetalle.CurrentRow.Cells("ValorIEPS").Value = vIEPSDet

                    vSubTotal = 0
                    vIVADet = 0
                    vIEPSDet = 0


                    ' The current row's freshly written values are included in these sums. A cell
                    ' that fails conversion adds 0 instead of aborting the total.
                    For Each row As DataGridViewRow In dgvDetalle.Rows
                        Try
                            vSubTotal = row.Cells("SubTotal").Value
                        Catch ex As Exception
                            vSubTotal = 0
                        End Try
                        Try
                            vIVADet = row.Cells("ValorIVA").Value
                        Catch ex As Exception
                            vIVADet = 0
                        End Try
                        Try
                            vIEPSDet = row.Cells("ValorIEPS").Value
                        Catch ex As Exception
                            vIEPSDet = 0
                        End Try
                        vTotalSubTotal = vTotalSubTotal + vSubTotal
                        vTotalIVA = vTotalIVA + vIVADet
                        vTotalIEPS = vTotalIEPS + vIEPSDet
                    Next

                    If vTipoDescuento <> "0" Then
                        If vTipoDescuento = "1" Then
                            ' For example, a subtotal of 200 with Descuento 10 gives a discount of
                            ' 20.
                            vDescuento = vTotalSubTotal * (vDescto / 100)
                        ElseIf vTipoDescuento = "2" Then
                            vDescuento = vDescto
                        End If
                    Else
                        vDescuento = 0
                    End If

                    If vTipoIVA = "1" Then
                        ' With TipodeIVA "1", tax is a single header rate on the discounted
                        ' subtotal: (200 - 20) * 16 / 100 = 28.8. The field is then locked because
                        ' it is derived.
                        vTotalImpuestos = (vTotalSubTotal - vDescuento) * (vPorcReten / 100)
                        ClientForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("TotalImpuestos", True)

                    End If
                    If vTipoIVA = "2" Then
                        ' With TipodeIVA "2", tax is the sum of the per-row IVA amounts.
                        vTotalImpuestos = vTotalIVA
                    End If

                    ' IEPS is added on top of the discounted, taxed amount: 200 + 28.8 - 20 + 0 =
                    ' 208.8.
                    vTotalGeneral = vTotalSubTotal + vTotalImpuestos - vDescuento + vTotalIEPS

                    ClientForm.objDocumentUI.WriteinHeaderField("TotalSubTotal", Math.Round(vTotalSubTotal, 5).ToString)
                    ClientForm.objDocumentUI.WriteinHeaderField("TotalDescuentos", Math.Round(vDescuento, 5).ToString)
                    ClientForm.objDocumentUI.WriteinHeaderField("TotalImpuestos", Math.Round(vTotalImpuestos, 5).ToString)
                    ClientForm.objDocumentUI.WriteinHeaderField("TotalGeneral", Math.Round(vTotalGeneral, 5).ToString)
                    ClientForm.objDocumentUI.WriteinHeaderField("IEPS", Math.Round(vTotalIEPS, 5).ToString)

                    Dim vTotal, vRetIVA, vRetISR, vRetFlete, vRetIVAXArren, vRetISRxArren, vGrTotal As Double
                    ' TotalGeneral is read back from the header, so it is the rounded value just
                    ' written.
                    vTotal = ClientForm.objDocumentUI.GetFieldValue("TotalGeneral")
                    ' IIf evaluates both branches, but an empty field yields 0 before conversion.
                    vRetIVA = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetIVA")), 0, ClientForm.objDocumentUI.GetFieldValue("RetIVA"))
                    vRetISR = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetISR")), 0, ClientForm.objDocumentUI.GetFieldValue("RetISR"))
                    vRetFlete = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetFlete")), 0, ClientForm.objDocumentUI.GetFieldValue("RetFlete"))
                    vRetIVAXArren = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetIVAxArren")), 0, ClientForm.objDocumentUI.GetFieldValue("RetIVAxArren"))
                    vRetISRxArren = IIf(String.IsNullOrEmpty(ClientForm.objDocumentUI.GetFieldValue("RetISRxArren")), 0, ClientForm.objDocumentUI.GetFieldValue("RetISRxArren"))

                    ' GranTotal is written without the 5-decimal rounding used for the other
                    ' totals.
                    vGrTotal = vTotal - vRetIVA - vRetISR - vRetFlete - vRetIVAXArren - vRetISRxArren
                    ClientForm.objDocumentUI.WriteinHeaderField("GranTotal", vGrTotal.ToString)

                End If
            End If

            Return True

        Catch ex As Exception
            ' After the message the function ends without Return, so it yields False and the edit
            ' is rejected.
            MsgBox($"Inventarios_ValidaTotalesDet. Error : {ex.Message}")
        End Try

    End Function

End Class
