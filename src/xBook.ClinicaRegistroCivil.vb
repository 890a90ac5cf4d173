' Two shared checks on the partial xBook class read header fields from the late-bound Book's
' objDocumentUI and return True to accept or False to refuse. One refuses a supplier retention
' folio already recorded on a different document in dbEnc334. The other looks up a cédula in the
' civil registry web service and fills the personal-data header fields. If objDocumentUI is
' Nothing, both accept without checking. An exception shows a message and ends with the default
' False.
Imports LORVAVEX.MINETRA.ModAdmon

Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Imports LORVAVEX.MINETRA.ModCatalogo
Imports LORVAVEX.MINETRA.ModProcedures
Imports LORVAVEX.MINETRA.ModWorkFlow

Partial Public Class xBook
    ''' <summary>
    ''' The match on the current folio is the document itself, so it passes. For example, with
    ''' current folio 120, a row with num_Doc 120 returns True, while a row with 118 shows the
    ''' message and returns False.
    ''' </summary>
    Private Shared Function Clinica_ValidaRetencionProveedor(ByVal Book, ByVal Sender) As Boolean
        Try
            If Book.objDocumentUI Is Nothing = False Then
                Dim folio As String = Book.txtnumdoc.text.trim
                Dim idproveedor As String = Book.objDocumentUI.GetFieldValue("IdProveedor").ToString.Trim()
                Dim foliocxpretencion As String = Book.objDocumentUI.GetFieldValue("FolioRetencion").ToString.Trim()

                ' If either value is blank, the lookup is skipped and the folio is accepted.
                If idproveedor <> "" And foliocxpretencion <> "" Then

                    Dim tbEnc334 As DataTable = Nothing
                    ' Single quotes are doubled so the values stay inside the SQL string literals.
                    ' Rows with num_doc of zero or less are ignored.
                    tbEnc334 = SqlHelper.ExecuteDatatable("SELECT num_Doc FROM dbEnc334 WHERE IdProveedor= '" & idproveedor.Replace("'", "''") & "' AND FolioRetencion='" & foliocxpretencion.Replace("'", "''") & "' AND num_doc>0", CONFIG.SystemConnectionString)

                    If Not tbEnc334 Is Nothing Then
                        If tbEnc334.Rows.Count > 0 Then
                            ' Only the first returned row is compared, as trimmed text.
                            Dim folioenc As String = tbEnc334.Rows(0)!num_Doc.ToString.Trim()
                            If folio <> folioenc Then
                                MessageBox.Show("El FolioRetención [#" & foliocxpretencion & "], del proveedor IdProveedor[#" & idproveedor & "]; ya ha sido capturado en el Documento " & folioenc, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            ' No Return follows the message, so the function yields its default False.
            MsgBox("Clinica_ValidaRetencionProveedor: " & ex.Message)
        End Try
    End Function

    Public Shared Function Clinica_RegistroCivil_ValidaCedula(ByVal Book, ByVal Sender) As Boolean
        Try
            If Book.objDocumentUI Is Nothing = False Then
                Dim Cedula As String = Book.objDocumentUI.GetFieldValue("Cedula").ToString().Trim

                Dim C As New WSConsultaCiudadano.ConsultaCiudadanoClient
                Dim cC As New WSConsultaCiudadano.ciudadano

                cC = C.BusquedaPorNui("<CLIENT_ID>", "<AGENCY_ID>", "<SERVICE_USER>", "<SERVICE_PASSWORD>", Cedula)
                ' The fields are written only when the registry found the cédula; otherwise the
                ' cédula is refused.
                If cC.CodigoError <> "000" Then
                    MessageBox.Show("No existe cédula en Registro Civil; o no hay conexión a webService.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                Else
                    Book.objDocumentUI.WriteinHeaderField("nomCompleto", cC.Nombre)
                    Book.objDocumentUI.WriteinHeaderField("fhaNacimiento", cC.FechaNacimiento)
                    ' Any Sexo other than exactly "HOMBRE", including empty, is written as "F".
                    Book.objDocumentUI.WriteinHeaderField("sexo", IIf(cC.Sexo = "HOMBRE", "M", "F"))
                    ' Street, house number and domicile are joined with single spaces, so an empty
                    ' part leaves a doubled space.
                    Book.objDocumentUI.WriteinHeaderField("domicilio", cC.Calle + " " + cC.NumeroCasa + " " + cC.Domicilio)
                    Book.objDocumentUI.WriteinHeaderField("instruccion", cC.Instruccion)
                    Book.objDocumentUI.WriteinHeaderField("lugarNacimiento", cC.LugarNacimiento)
                    Book.objDocumentUI.WriteinHeaderField("estadoCivil", cC.EstadoCivil)
                    Book.objDocumentUI.WriteinHeaderField("profesion", cC.Profesion)
                End If
            End If
            ' Also reached when objDocumentUI is Nothing, which accepts without a lookup.
            Return True
        Catch ex As Exception
            ' A service call that throws ends here with the default False, not at the registry
            ' message above.
            MsgBox("Clinica_RegistroCivil_ValidaCedula: " & ex.Message)
        End Try
    End Function

End Class
