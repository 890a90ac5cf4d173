' Field handlers for document screens, each with the same signature: they read values from a
' document's UI object, sometimes look up a database table or an XML file, and write derived
' values back into other fields. Book is typed Object, so every member access on it is bound at
' run time and a missing member fails only when called. Each handler returns True on success; on
' any exception it shows the message and falls out of the Try, so the function returns the Boolean
' default, False. The price-list handlers pair up: one fills the header's ListaDePrecios field,
' and the other reads that field to price the detail line.
Imports LORVAVEX.MINETRA.xBook.Entry
Imports System.Windows.Forms
Imports System.Data
Imports System.Drawing
Imports System.Xml

Imports LORVAVEX.MINETRA.procnasa
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.UTILIDADES
Imports System.ServiceModel
Imports Microsoft.VisualBasic


Partial Public Class xBook

#Region "Methods"


    ''' <summary>
    ''' Sets the detail line's Precio from eProduct, choosing the price column by the header's price
    ''' list: "A" or an empty list uses ValorUnitario, "B" uses PrecioDeVenta2 and "C" uses
    ''' PrecioDeVenta3.
    ''' </summary>
    Private Shared Function Clinica_ListaDePrecio_Polizas(ByVal Book As Object, ByVal sender As Object) As Boolean

        Try

            Dim lstPoliza As String = ""

            Dim ProductNum As String = ""

            Dim Precio As Double = 0

            ' Both UI objects must exist; otherwise ProductNum stays empty and nothing is written.
            If Book.HeaderDetail_Editor.objDocumentUI_Enc IsNot Nothing And Book.HeaderDetail_Editor.objDocumentUI_Det IsNot Nothing Then

                lstPoliza = Book.HeaderDetail_Editor.objDocumentUI_Enc.GetFieldValue("ListaDePrecios").ToString.Trim()

                ProductNum = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("idProducto").ToString.Trim()

            End If

            If Not String.IsNullOrEmpty(ProductNum) Then

                If String.IsNullOrEmpty(lstPoliza) Then

                    lstPoliza = "A"

                End If

                Dim dtResult As DataTable = Nothing

                ' CLng makes the product number numeric before it is joined into the SQL, so a
                ' non-numeric idProducto throws and the handler returns False.
                dtResult = SqlHelper.ExecuteDatatable("SELECT * FROM eProduct WHERE num_doc = " & CLng(ProductNum), CONFIG.SystemConnectionString)

                If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 Then

                    ' Any other list value matches no case, so Precio keeps 0 and 0 is still
                    ' written below. For example, list "D" with a found product sets Precio to 0.
                    Select Case lstPoliza

                        Case "A"

                            ' The trimmed text is converted implicitly to Double using the current
                            ' culture's number format.
                            Precio = dtResult.Rows(0).Item("ValorUnitario").ToString.Trim

                        Case "B"

                            Precio = dtResult.Rows(0).Item("PrecioDeVenta2").ToString.Trim

                        Case "C"

                            Precio = dtResult.Rows(0).Item("PrecioDeVenta3").ToString.Trim

                    End Select

                    Book.HeaderDetail_Editor.objDocumentUI_Det.WriteinHeaderField("Precio", Precio)

                End If

            End If

            Return True
        Catch ex As Exception

            MessageBox.Show(String.Format("Clinica_ListaDePrecio_Polizas: {0}", ex.Message))

        End Try

    End Function

    ''' <summary>
    ''' Fills the header's empty ListaDePrecios from the first dbEnc157 row whose CuentaPaciente
    ''' matches the detail's CveCtaContable. A list that is already set is never overwritten.
    ''' </summary>
    Private Shared Function Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio(ByVal Book As Object, ByVal sender As Object) As Boolean

        Try

            Dim CustomerCode As String = ""

            Dim CustomerAccount As String = ""

            If Book.HeaderDetail_Editor.objDocumentUI_Enc IsNot Nothing Then

                CustomerCode = Book.HeaderDetail_Editor.objDocumentUI_Enc.GetFieldValue("ListaDePrecios").ToString.Trim()

                CustomerAccount = Book.HeaderDetail_Editor.objDocumentUI_Det.GetFieldValue("CveCtaContable").ToString.Trim()

                If String.IsNullOrEmpty(CustomerCode) And Not String.IsNullOrEmpty(CustomerAccount) Then

                    Dim dtResult As DataTable = Nothing

                    ' Doubling each apostrophe keeps an account such as O'Neil inside the SQL
                    ' string literal.
                    dtResult = SqlHelper.ExecuteDatatable("SELECT * FROM dbEnc157 WHERE CuentaPaciente = '" + CustomerAccount.Replace("'", "''") + "'", CONFIG.SystemConnectionString)

                    If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 Then

                        Dim ListaPrecio As String = ""

                        ListaPrecio = dtResult.Rows(0).Item("ListaDePrecios").ToString.Trim

                        Book.HeaderDetail_Editor.objDocumentUI_Enc.WriteinHeaderField("ListaDePrecios", ListaPrecio)

                    End If

                End If

            End If

            Return True
        Catch ex As Exception

            MessageBox.Show(String.Format("Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio: {0}", ex.Message))

        End Try

    End Function

    ''' <summary>
    ''' When dependiente is "N" (either case), the affiliate's own id and name become the
    ''' beneficiary. Any other value, or an empty one, leaves the beneficiary fields as they are.
    ''' </summary>
    Private Shared Function Clinica_DependienteBeneficiario(ByVal Book As Object, ByVal sender As Object) As Boolean

        Try

            If Book.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then

                Dim Dependiente As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("dependiente").ToString.Trim()

                Dim IDAfiliado As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("idAfiliado").ToString.Trim()

                Dim NombreBeneficia As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("NombreAfiliado").ToString.Trim()

                If Not String.IsNullOrEmpty(Dependiente) AndAlso Dependiente.ToUpper = "N" Then

                    Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("IdBeneficiario", IDAfiliado)

                    Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("NombreBeneficia", NombreBeneficia)

                End If

            End If

            Return True
        Catch ex As Exception

            MessageBox.Show(String.Format("Clinica_DependienteBeneficiario: {0}", ex.Message))

        End Try

    End Function

    ''' <summary>
    ''' Writes the whole-year age from FhaNacimiento into Edad. An empty or unparseable date makes
    ''' CDate throw, so nothing is written and False is returned.
    ''' </summary>
    Private Shared Function Clinica_CalcularEdad(ByVal Book As Object, ByVal sender As Object) As Boolean

        Try

            If Book.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                Dim FechaNac As Date = CDate(Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("FhaNacimiento"))
                Dim Edad As Integer

                ' DateDiff with "m" counts calendar month boundaries crossed, and the result
                ' is then truncated to whole years. For example, born 1990-03-15 and checked
                ' on 2024-09-20 gives 414 months, 34.5, and so 34. In the birthday month,
                ' before the birthday, that count is a year ahead and is taken back.
                Edad = CInt(Math.Truncate(DateDiff("m", FechaNac, System.DateTime.Now) / 12))
                If FechaNac.AddYears(Edad) > System.DateTime.Now Then Edad -= 1

                Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField("Edad", Edad)

            End If

            Return True
        Catch ex As Exception

            MessageBox.Show(String.Format("Clinica_CalcularEdad: {0}", ex.Message))

        End Try

    End Function

    ''' <summary>
    ''' Reads numeroAutorizacion from the XML file whose path is in AdjuntarXML and stores it in
    ''' AutorizacionSRI. An empty path does nothing and returns True.
    ''' </summary>
    Private Shared Function Clinica_SINF_ExtraerNumAutorizacionXML(ByVal Book As Object, ByVal sender As Object) As Boolean

        Try

            Dim AdjuntarXML As String = Book.objDocumentUI.GetFieldValue("AdjuntarXML").ToString.Trim()

            If Not String.IsNullOrEmpty(AdjuntarXML) Then

                If Not FileIO.FileSystem.FileExists(AdjuntarXML) Then

                    MessageBox.Show("No existe el archivo: " + AdjuntarXML, "", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ' Exit Function without Return yields False, the same result as a failure.
                    Exit Function

                Else

                    Dim xmlDoc As New XmlDocument()
                    ' With no resolver, the load does not fetch DTDs or external entities that the
                    ' file references.
                    xmlDoc.XmlResolver = Nothing

                    xmlDoc.Load(AdjuntarXML)
                    ' The path is absolute from the document root, so the root element must be
                    ' autorizacion. If the node is missing, SelectSingleNode returns Nothing and
                    ' reading InnerText throws, which is caught below.
                    Dim numeroAutorizacion As String = xmlDoc.DocumentElement.SelectSingleNode("/autorizacion/numeroAutorizacion").InnerText
                    Book.objDocumentUI.WriteinHeaderField("AutorizacionSRI", numeroAutorizacion)

                End If

            End If

            Return True
        Catch ex As Exception

            MessageBox.Show(String.Format("Clinica_SINF_ExtraerNumAutorizacionXML: {0}", ex.Message))

        End Try

    End Function

    ''' <summary>
    ''' Starts SINF.exe on its accounting-entry screen for the document's FolioPoliza, passing the
    ''' current user's credentials. Without a folio, only an information message is shown.
    ''' </summary>
    Private Shared Function Clinica_AccesoDirectoPoliza(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            If Book.objDocumentUI IsNot Nothing Then

                Dim FolioPoliza As String = Book.objDocumentUI.GetFieldValue("FolioPoliza").ToString.Trim()

                If Not String.IsNullOrEmpty(FolioPoliza) Then
                    Dim Comando As String = ""

                    ' The argument order is login, password, the screen name, 1, then the folio.
                    ' The folio is quoted so that spaces or quotes inside it reach the program as
                    ' one argument.
                    Comando = gUsuario.Login + " " + gUsuario.Password + " PANTALLAPOLIZAS 1 " + ArgumentoLineaComando(FolioPoliza)

                    Shell("SINF.exe " + Comando, AppWinStyle.NormalFocus)
                Else
                    MessageBox.Show("No se puede mandar llamar la pantalla de Asientos Contables, sin FolioPoliza asignado.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format("Clinica_AccesoDirectoPoliza: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Wraps a value in double quotes so that a Windows command-line parser reads it back
    ''' unchanged. Backslashes are counted and emitted literally unless a quote follows: before an
    ''' embedded quote they are doubled plus one escaping backslash, and at the end they are doubled
    ''' so the closing quote stays a delimiter. For example, a\"b gives "a\\\"b", C:\x\ gives
    ''' "C:\x\\", and C:\x gives "C:\x".
    ''' </summary>
    Private Shared Function ArgumentoLineaComando(ByVal valor As String) As String
        Dim sb As New System.Text.StringBuilder()
        Dim barras As Integer = 0
        sb.Append(""""c)
        For Each c As Char In valor
            If c = "\"c Then
                barras += 1
            Else
                If c = """"c Then
                    ' Each backslash before the quote is doubled, and one more escapes the quote
                    ' itself.
                    sb.Append("\"c, barras * 2 + 1)
                Else
                    sb.Append("\"c, barras)
                End If
                barras = 0
                sb.Append(c)
            End If
        Next
        sb.Append("\"c, barras * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Looks up the total of the invoice named in NumFactura and writes it to TotalFactura. Only
    ''' ECFACTURA rows with NUM_DOC &gt; 0, ISGENERATED = 1 and AMBIENTE = 2 are matched.
    ''' </summary>
    Private Shared Function Clinica_cxcRetencion_DatosFactura(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            If Book.objDocumentUI IsNot Nothing Then

                Dim NumFactura As String = Book.objDocumentUI.GetFieldValue("NumFactura").ToString.Trim()

                If Not String.IsNullOrEmpty(NumFactura) Then
                    ' Mid is 1-based: characters 1–3, 5–7 and 9–17 are taken, and positions 4 and
                    ' 8 are skipped as separators. For example, 001-002-000000123 gives
                    ' establishment 1, emission point 2 and folio 123.
                    Dim Establecimiento As String = Mid(NumFactura, 1, 3)
                    Dim PuntoEmision As String = Mid(NumFactura, 5, 3)
                    ' Implicit conversion to Long throws on non-digits, and so does CLng below;
                    ' either way the handler returns False.
                    Dim NumDoc As Long = Mid(NumFactura, 9, 9)

                    Dim SQL As String = "SELECT TOT_Importe FROM ECFACTURA "
                    SQL += " WHERE CodigoEstablecimiento= " & CLng(Establecimiento) & " AND CodigoPuntoEmision= " & CLng(PuntoEmision) & " AND Folio=" & NumDoc
                    SQL += " AND NUM_DOC > 0 And ISGENERATED = 1 And AMBIENTE = 2"
                    Dim dtPedido As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
                    ' When no invoice matches, TotalFactura keeps its previous value.
                    If dtPedido IsNot Nothing AndAlso dtPedido.Rows.Count > 0 Then
                        Dim Total As Double = 0
                        Total = CDbl(dtPedido.Rows(0)("TOT_Importe"))

                        Book.objDocumentUI.WriteinHeaderField("TotalFactura", Total)
                    End If

                End If

            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format("Clinica_cxcRetencion_DatosFactura: {0}", ex.Message))
        End Try
    End Function
#End Region

End Class
