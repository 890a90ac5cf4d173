' Checks identifiers and supplier invoice data typed into a document header. Each function reads
' fields through the late-bound Book object, shows a message box on the first rule that fails and
' returns False, and otherwise returns True. The identifier checks key on the TipoIdentificacion
' field: code 04 requires a RUC, 05 a cédula and 06 a passport. The RUC check hands its digits to
' one of three check-digit routines chosen by the third digit, and the cédula routine is shared
' with the standalone cédula check. The invoice check looks in the database for another document
' with the same supplier and invoice number, then tests the number and date against the supplier's
' folio and expiry ranges.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.Utils

Partial Public Class xBook


#Region "Clinica RUC, Pasaporte, ValidaFacturaProveedor"
    ''' <summary>
    ''' Returns True in three cases: there is no document UI, the RUC is blank and the type is not
    ''' 04, or a 13-digit RUC passes the check that matches its third digit. Book is late bound, so
    ''' a missing member raises at run time and lands in the Catch.
    ''' </summary>
    Private Shared Function Clinica_RUC_validaSRI(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            If Book.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                Dim RUCcapturado As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("RUC").ToString.Trim
                Dim TipoIdentificacion As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("TipoIdentificacion").ToString.Trim
                ' A blank RUC only fails for type 04. With any other type an empty RUC is accepted
                ' and all the checks below are skipped.
                If (Not String.IsNullOrEmpty(TipoIdentificacion) AndAlso TipoIdentificacion = "04") AndAlso String.IsNullOrEmpty(RUCcapturado) Then
                    MessageBox.Show("Tipo de Identificación 04, debe capturar el RUC; favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                Else
                    If Not String.IsNullOrEmpty(RUCcapturado) Then
                        If Not IsNumeric(RUCcapturado) Then
                            MessageBox.Show("El RUC capturado debe ser solo dígitos, no permite letras.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If
                        ' Length is tested after IsNumeric, so a numeric value of the wrong length
                        ' fails here with its own message rather than as non-numeric.
                        If RUCcapturado.Trim.Length <> 13 Then
                            MessageBox.Show("La longitud del RUC debe ser 13 dígitos.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If

                        Dim terceraPosicion As String = ""

                        ' terceraPosicion is a one-character string. Comparing it with the number
                        ' 6 converts it to a number, so "0" to "5" take the natural-person branch.
                        terceraPosicion = Mid(RUCcapturado, 3, 1)
                        If terceraPosicion < 6 Then
                            ' Only the first ten digits go to the cédula routine, so the last
                            ' three characters of a natural-person RUC are checked only for being
                            ' numeric and part of the length.
                            If Not validacionSRI_Cedula(Mid(RUCcapturado, 1, 10)) Then
                                MessageBox.Show("El RUC ingresado NO es válido, según algoritmo SRI, Persona Natural.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Return False
                            End If
                        End If
                        ' "6" and "9" each have their own modulo-11 routine. Digits 0 to 5 were
                        ' handled above and match no case here.
                        Select Case terceraPosicion
                            Case "6"
                                If Not validacionSRI_RUC_digito6(RUCcapturado) Then
                                    MessageBox.Show("El RUC ingresado NO es válido, según algoritmo SRI, Empresa Pública.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Return False
                                End If
                            Case "9"
                                If Not validacionSRI_RUC_digito9(RUCcapturado) Then
                                    MessageBox.Show("El RUC ingresado NO es válido, según algoritmo SRI, Empresa Privada.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Return False
                                End If
                        End Select
                        ' This leaves third digits 7 and 8, which match none of the branches
                        ' above. For 0 to 6 and 9, a failing check has already returned.
                        If Not (terceraPosicion < 6 Or terceraPosicion = 6 Or terceraPosicion = 9) Then
                            MessageBox.Show("El RUC ingresado no tiene un 0-5, 6 o 9 en el tercer dígito. Favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If
                    End If
                End If
            End If
            ' Reached when every applicable check passed or no document UI is loaded.
            Return True
        Catch ex As System.Exception
            MsgBox("Clinica_RUC_validaSRI: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' validacionSRI_RUC_digito6
    ''' </summary>
    ''' <param name="RUCcapturado">CadenaRUC</param>
    Private Shared Function validacionSRI_RUC_digito6(ByVal RUCcapturado As String) As Boolean
        Try
            Dim primDig As Integer
            Dim segundoDig As Integer
            Dim terceroDig As Integer
            Dim cuartoDig As Integer
            Dim quintoDig As Integer
            Dim sextoDig As Integer
            Dim septimoDig As Integer
            Dim octavoDig As Integer
            Dim noveDig As Integer

            Dim Resta As Integer
            Dim CalculoMult As Integer

            ' Weights 3,2,7,6,5,4,3,2 apply to the first eight digits. The ninth digit is the
            ' check digit, and later positions are not read. Each Mid result is a string that the
            ' multiplication converts to a number.
            primDig = Mid(RUCcapturado, 1, 1) * 3
            segundoDig = Mid(RUCcapturado, 2, 1) * 2
            terceroDig = Mid(RUCcapturado, 3, 1) * 7
            cuartoDig = Mid(RUCcapturado, 4, 1) * 6
            quintoDig = Mid(RUCcapturado, 5, 1) * 5
            sextoDig = Mid(RUCcapturado, 6, 1) * 4
            septimoDig = Mid(RUCcapturado, 7, 1) * 3
            octavoDig = Mid(RUCcapturado, 8, 1) * 2
            noveDig = CInt(Mid(RUCcapturado, 9, 1))

            ' Example: a weighted sum of 50 gives 50 Mod 11 = 6 and 11 - 6 = 5, so the ninth digit
            ' must be 5. A sum of 55 gives remainder 0 and Resta 11, which becomes 0. A remainder
            ' of 1 yields 10, which no single digit can equal, so that number returns False.
            CalculoMult = (primDig + segundoDig + terceroDig + cuartoDig + quintoDig + sextoDig + septimoDig + octavoDig) Mod 11
            Resta = 11 - CalculoMult
            If Resta = 11 Then
                Resta = 0
            End If

            If noveDig = Resta Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Exception
            ' After the message, the function falls through and returns False, the Boolean
            ' default.
            MsgBox("validacionSRI_RUC_digito6: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' validacionSRI_RUC_digito9
    ''' </summary>
    ''' <param name="RUCcapturado">CadenaRUC</param>
    Private Shared Function validacionSRI_RUC_digito9(ByVal RUCcapturado As String) As Boolean
        Try
            Dim primDig As Integer
            Dim segundoDig As Integer
            Dim terceroDig As Integer
            Dim cuartoDig As Integer
            Dim quintoDig As Integer
            Dim sextoDig As Integer
            Dim septimoDig As Integer
            Dim octavoDig As Integer
            Dim noveDig As Integer
            Dim decimoDig As Integer

            Dim Resta As Integer
            Dim CalculoMult As Integer

            ' Same scheme as the "6" routine, but with weights 4,3,2,7,6,5,4,3,2 over the first
            ' nine digits and the tenth digit as check digit.
            primDig = Mid(RUCcapturado, 1, 1) * 4
            segundoDig = Mid(RUCcapturado, 2, 1) * 3
            terceroDig = Mid(RUCcapturado, 3, 1) * 2
            cuartoDig = Mid(RUCcapturado, 4, 1) * 7
            quintoDig = Mid(RUCcapturado, 5, 1) * 6
            sextoDig = Mid(RUCcapturado, 6, 1) * 5
            septimoDig = Mid(RUCcapturado, 7, 1) * 4
            octavoDig = Mid(RUCcapturado, 8, 1) * 3
            noveDig = Mid(RUCcapturado, 9, 1) * 2
            decimoDig = CInt(Mid(RUCcapturado, 10, 1))

            ' Example: a weighted sum of 98 gives 98 Mod 11 = 10 and Resta 1, so the tenth digit
            ' must be 1. A sum of 100 gives remainder 1 and Resta 10, which no digit matches.
            CalculoMult = (primDig + segundoDig + terceroDig + cuartoDig + quintoDig + sextoDig + septimoDig + octavoDig + noveDig) Mod 11
            Resta = 11 - CalculoMult
            If Resta = 11 Then
                Resta = 0
            End If

            If decimoDig = Resta Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Exception
            ' On an exception the function returns False after the message.
            MsgBox("validacionSRI_RUC_digito9: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the RUC check for type code 05 and the "cedula" field. It requires exactly ten
    ''' numeric characters before the shared check-digit routine runs. A blank cédula with any other
    ''' type passes.
    ''' </summary>
    Private Shared Function Clinica_cedula_validaSRI(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            If Book.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                Dim Cedulacapturada As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("cedula").ToString.Trim
                Dim TipoIdentificacion As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("TipoIdentificacion").ToString.Trim
                If (Not String.IsNullOrEmpty(TipoIdentificacion) AndAlso TipoIdentificacion = "05") AndAlso String.IsNullOrEmpty(Cedulacapturada) Then
                    MessageBox.Show("Tipo de Identificación 05, debe capturar la cédula; favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                Else
                    If Not String.IsNullOrEmpty(Cedulacapturada) Then
                        If Not IsNumeric(Cedulacapturada) Then
                            MessageBox.Show("La Cédula capturada debe ser solo dígitos, no permite letras.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If
                        If Cedulacapturada.Trim.Length <> 10 Then
                            MessageBox.Show("La longitud de la Cédula debe ser 10 dígitos.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If
                        If Not validacionSRI_Cedula(Cedulacapturada) Then
                            MessageBox.Show("La Cédula ingresada NO es válida, según algoritmo SRI.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If
                    End If

                End If
            End If
            ' Reached when the cédula is blank and not required, passes every check, or no
            ' document UI exists.
            Return True
        Catch ex As System.Exception
            MsgBox("Clinica_cedula_validaSRI: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only for a ten-character string whose first two digits fall in the allowed
    ''' range and whose tenth digit equals the computed check digit. The result is assigned to the
    ''' function name, and on an exception the Boolean default False comes back.
    ''' </summary>
    Private Shared Function validacionSRI_Cedula(ByVal NumCedula As String) As Boolean
        Try
            Dim suma As Integer
            Dim par As Integer
            Dim digito As Integer
            Dim pos As Integer
            Dim Total As Integer
            Dim resu As Integer
            Dim modulo As Integer

            If Len(Trim(NumCedula)) = 10 Then
                modulo = Val(Mid(NumCedula, 1, 2))
                suma = 0
                par = 0

                ' The first two digits must be a province, a number from 1 to 24; 00 and anything
                ' from 25 up is rejected before the digit sum is taken.
                If modulo > 0 And modulo < 25 Then
                    pos = 1
                    ' Odd positions 1, 3, 5, 7 and 9 are doubled, and 9 is subtracted from any
                    ' product above 9. For example, digit 7 gives 14, then 5.
                    Do While pos <= 9
                        digito = CInt(Val(Mid(NumCedula, pos, 1))) * 2

                        If digito > 9 Then
                            digito = digito - 9
                        End If
                        suma = suma + digito
                        pos = pos + 2
                    Loop

                    pos = 2
                    ' Even positions 2, 4, 6 and 8 are added without doubling. Position 10 is the
                    ' check digit and stays out of the sum.
                    Do While pos <= 8
                        par = par + Val(Mid(NumCedula, pos, 1))
                        pos = pos + 2
                    Loop

                    Total = suma + par
                    ' Gives the distance from Total up to the next multiple of ten. Total 27 gives
                    ' 20 + 10 - 27 = 3. Total 30 gives 10, which becomes 0 below.
                    resu = Fix(Total / 10) * 10 + 10 - Total

                    If resu = 10 Then
                        resu = 0
                    End If
                    If resu = Val(Mid(NumCedula, 10, 1)) Then
                        validacionSRI_Cedula = True
                    Else
                        validacionSRI_Cedula = False
                    End If
                Else
                    validacionSRI_Cedula = False
                End If
            Else
                validacionSRI_Cedula = False
            End If

        Catch ex As System.Exception
            MsgBox("validacionSRI_RUC_Cedula: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only enforces presence: type 06 with an empty Pasaporte field fails. Any non-empty value is
    ''' accepted without a format check.
    ''' </summary>
    Private Shared Function Clinica_pasaporte_validaSRI(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            If Book.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                Dim capturado As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("Pasaporte").ToString.Trim
                Dim TipoIdentificacion As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("TipoIdentificacion").ToString.Trim
                If (Not String.IsNullOrEmpty(TipoIdentificacion) AndAlso TipoIdentificacion = "06") AndAlso String.IsNullOrEmpty(capturado) Then
                    MessageBox.Show("Tipo de Identificación 06, debe capturar el Pasaporte; favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            End If
            Return True
        Catch ex As System.Exception
            MsgBox("Clinica_pasaporte_validaSRI: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads Book.objDocumentUI directly, unlike the identifier checks, which go through
    ''' BookHeaderXtraUserControlPrincipal. It makes two independent passes, first for a duplicate
    ''' invoice and then for the folio and date ranges. The first rule that fails returns False.
    ''' </summary>
    Private Shared Function Clinica_ValidaFacturaProveedor(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            If Book.objDocumentUI IsNot Nothing Then
                ' The current document number is compared with the stored one, so reopening the
                ' same document does not report its own invoice as a duplicate.
                Dim Num_Doc As String = Book.txtnumdoc.text.trim
                Dim IdProvee As String = Book.objDocumentUI.GetFieldValue("IdProveedor").ToString.Trim
                Dim NumFactura As String = Book.objDocumentUI.GetFieldValue("NumFactura").ToString.Trim
                If IdProvee <> "" And NumFactura <> "" Then
                    Dim dtFacturaXProveedor As DataTable = Nothing
                    ' Single quotes in both values are doubled so they stay inside their quoted
                    ' SQL literals. The num_Doc>0 condition limits matches to rows with a positive
                    ' document number.
                    dtFacturaXProveedor = SqlHelper.ExecuteDatatable("SELECT num_Doc FROM dbEnc334 WHERE IdProveedor= '" & IdProvee.Replace("'", "''") & "' AND NumFactura='" & NumFactura.Replace("'", "''") & "' AND num_Doc>0", CONFIG.SystemConnectionString)
                    If Not dtFacturaXProveedor Is Nothing AndAlso dtFacturaXProveedor.Rows.Count > 0 Then
                        ' Only the first returned row is compared. If it belongs to another
                        ' document, the invoice field is cleared so the user must enter a new
                        ' number.
                        Dim NumDocFactura As String = dtFacturaXProveedor.Rows(0).Item("num_Doc").ToString.Trim
                        If Num_Doc <> NumDocFactura Then
                            MessageBox.Show("La Factura [#" & NumFactura & "], del proveedor IdProveedor[#" & IdProvee & "]; ya ha sido capturada en el Documento " & NumDocFactura, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Book.objDocumentUI.WriteinHeaderField("NumFactura", "")
                            Return False
                        End If
                    End If
                End If
            End If

            '---------2022-11-02 Agregan validación Facturas Proveedores (153)
            If Book.objDocumentUI IsNot Nothing Then
                Dim NumFactura As String = Book.objDocumentUI.GetFieldValue("NumFactura").ToString.Trim
                Dim FechaFactura As String = Book.objDocumentUI.GetFieldValue("FechaFactura").ToString.Trim
                ' The range checks run only when both the invoice number and its date are filled
                ' in.
                If NumFactura <> "" And Not String.IsNullOrEmpty(FechaFactura) Then
                    ' Assigning field text to Integer and Date variables converts it at run time.
                    ' Text that can't be converted throws and ends in the Catch, which returns
                    ' False.
                    Dim FolioIni As Integer = Book.objDocumentUI.GetFieldValue("FolioIni").ToString.Trim
                    Dim FolioFin As Integer = Book.objDocumentUI.GetFieldValue("FolioFin").ToString.Trim
                    Dim caducidadIni As Date = Book.objDocumentUI.GetFieldValue("caducidadIni").ToString.Trim
                    Dim caducidadFin As Date = Book.objDocumentUI.GetFieldValue("caducidadFin").ToString.Trim
                    ' NumFactura is a string compared with an Integer, so it is converted to a
                    ' number. For example, with folios 100 to 200, invoice "250" fails and "150"
                    ' passes.
                    If (NumFactura < FolioIni) Or (NumFactura > FolioFin) Then
                        MessageBox.Show("Número de Factura [#" & NumFactura & "] está fuera del rango de Facturas del Proveedor. (" & FolioIni & "-" & FolioFin & ")", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                    ' FechaFactura is compared as a date against the expiry bounds. A date outside
                    ' the range is replaced with today's date before the function fails.
                    If FechaFactura < caducidadIni Then
                        MessageBox.Show("Fecha de Factura [" & FechaFactura & "] es menor al rango de Facturas del Proveedor. (" & caducidadIni & "-" & caducidadFin & ")", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Book.objDocumentUI.WriteinHeaderField("FechaFactura", Now.Date)
                        Return False
                    End If
                    If FechaFactura > caducidadFin Then
                        MessageBox.Show("Fecha de Factura [" & FechaFactura & "] es mayor al rango de Facturas del Proveedor. (" & caducidadIni & "-" & caducidadFin & ")", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Book.objDocumentUI.WriteinHeaderField("FechaFactura", Now.Date)
                        Return False
                    End If
                End If
            End If



            ' Reached when there is no document UI, no duplicate invoice was found in another
            ' document, and the number and date fall inside their ranges.
            Return True
        Catch ex As System.Exception
            ' After the message, the function falls through and returns False.
            MsgBox("Clinica_ValidaFacturaProveedor: " & ex.Message)
        End Try
    End Function
#End Region


End Class
