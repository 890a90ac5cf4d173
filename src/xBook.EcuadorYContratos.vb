' Three shared handlers on the partial xBook class react to changes in a document's header fields.
' Each one receives the book and the sender as late-bound objects and reads header values through
' an objDocumentUI instance. It then writes derived values back or switches fields between
' mandatory, optional and read-only. The invoice handler pulls data from the header tables of two
' other books over the system connection, while the contract handlers adjust frequency and price
' fields and compute an amount. Each handler returns True when it finishes normally; an exception
' shows a message box and the handler returns False.
#Region "Imports"

Imports System.Data.SqlClient

Imports LORVAVEX.PROCNASA.CLS

Imports LORVAVEX.MINETRA.xBook.xBook

Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelperParameterCache
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.ControlLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

#End Region

Partial Public Class xBook

#Region "Locaization Events & Custom Callers Methods"

    ' -- (Ecuador - 2020) - Octubre 02 / 2022
    Private Shared Function Ecuador_DatosFacturaManual(Book As Object, sender As Object) As Boolean
        ' Book is an Object, so members such as objDocumentUI are resolved at run time, and a
        ' missing member raises an exception that the Catch below handles.
        Try
            If Book.objDocumentUI IsNot Nothing Then
                Dim oTipoComprobante As String = Book.objDocumentUI.GetFieldValue("TipoComprobante").ToString().Trim()
                Dim oSerie As String = Book.objDocumentUI.GetFieldValue("Serie").ToString().Trim()
                If Not String.IsNullOrEmpty(oTipoComprobante) Then
                    Dim eBookID As String = "ecFacturasManuales"
                    Dim objBook As New CoreFoundation.eBOOK.BusinessLayer.CLS_Book()
                    Dim obook = objBook.GetBook(eBookID)
                    If obook IsNot Nothing Then
                        Dim oQuery As String = "SELECT * FROM " & obook.HeaderTableName
                        ' Every row with NUM_DOC > 0 is read, but only the first row is used. The
                        ' query has no ORDER BY, so the database decides which row that is.
                        Dim odt As DataTable = ExecuteDatatable(oQuery & " WHERE NUM_DOC > 0", SystemConnectionString)
                        If odt IsNot Nothing Then
                            If odt.Rows.Count > 0 Then
                                Dim _Autorizacion As String = ""
                                Dim _Serie As String = ""
                                Dim _Imprenta As String = ""
                                Dim _VigenciaDe As Date
                                Dim _VigenciaHasta As Date
                                Dim _FolioInicial As String = ""
                                Dim _FolioFinal As String = ""
                                ' Implicit String-to-Double conversion: "1" becomes 1 and fills
                                ' the fields. Text that is not numeric throws and ends in the
                                ' Catch.
                                Dim Tipo As Double = oTipoComprobante  ' 1 = Factura, 0 = Pre - Facturas
                                If Tipo = 1 Then
                                    _Autorizacion = odt.Rows(0)("AutorizacionSRI").ToString().Trim()
                                    _Serie = odt.Rows(0)("Serie").ToString().Trim()
                                    _Imprenta = odt.Rows(0)("AutorizacinImpr").ToString().Trim()
                                    ' Assigning the trimmed text to a Date relies on implicit
                                    ' conversion under the current culture, so an empty or
                                    ' unparsable value throws here.
                                    _VigenciaDe = odt.Rows(0)("VigenciaDe").ToString().Trim()
                                    _VigenciaHasta = odt.Rows(0)("VigenciaHasta").ToString().Trim()
                                    _FolioInicial = odt.Rows(0)("FolioInicial").ToString().Trim()
                                    _FolioFinal = odt.Rows(0)("FolioFinal").ToString().Trim()
                                End If
                                ' The header fields are written even when Tipo is not 1. In that
                                ' case they are overwritten with empty strings, and the two date
                                ' fields get the default Date value.
                                Book.objDocumentUI.WriteinHeaderField("AutorizacionManual", _Autorizacion)
                                Book.objDocumentUI.WriteinHeaderField("SerieManual", _Serie)
                                Book.objDocumentUI.WriteinHeaderField("AutImpresorManual", _Imprenta)
                                Book.objDocumentUI.WriteinHeaderField("VigenciaDe", _VigenciaDe)
                                Book.objDocumentUI.WriteinHeaderField("VigenciaHasta", _VigenciaHasta)
                                Book.objDocumentUI.WriteinHeaderField("FolioInicial", _FolioInicial)
                                Book.objDocumentUI.WriteinHeaderField("FolioFinal", _FolioFinal)
                            End If
                        End If
                    Else
                        ' Returning here gives the default False and skips the current-folio
                        ' lookup below.
                        MessageBox.Show("No existe book: [" & eBookID & "], para obtener información de Facturas PreImpresas.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    End If
                    obook = Nothing
                    ' -- Folio Actual
                    eBookID = "ecFact_Folios"
                    obook = objBook.GetBook(eBookID)
                    If obook IsNot Nothing Then
                        Dim oQuery As String = "SELECT * FROM " & obook.HeaderTableName
                        ' Single quotes in the type and series are doubled so that each value
                        ' stays inside its SQL string literal.
                        oQuery &= " WHERE OperationType='" & oTipoComprobante.Replace("'", "''") & "' AND Series='" & oSerie.Replace("'", "''") & "' AND NUM_DOC > 0"
                        Dim odt As DataTable = ExecuteDatatable(oQuery, SystemConnectionString)
                        If odt IsNot Nothing Then
                            If odt.Rows.Count > 0 Then
                                ' NextFolio comes from the first matching row. If no row matches,
                                ' FolioActual keeps whatever it held before.
                                Dim CurrentFolio As String = odt.Rows(0)("NextFolio").ToString().Trim()
                                Book.objDocumentUI.WriteinHeaderField("FolioActual", CurrentFolio)
                            End If
                        End If
                    End If
                    obook = Nothing
                End If
            End If
            ' True is also returned when objDocumentUI is Nothing or TipoComprobante is blank,
            ' because in those cases nothing is changed.
            Return True
        Catch ex As Exception
            ' Control then reaches End Function without a Return, so the caller receives False.
            MessageBox.Show($"Ecuador_DatosFacturaManual: {ex.Message}")
        End Try
    End Function

    Private Shared Function GSM_Contratos_TipoDeRenta(Book As Object, sender As Object) As Boolean
        Try
            ' Unlike the invoice handler, this one reaches the document through
            ' BookHeaderXtraUserControlPrincipal rather than through Book directly.
            If Book.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                Dim oTipoDeRenta As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("TipoDeRenta").ToString().Trim()
                If Not String.IsNullOrEmpty(oTipoDeRenta) Then
                    ' The comparison is exact and case-sensitive. "RF" makes both frequency fields
                    ' optional, read-only and blank. Any other non-blank value makes them
                    ' mandatory and editable but does not restore earlier values.
                    If oTipoDeRenta = "RF" Then
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.ChangeHeaderControlMandatoryProperty("FrecuenciaClcul", False)
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.ChangeHeaderControlMandatoryProperty("FrecuenciaPagoC", False)
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.ChangeHeaderControlReadOnlyProperty("FrecuenciaClcul", True)
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.ChangeHeaderControlReadOnlyProperty("FrecuenciaPagoC", True)
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("FrecuenciaClcul", "")
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("FrecuenciaPagoC", "")
                    Else
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.ChangeHeaderControlMandatoryProperty("FrecuenciaClcul", True)
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.ChangeHeaderControlMandatoryProperty("FrecuenciaPagoC", True)
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.ChangeHeaderControlReadOnlyProperty("FrecuenciaClcul", False)
                        Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.ChangeHeaderControlReadOnlyProperty("FrecuenciaPagoC", False)
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show($"GSM_Contratos_TipoDeRenta: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' The untyped parameters are Object, so all member access below is late-bound.
    ''' </summary>
    Private Shared Function GSM_ContratosRentas_CalculaImporte(ByVal Book, ByVal sender) As Boolean
        Try
            ' The header is the sender's grandparent control, so this handler only works when the
            ' sender sits exactly two levels below an object that exposes objDocumentUI and
            ' BookDataset.
            Dim objHeader = sender.Parent.Parent
            If objHeader IsNot Nothing Then
                ' IIf evaluates both branches, so GetFieldValue runs twice. A blank value yields
                ' 0; any other value is converted to Double, and non-numeric text throws.
                Dim _Cantidad As Double = IIf(objHeader.objDocumentUI.GetFieldValue("Cantidad").ToString().Trim() = "", 0, objHeader.objDocumentUI.GetFieldValue("Cantidad"))
                Dim _PrecioXUnidad As Double = IIf(objHeader.objDocumentUI.GetFieldValue("PrecioXUnidad").ToString().Trim() = "", 0, objHeader.objDocumentUI.GetFieldValue("PrecioXUnidad"))
                Dim _Importe As Double = 0
                Dim _TipoDeCargo As String = objHeader.objDocumentUI.GetFieldValue("TipoDeCargo")
                Dim _TipoDeConcepto As String = objHeader.objDocumentUI.GetFieldValue("TipoDeConcepto")
                Dim _Unidades As String = objHeader.objDocumentUI.GetFieldValue("Unidades")
                ' When Unidades is blank, no field is changed and Importe keeps its current value.
                If _Unidades <> "" Then
                    ' In percentage mode the unit price is locked at 0. Only a FIJO/CUOTA line
                    ' takes a base amount, and any other combination ends with Importe = 0.
                    If _Unidades = "PCTE%" Then
                        objHeader.objDocumentUI.ChangeHeaderControlMandatoryProperty("PrecioXUnidad", False)
                        objHeader.objDocumentUI.ChangeHeaderControlReadOnlyProperty("PrecioXUnidad", True)
                        objHeader.objDocumentUI.WriteinHeaderField("PrecioXUnidad", 0)
                        If _TipoDeCargo = "FIJO" And _TipoDeConcepto = "CUOTA" Then
                            Dim ImporteXUnidad As Double = 0
                            Dim odt As DataTable = objHeader.BookDataset.HeaderTable
                            If odt IsNot Nothing Then
                                ' The base amount is the Importe of the first FIJO/RENTA row in
                                ' the book's header table. A DBNull Importe in that row would fail
                                ' the conversion to Double.
                                Dim oArray() As DataRow = odt.Select("TipoDeCargo='FIJO' AND TipoDeConcepto='RENTA'")
                                If oArray IsNot Nothing Then
                                    If oArray.Length > 0 Then ImporteXUnidad = oArray(0)("Importe")
                                End If
                                objHeader.objDocumentUI.WriteinHeaderField("PrecioXUnidad", ImporteXUnidad)
                                ' The percentage is applied to the RENTA amount. For example,
                                ' Cantidad 10 with a RENTA Importe of 5000 gives 10 * 5000 / 100 =
                                ' 500.
                                _Importe = _Cantidad * ImporteXUnidad / 100
                            End If
                        End If
                    Else
                        objHeader.objDocumentUI.ChangeHeaderControlMandatoryProperty("PrecioXUnidad", True)
                        objHeader.objDocumentUI.ChangeHeaderControlReadOnlyProperty("PrecioXUnidad", False)
                        ' Ordinary units multiply directly: Cantidad 3 at a PrecioXUnidad of 250
                        ' gives an Importe of 750.
                        _Importe = _Cantidad * _PrecioXUnidad
                    End If
                    ' Importe is written in every non-blank Unidades case and is then made
                    ' read-only, so users can only change it through Cantidad, PrecioXUnidad or
                    ' Unidades.
                    objHeader.objDocumentUI.WriteinHeaderField("Importe", _Importe)
                    objHeader.objDocumentUI.ChangeHeaderControlReadOnlyProperty("Importe", True)
                End If
            End If

            ' True is also returned when the sender has no grandparent.
            Return True
        Catch ex As Exception
            ' As in the other handlers, the error is only displayed, and the function returns
            ' False.
            MessageBox.Show($"GSM_ContratosRentas_CalculaImporte: {ex.Message}")
        End Try
    End Function

#End Region

End Class
