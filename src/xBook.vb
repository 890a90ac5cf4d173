' Routes a validation request, named by a string key, to one of the class's validator functions
' and hands back that function's Boolean verdict. Validacion_Avanzada_ is the single entry point:
' the caller supplies the book object, the object that raised the check as sender, and the key.
' The Select Case compares the key against fixed literals and forwards sender, and in most cases
' Book too, to the matching function. The dispatcher itself keeps no state between calls. A key
' that matches no Case falls through and yields True, so a misspelled key lets the value pass.
Partial Public Class xBook

    Private Const debugMode As Boolean = False

    ''' <summary>
    ''' Book and sender are passed through untouched as Object, and the dispatcher checks neither
    ''' for Nothing. Any such handling rests with the validator that is chosen. Validacion is used
    ''' only to pick the Case and is never forwarded.
    ''' </summary>
    Public Shared Function Validacion_Avanzada_(ByVal Book As Object, ByVal sender As Object, ByVal Validacion As String) As Boolean

        ' Starts as True so that an unrecognised key returns True. Nothing or an empty string,
        ' which VB compares as an empty string, also matches no Case and returns True. For
        ' example, a key such as "Compras_Validar" returns True without any validator running.
        Dim Response As Boolean = True

        ''**************************************************************************************************************************************
        ''* 22/06/2018
        ''*  añadí la función GSM_Contratos_ValidaConceptos al select case
        ''**************************************************************************************************************************************

        Select Case Validacion
            ' General_Prueba1 is the only validator called with no arguments, so its outcome
            ' cannot depend on Book or sender.
            Case "General_Prueba1"
                Response = General_Prueba1()

            ' This General_ check and the two after it receive only sender, so they see the
            ' triggering object but not the book.
            Case "General_Prueba2"
                Response = General_Prueba2(sender)

            Case "General_Email"
                Response = General_Email(sender)

            Case "General_RFC"
                Response = General_RFC(sender)

            ' Unlike the General_ checks around it, PersonaFisica_RFC also receives Book.
            Case "PersonaFisica_RFC"
                Response = PersonaFisica_RFC(Book, sender)

            ' This check goes back to receiving only sender, like the General_ group.
            Case "PersonaFisica_RFCGuion"
                Response = PersonaFisica_RFCGuion(sender)

            ' The key carries an accented ó, while the called function's name does not. Callers
            ' must send the accented spelling, because "Banquetes_Ocupacion" without it reaches no
            ' Case and returns True.
            Case "Banquetes_Ocupación"
                Response = Banquetes_Ocupacion(Book, sender)

            Case "Aldevia_RazonSocial"
                Response = Aldevia_RazonSocial(Book, sender)

            ' From here on, every Case forwards both Book and sender. Each key matches its
            ' function's name exactly, so the key string and the method name change together.
            Case "Inventarios_ValidaClave"
                Response = Inventarios_ValidaClave(Book, sender)

            Case "Inventarios_ValidaPrecioU"
                Response = Inventarios_ValidaPrecioU(Book, sender)

            Case "Inventarios_ValidaTotalesDet"
                Response = Inventarios_ValidaTotalesDet(Book, sender)

            Case "Inventarios_ValidaTotalesEnc"
                Response = Inventarios_ValidaTotalesEnc(Book, sender)

            Case "Inventarios_ValidaDocEntrada"
                Response = Inventarios_ValidaDocEntrada(Book, sender)

            Case "Inventarios_ValidaDocDevolucion"
                Response = Inventarios_ValidaDocDevolucion(Book, sender)

            Case "Inventarios_ValidaClaveInvFisico"
                Response = Inventarios_ValidaClaveInvFisico(Book, sender)

            Case "Inventarios_ValidaProveedor"
                Response = Inventarios_ValidaProveedor(Book, sender)

            Case "Inventarios_ValidaClaveTraspaso"
                Response = Inventarios_ValidaClaveTraspaso(Book, sender)

            Case "Inventarios_ValidaUnidadTraspaso"
                Response = Inventarios_ValidaUnidadTraspaso(Book, sender)

            Case "Inventarios_ValidaClaveRequisicion"
                Response = Inventarios_ValidaClaveRequisicion(Book, sender)

            Case "Inventarios_ValidarFacturaXProveedor"
                Response = Inventarios_ValidarFacturaXProveedor(Book, sender)

            Case "Inventarios_ValidaEstatusDocumento"
                Response = Inventarios_ValidaEstatusDocumento(Book, sender)

            Case "Promovamos_ValidaProducto"
                Response = Promovamos_ValidaProducto(Book, sender)

            Case "SINF_Valida_CuentaDepto"
                Response = SINF_Valida_CuentaDepto(Book, sender)

            Case "SistContablesValidaCuentaDepto"
                Response = SistContablesValidaCuentaDepto(Book, sender)

            Case "SINF_Valida_PresupuestoCaptura"
                Response = SINF_Valida_PresupuestoCaptura(Book, sender)

            Case "eFact_ValidaSerieFacturas"
                Response = eFact_ValidaSerieFacturas(Book, sender)

            Case "eFact_ValidaIDAlmacen"
                Response = eFact_ValidaIDAlmacen(Book, sender)

            Case "Inventarios_ValidarNombreArticulo"
                Response = Inventarios_ValidarNombreArticulo(Book, sender)

            Case "Inventarios_ValidarClaveArticulo"
                Response = Inventarios_ValidarClaveArticulo(Book, sender)

            ' This key is routed like every other one and is reachable by any caller that sends
            ' this exact string.
            Case "PRUEBA_ObtenerFecha"
                Response = PRUEBA_ObtenerFecha(Book, sender)

            Case "Compras_ValidaClave"
                Response = Compras_ValidaClave(Book, sender)

            Case "Compras_ValidaPrecioU"
                Response = Compras_ValidaPrecioU(Book, sender)

            Case "Compras_ValidaTotalesDet"
                Response = Compras_ValidaTotalesDet(Book, sender)

            Case "Compras_ValidaTotalesEnc"
                Response = Compras_ValidaTotalesEnc(Book, sender)

            Case "Compras_ValidaProveedor"
                Response = Compras_ValidaProveedor(Book, sender)

            Case "Compras_ValidaOrdenCompra"
                Response = Compras_ValidaOrdenCompra(Book, sender)

            Case "Compras_ValidaCantidad"
                Response = Compras_ValidaCantidad(Book, sender)

            Case "Garberex_BuscaFactura"
                Response = Garberex_BuscaFactura(Book, sender)

            Case "Garberex_BuscaFactura_Det"
                Response = Garberex_BuscaFactura_Det(Book, sender)

            Case "Garberex_ValidaEditable_Det"
                Response = Garberex_ValidaEditable_Det(Book, sender)

            Case "Sinf_FormatoDecimal"
                Response = Sinf_FormatoDecimal(Book, sender)

            Case "Compras_ValidaCantidadASurtir"
                Response = Compras_ValidaCantidadASurtir(Book, sender)

            Case "Compras_ValidaCantidadAComprar"
                Response = Compras_ValidaCantidadAComprar(Book, sender)

            Case "Compras_ValidaCantAutCompra"
                Response = Compras_ValidaCantAutCompra(Book, sender)

            Case "Compras_ValidaFolioProv"
                Response = Compras_ValidaFolioProv(Book, sender)

            Case "Compras_ValidaClaveDepartamento"
                Response = Compras_ValidaClaveDepartamento(Book, sender)

            Case "Clinica_RUC_validaSRI"
                Response = Clinica_RUC_validaSRI(Book, sender)

            Case "Clinica_cedula_validaSRI"
                Response = Clinica_cedula_validaSRI(Book, sender)

            Case "Clinica_pasaporte_validaSRI"
                Response = Clinica_pasaporte_validaSRI(Book, sender)

            Case "Clinica_ValidaFacturaProveedor"
                Response = Clinica_ValidaFacturaProveedor(Book, sender)

            Case "Clinica_ValidaRetencionProveedor"
                Response = Clinica_ValidaRetencionProveedor(Book, sender)

            Case "Facturak_ValidaSucursalXUsuario"
                Response = Facturak_ValidaSucursalXUsuario(Book, sender)

            Case "Clinica_RegistroCivil_ValidaCedula"
                Response = Clinica_RegistroCivil_ValidaCedula(Book, sender)

            ' This is the last Case. A new validator key must be added as another Case here,
            ' otherwise its name falls through to the default True.
            Case "GSM_Contratos_ValidaConceptos"
                Response = GSM_Contratos_ValidaConceptos(Book, sender)
        End Select

        ' Returns either the chosen validator's result or the initial True when no Case matched.
        ' The value is not altered after dispatch.
        Return Response

    End Function

End Class
