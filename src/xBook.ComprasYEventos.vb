Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class xBook

#Region "Validaciones"

    ''' <summary>
    ''' Regla de prueba: muestra la fecha del campo y la acepta.
    ''' </summary>
    Private Shared Function PRUEBA_ObtenerFecha(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            MsgBox("La fecha del campo es: " & CType(sender.dtpField, DateTimePicker).Value.ToString("dd/MM/yyyy"))
            Return True
        Catch ex As Exception
            MessageBox.Show("Error en la función PRUEBA_ObtenerFecha: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Recalcula los totales del encabezado de compras según el tipo de descuento y de IVA,
    ''' con los campos que usa Compras_ValidaTotalesDet.
    ''' </summary>
    Private Shared Function Compras_ValidaTotalesEnc(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try
            ' Los importes se leen en la cultura actual, como los escribe Compras_ValidaTotalesDet;
            ' uno vacío o ilegible cuenta como 0.
            Dim Importe = Function(Campo As String) As Double
                              Dim Valor As Double = 0
                              Double.TryParse(Convert.ToString(ClientForm.objDocumentUI.GetFieldValue(Campo)).Trim, Valor)
                              Return Valor
                          End Function
            Dim Subtotal As Double = Importe("TotalSubTotal")
            Dim PorcIVA As Double = Importe("PorcTotalIVA")
            Dim TotalIVA As Double = Importe("TotalIVA")
            Dim IEPS As Double = Importe("IEPS")
            Dim Descuento As Double = Importe("Descuento")
            Dim TipodeIVA As String = ClientForm.objDocumentUI.GetFieldValue("TipodeIVA").ToString.Trim
            Dim ImporteDesc As Double = 0

            Select Case ClientForm.objDocumentUI.GetFieldValue("TipoDescuento").ToString.Trim
                Case "1" : ImporteDesc = Subtotal * (Descuento / 100)
                Case "2" : ImporteDesc = Descuento
            End Select

            If TipodeIVA = "1" Then
                TotalIVA = (Subtotal - ImporteDesc) * (PorcIVA / 100)
                ClientForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("TotalIVA", True)
            ElseIf TipodeIVA = "3" Then
                ClientForm.objDocumentUI.ChangeHeaderControlReadOnlyProperty("TotalIVA", False)
            End If

            Dim TotalGeneral As Double = Math.Round(Subtotal + TotalIVA - ImporteDesc + IEPS, 5)
            ClientForm.objDocumentUI.WriteinHeaderField("TotalDescuentos", Math.Round(ImporteDesc, 5).ToString)
            ClientForm.objDocumentUI.WriteinHeaderField("TotalIVA", Math.Round(TotalIVA, 5).ToString)
            ClientForm.objDocumentUI.WriteinHeaderField("TotalGeneral", TotalGeneral.ToString)

            For Each Retencion As String In {"RetIVA", "RetISR", "RetFlete", "RetIVAxArren", "RetISRxArren"}
                TotalGeneral -= Importe(Retencion)
            Next
            ClientForm.objDocumentUI.WriteinHeaderField("GranTotal", TotalGeneral.ToString)
            Return True
        Catch ex As Exception
            MsgBox(String.Format("Compras_ValidaTotalesEnc. Error : {0}", ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Trae del book eSupplier el porcentaje de IVA configurado al proveedor y lo escribe en
    ''' PorcTotalIVA. Un proveedor sin porcentaje deja el campo como está.
    ''' </summary>
    Private Shared Function Compras_ValidaProveedor(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try
            Dim ClaveProveedor As String = ClientForm.objDocumentUI.GetFieldValue("ClaveProveedor").ToString.Trim
            If ClaveProveedor = String.Empty Then Return True
            Dim PorcIVA = PorcIVAProveedor(ClaveProveedor)
            If PorcIVA Is Nothing Then Return False
            If Not IsDBNull(PorcIVA) Then ClientForm.objDocumentUI.WriteinHeaderField("PorcTotalIVA", PorcIVA.ToString)
            Return True
        Catch ex As Exception
            MsgBox(String.Format("Compras_ValidaProveedor. Error : {0}", ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' El PorcIVA del proveedor guardado en el book eSupplier cuyo RFC es ClaveProveedor. Sin
    ''' proveedor avisa "No existe el proveedor ..." y devuelve Nothing.
    ''' </summary>
    Private Shared Function PorcIVAProveedor(ByVal ClaveProveedor As String) As Object
        Dim Tabla As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName("eSupplier")
        Dim PorcIVA = SqlHelper.ExecuteScalar("SELECT PorcIVA FROM " & Tabla & " WHERE RFC = @RFC AND NUM_DOC > 0", CONFIG.SystemConnectionString, New SqlParameter("@RFC", ClaveProveedor))
        If PorcIVA Is Nothing Then MessageBox.Show("No existe el proveedor " & ClaveProveedor, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return PorcIVA
    End Function

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Controles de campo del encabezado (hijos directos de cada pestaña cuyo tipo base es
    ''' CTRL_BASE), por nombre de campo en mayúsculas, como los busca DuracionEvento.
    ''' </summary>
    Private Shared Function CamposEvento(ByVal Book As Object) As Dictionary(Of String, Object)
        Dim Campos As New Dictionary(Of String, Object)
        For Each objPage In Book.tbcEncabezado.tabpages
            For Each objCtrl In objPage.Controls
                If objCtrl.GetType.BaseType.Name.ToString.Trim = "CTRL_BASE" Then Campos(objCtrl.field.fieldname.trim.toupper) = objCtrl
            Next
        Next
        Return Campos
    End Function

    ''' <summary>
    ''' Renta del salón: DURACION (horas) por PRECIOHORA, escrita en RENTASALON.
    ''' </summary>
    Public Shared Function RentaSalon(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            Dim Campos = CamposEvento(Book)
            If Campos.ContainsKey("RENTASALON") Then
                Campos("RENTASALON").Editor.Text = (Val(Campos("DURACION").Editor.Text) * Val(Campos("PRECIOHORA").Editor.Text)).ToString
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("Error en funcion RentaSalon: " + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Totales del evento: RENTASALON más SERVICIOS es el SUBTOTAL; IVA es PORCIVA por ciento
    ''' del SUBTOTAL; TOTAL es SUBTOTAL más IVA.
    ''' </summary>
    Public Shared Function Totales(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            Dim Campos = CamposEvento(Book)
            Dim Importe = Function(Nombre As String) If(Campos.ContainsKey(Nombre), Val(Campos(Nombre).Editor.Text), 0)
            Dim SubTotal As Double = Importe("RENTASALON") + Importe("SERVICIOS")
            Dim IVA As Double = Math.Round(SubTotal * Importe("PORCIVA") / 100, 2)
            If Campos.ContainsKey("SUBTOTAL") Then Campos("SUBTOTAL").Editor.Text = SubTotal.ToString
            If Campos.ContainsKey("IVA") Then Campos("IVA").Editor.Text = IVA.ToString
            If Campos.ContainsKey("TOTAL") Then Campos("TOTAL").Editor.Text = (SubTotal + IVA).ToString
            Return True
        Catch ex As Exception
            MessageBox.Show("Error en funcion Totales: " + ex.Message)
            Return False
        End Try
    End Function

    Public Shared Function TecmEventoDuracPrecio(ByVal Book As Object, ByVal sender As Object) As Boolean
        Return TecmDuracionEvento(Book, sender) And RentaSalon(Book, sender) And Totales(Book, sender)
    End Function

#End Region

End Class
