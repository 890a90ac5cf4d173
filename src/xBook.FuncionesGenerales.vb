' Shared, late-bound handlers for fields of a book form. Each takes the control that raised the
' event (sender) and sometimes the book object. Each reads or rewrites editor or document values,
' reports through message boxes and returns a Boolean. The contract validator reads the rent type
' from the book's principal header and checks the charge/concept pair of the control two parents
' above sender against it. The duration handler scans the header tab pages for start, end and
' duration controls and writes the hour difference. Because all access goes through Object, a
' missing member only appears as a runtime exception, which the handlers with Try blocks show in a
' message box.
#Region "Imports directives"
Imports LORVAVEX.MINETRA.xBook.Utils
Imports System.CodeDom.Compiler
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Logic
Imports LORVAVEX.MINETRA.Utils
Imports LORVAVEX.MINETRA.PROCNASA
Imports LORVAVEX.MINETRA.DATASERVICES
Imports LORVAVEX.MINETRA.MVC
Imports System.Deployment.Application
Imports LORVAVEX.MINETRA.xBOOK.MANAGER
Imports System.ServiceModel
Imports System.ServiceModel.Channels

#End Region

Partial Public Class xBook
#Region "Funciones Nuevas del 2009"


#Region "Funciones Nuevas 2010"
    ''' <summary>
    ''' Checks the TipoDeCargo/TipoDeConcepto pair against the header's TipoDeRenta. A forbidden
    ''' pair clears TipoDeConcepto and returns False. A FIJO/RENTA or VARIABLE/RENTA pair that
    ''' already appears in HeaderTable only shows a warning and still returns True. Rent types other
    ''' than RF, RV and RF/RV are not checked.
    ''' </summary>
    Private Shared Function GSM_Contratos_ValidaConceptos _
