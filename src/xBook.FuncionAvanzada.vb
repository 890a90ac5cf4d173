' Runs one of many advanced form functions picked by its name, and reports whether it succeeded.
' The caller passes the book object, the control that fired the event and the function name.
' Funcion_Avanzada_ matches the name against fixed strings and calls the matching shared method.
' Most of these methods get both the book and the sender, while a few get only the sender or
' nothing. Several names share one method, so callers from different setups reach the same logic.
Imports LORVAVEX.MINETRA.xLibrary
Imports LORVAVEX.MINETRA.xLibrary2
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.xBook.xLibrary

Partial Public Class xBook

    ''' <summary>
    ''' Book and sender are typed Object, so each called method must cast them itself; this method
    ''' passes them on unchanged.
    ''' </summary>
    Public Shared Function Funcion_Avanzada_(ByVal Book As Object, ByVal sender As Object, ByVal Funcion As String) As Boolean 'Parametros: sender, ByVal Funcion As String

        Dim Resp1 As Boolean 'Variable que se recibe de la funcion
        ' Starts as True, so a name matching no Case makes the function report success.
        Resp1 = True

        ' gConfig is reloaded from the global configuration on every call, before any case runs,
        ' even when the name matches nothing.
        gConfig = LORVAVEX.PROCNASA.GLOBAL.CONFIG

        ' A name is compared as a whole string, so a suffix or extra spaces in Funcion will match
        ' no Case.
        Select Case Funcion

            ' This test entry takes no arguments, so Book and sender are ignored for this name.
            Case "General_FuncionPrueba1" : Resp1 = General_FuncionPrueba1() 'Activar la funcion
            Case "General_FuncionPrueba2" : Resp1 = General_FuncionPrueba2(sender) 'Activar la funcion con parametros

            Case "DuracionEvento" : Resp1 = DuracionEvento(Book, sender)
            Case "RentaSalon" : Resp1 = RentaSalon(Book, sender)
            Case "EventoDuracPrecio" : Resp1 = EventoDuracPrecio(Book, sender)
            ' Both names run the same method with the same arguments, so a change to
            ' TecmEventoDuracPrecio affects both.
            Case "TecmEventoDuracPrecio", "DorrariaEventoDuracPrecio" : Resp1 = TecmEventoDuracPrecio(Book, sender)
            ' This name runs the plain EventoDuracPrecio, the same method as the entry above, and
            ' not a method of its own.
            Case "CamBanqEventoDuracPrecio" : Resp1 = EventoDuracPrecio(Book, sender)
            Case "VillBanqEventoDuracPrecio" : Resp1 = VillBanqEventoDuracPrecio(Book, sender)

            ' Only the sender is passed here, so this case works on the firing control and does
            ' not touch the book.
            Case "ConvierteAMayusculas" : Resp1 = ConvierteAMayusculas(sender)

            Case "Totales" : Resp1 = Totales(Book, sender)
            Case "Coparmex_NoFacturar", "Aldevia_NoFacturar" : Resp1 = Aldevia_NoFacturar(Book, sender)

            Case "MaxiClean", "ZenreVik" : Resp1 = ZenreVik(Book, sender)

                'Convierte la cantidad con decimales a letras
            Case "TotalAPagarALetra" : Resp1 = TotalAPagarALetra(Book, sender)
            Case "NumeroALetra" : Resp1 = NumeroALetra(Book, sender)

            Case "AutoExpress_ObtenPaisEstadoDePrefactura", "NorvoVia_ObtenPaisEstadoDePrefactura" : Resp1 = ObtenPaisEstadoDePrefactura(Book, sender)

            Case "ObtenerCuentasReferenciadas" : Resp1 = ObtenerCuentasReferenciadas(Book, sender)

            Case "GetProjectOrderDescription" : Resp1 = GetProjectOrderDescription(Book, sender)

            Case "cxcObtenerFacturasDelCliente" : Resp1 = cxcObtenerFacturasDelCliente(Book, sender)

            Case "MinetraMatricula" : Resp1 = MinetraMatricula(Book, sender)

            Case "Inventarios_ValidaEntradaTraspaso" : Resp1 = Inventarios_ValidaEntradaTraspaso(Book, sender)

            Case "SINF_CategoriaCuenta" : Resp1 = SINF_CategoriaCuenta(Book, sender)
            Case "SINF_CveBusqueda2" : Resp1 = SINF_CveBusqueda2(Book, sender)
            Case "SINF_MuestraPagosAfacturas" : Resp1 = SINF_MuestraPagosAfacturas(Book, sender)

            Case "Clinica_ListaDePrecio" : Resp1 = Clinica_ListaDePrecio(Book, sender)
            Case "Clinica_ListaDePrecio_Polizas" : Resp1 = Clinica_ListaDePrecio_Polizas(Book, sender)
            Case "Clinica_DependienteBeneficiario" : Resp1 = Clinica_DependienteBeneficiario(Book, sender)
            Case "Clinica_CalcularEdad" : Resp1 = Clinica_CalcularEdad(Book, sender)

            Case "Clinica_SINF_ExtraerNumAutorizacionXML" : Resp1 = Clinica_SINF_ExtraerNumAutorizacionXML(Book, sender)

            Case "Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio" : Resp1 = Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio(Book, sender)

            Case "Clinica_AccesoDirectoPoliza" : Resp1 = Clinica_AccesoDirectoPoliza(Book, sender)

            Case "Clinica_cxcRetencion_DatosFactura" : Resp1 = Clinica_cxcRetencion_DatosFactura(Book, sender)

            Case "Ecuador_DatosFacturaManual" : Resp1 = Ecuador_DatosFacturaManual(Book, sender)

            Case "GSM_Contratos_TipoDeRenta" : Resp1 = GSM_Contratos_TipoDeRenta(Book, sender)
            Case "GSM_ContratosRentas_CalculaImporte" : Resp1 = GSM_ContratosRentas_CalculaImporte(Book, sender)
            Case "GSM_VentasRentaVariable_PeriodoMoneda" : Resp1 = GSM_VentasRentaVariable_PeriodoMoneda(Book, sender)

            Case "Habilitar_Deshabilitar_Campos" : Resp1 = HabilitarDeshabilitarCampos(Book, sender)

            ' The name "Regex" calls Regex_, and only the sender is passed.
            Case "Regex" : Resp1 = Regex_(sender)

        End Select

        ' The result is the called method's Boolean unchanged; no error from it is caught here.
        Return Resp1

    End Function

End Class