(ByVal Book As Object, _
ByVal sender As Object) As Boolean
        Try
            If Book.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then
                ' If GetFieldValue yields Nothing, ToString throws here. The Catch then shows the
                ' message and the function ends without a Return, so it yields the Boolean default
                ' of False.
                Dim strTipoDeRenta As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("TipoDeRenta").ToString.Trim
                ' The contract editor is taken as the grandparent of the sender control, so this
                ' handler depends on that control nesting.
                Dim objContrato = sender.Parent.Parent
                If objContrato IsNot Nothing Then
                    If Not String.IsNullOrEmpty(strTipoDeRenta) Then
                        Dim strTipoDeCargo As String = objContrato.objDocumentUI.GetFieldValue("TipoDeCargo")
                        Dim strTipoDeConcepto As String = objContrato.objDocumentUI.GetFieldValue("TipoDeConcepto")
                        ' Under RF, both VARIABLE pairs are rejected. For example, Cargo VARIABLE
                        ' with Concepto CUOTA shows the message, blanks the concept and returns
                        ' False. FIJO/RENTA is allowed but checked for a prior row.
                        If strTipoDeRenta = "RF" Then
                            If strTipoDeCargo = "VARIABLE" And strTipoDeConcepto = "RENTA" Then
                                MessageBox.Show("Contrato con Tipo de Renta [RF], no puede aceptar en Conceptos VARIABLE/RENTA.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                objContrato.objDocumentUI.WriteinHeaderField("TipoDeConcepto", "")
                                Return False
                            ElseIf strTipoDeCargo = "VARIABLE" And strTipoDeConcepto = "CUOTA" Then
                                MessageBox.Show("Contrato con Tipo de Renta [RF], no puede aceptar en Conceptos VARIABLE/CUOTA.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                objContrato.objDocumentUI.WriteinHeaderField("TipoDeConcepto", "")
                                Return False
                            ElseIf strTipoDeCargo = "FIJO" And strTipoDeConcepto = "RENTA" Then
                                Dim tableHeader As DataTable = CType(objContrato.BookDataset.HeaderTable, DataTable)
                                If tableHeader IsNot Nothing Then
                                    ' Any existing row with the same pair triggers the warning.
                                    ' The pair is still accepted, because execution falls through
                                    ' to Return True.
                                    Dim rws As DataRow() = tableHeader.Select("TipoDeCargo='FIJO' AND TipoDeConcepto='RENTA'")
                                    If rws IsNot Nothing Then
                                        If rws.Length > 0 Then
                                            MessageBox.Show("Aviso: Concepto FIJO/RENTA ya está capturado en los Conceptos, solo se puede una RENTA, favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf strTipoDeRenta = "RV" Then
                            ' Under RV the rule is mirrored: FIJO/RENTA is rejected and
                            ' VARIABLE/RENTA is only checked for a prior row.
                            If strTipoDeCargo = "FIJO" And strTipoDeConcepto = "RENTA" Then
                                MessageBox.Show("Contrato con Tipo de Renta [RV], no puede aceptar en Conceptos FIJO/RENTA.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                objContrato.objDocumentUI.WriteinHeaderField("TipoDeConcepto", "")
                                Return False
                            ElseIf strTipoDeCargo = "VARIABLE" And strTipoDeConcepto = "RENTA" Then
                                Dim tableHeader As DataTable = CType(objContrato.BookDataset.HeaderTable, DataTable)
                                If tableHeader IsNot Nothing Then
                                    Dim rws As DataRow() = tableHeader.Select("TipoDeCargo='VARIABLE' AND TipoDeConcepto='RENTA'")
                                    If rws IsNot Nothing Then
                                        If rws.Length > 0 Then
                                            MessageBox.Show("Aviso: Concepto VARIABLE/RENTA ya está capturado en los Conceptos, solo se puede una RENTA, favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf strTipoDeRenta = "RF/RV" Then
                            ' RF/RV accepts both rent kinds. Each one only gets the duplicate
                            ' warning. The two If blocks are independent because a pair can match
                            ' at most one of them.
                            If strTipoDeCargo = "FIJO" And strTipoDeConcepto = "RENTA" Then
                                Dim tableHeader As DataTable = CType(objContrato.BookDataset.HeaderTable, DataTable)
                                If tableHeader IsNot Nothing Then
                                    Dim rws As DataRow() = tableHeader.Select("TipoDeCargo='FIJO' AND TipoDeConcepto='RENTA'")
                                    If rws IsNot Nothing Then
                                        If rws.Length > 0 Then
                                            MessageBox.Show("Aviso: Concepto FIJO/RENTA ya está capturado en los Conceptos, solo se puede una RENTA, favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        End If
                                    End If
                                End If
                            End If

                            If strTipoDeCargo = "VARIABLE" And strTipoDeConcepto = "RENTA" Then
                                Dim tableHeader As DataTable = CType(objContrato.BookDataset.HeaderTable, DataTable)
                                If tableHeader IsNot Nothing Then
                                    Dim rws As DataRow() = tableHeader.Select("TipoDeCargo='VARIABLE' AND TipoDeConcepto='RENTA'")
                                    If rws IsNot Nothing Then
                                        If rws.Length > 0 Then
                                            MessageBox.Show("Aviso: Concepto VARIABLE/RENTA ya está capturado en los Conceptos, solo se puede una RENTA, favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' With no rent type, both line fields are blanked so nothing is kept
                        ' without a rent type. The function still reaches Return True.
                        MessageBox.Show("Debe capturar campo [Tipo de Renta] del Encabezado del contrato.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        objContrato.objDocumentUI.WriteinHeaderField("TipoDeCargo", "")
                        objContrato.objDocumentUI.WriteinHeaderField("TipoDeConcepto", "")
                    End If
                End If
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format("GSM_Contratos_ValidaConceptos: {0}", ex.Message))
        End Try

    End Function

    Private Shared Function General_FuncionPrueba1() As Boolean
        MsgBox("Esta es una función de prueba1")
        Return True
    End Function

    Private Shared Function General_FuncionPrueba2(ByVal sender As Object) As Boolean
        Try
            MsgBox("El tipo de cambio es de 10.55")
            ' Writes a fixed exchange-rate text into the sender's editor.
            sender.Editor.Text = "10.55"
            Return True
        Catch ex As Exception
            MessageBox.Show("General_FuncionPrueba2: " + ex.Message)
        End Try
    End Function
    Private Shared Function ConvierteAMayusculas(ByVal sender As Object) As Boolean
        Try
            If sender IsNot Nothing Then
                ' Upper-casing uses the current culture's rules. A Nothing sender skips the change
                ' and still returns True.
                sender.Editor.Text = sender.Editor.Text.ToUpper
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("ConvierteAMayusculas: " + ex.Message)
        End Try
    End Function
    Private Shared Function Sinf_FormatoDecimal(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            If sender IsNot Nothing Then


                ' Adding 0.00 gives the decimal at least two decimal places, and Round trims to
                ' two with banker's rounding. For example, "5" becomes 5.00, "2.5" becomes 2.50
                ' and "2.345" becomes 2.34. The text is parsed with the current culture. Empty or
                ' non-numeric text throws, and the Catch leaves the function returning False.
                Dim decOutput As Decimal = Decimal.Round(Decimal.Add(Convert.ToDecimal(sender.Editor.Text), Convert.ToDecimal("0.00")), 2)
                sender.Editor.Text = decOutput.ToString()
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("sinf_FormatoDecimal: " + ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region " INFO BOX"

    Private Shared Sub InfoBox(ByVal s As String)

    End Sub

#End Region




#Region " Eventos "
#Region "Header Logic"

    '***********DuracionEvento************************+
    ' Asignará la duración en horas que resulta de la resta de la hora de inicio y la hora final
    Public Shared Function DuracionEvento(ByVal Book As Object, _
ByVal sender As Object) As Boolean

        Try
            Dim dtpHrIni As Date
            Dim dtpHrFin As Date
            Dim intDuracion As Integer
            Dim nudDuracion As Object = Nothing

            ' Only controls whose direct base type is named CTRL_BASE are inspected. They are
            ' matched by their field name, upper-cased and trimmed. If a control appears more than
            ' once, the last one found wins.
            If Not Book Is Nothing Then
                For Each objPage In Book.tbcEncabezado.tabpages

                    For Each objCtrl In objPage.Controls
                        If objCtrl.GetType.BaseType.Name.ToString.Trim = "CTRL_BASE" Then
                            Select Case objCtrl.field.fieldname.trim.toupper
                                Case "HRAINICIO"
                                    Try

                                        ' The Value is read from the control's dtpfield picker. If
                                        ' HRAINICIO or HRAFINAL is not found, its variable stays
                                        ' at the default Date value.
                                        dtpHrIni = CType(objCtrl.dtpfield, System.Windows.Forms.DateTimePicker).Value
                                    Catch ex As Exception
                                        MessageBox.Show("HRAINI: Error al dar CType: " + ex.Message)

                                    End Try
                                Case "HRAFINAL" 'HRAFIN
                                    Try

                                        dtpHrFin = CType(objCtrl.dtpfield, System.Windows.Forms.DateTimePicker).Value
                                    Catch ex As Exception
                                        MessageBox.Show("HRAFIN: Error al dar CType: " + ex.Message)

                                    End Try
                                Case "DURACION"
                                    Try

                                        ' The whole control is kept, so its Editor can receive the
                                        ' result after the scan.
                                        nudDuracion = objCtrl
                                    Catch ex As Exception
                                        MessageBox.Show("DURACION: Error al hacer asignacion: " + ex.Message)

                                    End Try
                            End Select
                        End If
                    Next

                Next

            End If


            ' An end time earlier than the start is treated as falling on the next day. For
            ' example, 22:00 to 02:00 on the same date becomes 22:00 to 02:00 the following day,
            ' which is 4 hours.
            If dtpHrIni > dtpHrFin Then
                dtpHrFin = DateAdd(DateInterval.Day, 1, dtpHrFin)
            End If


            ' DateDiff with "h" returns a Long, which is narrowed into the Integer through
            ' late-bound conversion.
            intDuracion = DateDiff("h", dtpHrIni, dtpHrFin)


            If Not IsNothing(nudDuracion) Then
                ' The Integer is assigned to Text through late binding, which converts it to its
                ' string form. With no DURACION control, nothing is written but True is still
                ' returned.
                nudDuracion.Editor.Text = intDuracion
            End If

            Return True

        Catch ex As Exception
            ' Unlike the other handlers, this one returns False explicitly after showing the
            ' message and stack trace.
            MessageBox.Show("Error en funcion DuracionEvento: " + ex.Message + "<<<" + vbCrLf + ex.StackTrace)
            Return False
        End Try


    End Function

#End Region

#End Region

End Class
