' These shared handlers each take a late-bound Book and the sender that fired them, read or write
' header fields through Book.objDocumentUI, and return True on success. When an exception is
' caught they show a message box; apart from TecmDuracionEvento, which returns False explicitly,
' they then fall out of the function and return the Boolean default, False. The same happens on
' paths that reach no Return. Fields are read and written only by name, so renaming a field in the
' document definition silently breaks these handlers.
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.ServiceModel
Imports System.Xml.Serialization


Partial Public Class xBook


    ''' <summary>
    ''' Only a non-empty Facturado value acts: "SI", trimmed and in any case, unlocks Total for
    ''' editing. Any other value locks Total and writes 1 into it. An empty value leaves Total as it
    ''' is. If GetFieldValue returns Nothing, ToString throws and the Catch reports it.
    ''' </summary>
    Public Shared Function Aldevia_NoFacturar(ByVal Book As Object, ByVal sender As Object) As Boolean


        Try

            If Not Book.objDocumentUI Is Nothing Then
                If Not String.IsNullOrEmpty(Book.objDocumentUI.GetFieldValue("Facturado").ToString.Trim) Then
                    If Book.objDocumentUI.GetFieldValue("Facturado").ToString.Trim.ToUpper = "SI" Then

                        Book.objDocumentUI.ChangeHeaderControlReadOnlyProperty("Total", False)

                    Else

                        Book.objDocumentUI.ChangeHeaderControlReadOnlyProperty("Total", True)
                        Book.objDocumentUI.WriteinHeaderField("Total", 1)

                    End If
                End If
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format("Aldevia_NoFacturar: {0}", ex.Message))
        End Try


    End Function
    ''' <summary>
    ''' The sender must be a DataGridView. The current row's ClaveProducto and the current cell's
    ''' value select a costo by joining the header and detail tables on Num_Doc. Single quotes in
    ''' both values are doubled so an apostrophe cannot end the SQL literal early.
    ''' </summary>
    Private Shared Function ZenreVik(ByVal Book As Object, ByVal sender As Object) As Boolean

        Try


            If Not Book.objDocumentUI Is Nothing Then

                Dim dgrd As DataGridView = CType(sender, DataGridView)
                ' A DBNull key becomes Nothing, which skips the query entirely.
                Dim cve As String = If(IsDBNull(dgrd.CurrentRow.Cells("ClaveProducto").Value), Nothing, dgrd.CurrentRow.Cells("ClaveProducto").Value)
                Dim valor As String = dgrd.CurrentCell.Value

                Dim sql As New System.Text.StringBuilder("")

                If Not cve Is Nothing Then
                    sql.Append("Select d.costo From dbEnc35 e ")
                    sql.Append("Left Outer Join dbDet35 d ")
                    sql.Append("On e.Num_Doc = d.Num_Doc ")
                    sql.AppendFormat("where e.CodigoProducto = '{0}' and d.Tipo = '{1}'", cve.Replace("'", "''"), If(valor, "").Replace("'", "''"))

                    Dim Costo As String = SqlHelper.ExecuteScalar(sql.ToString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                    ' With no cost row for the key and type, ValorUnitario is left as it is.
                    If Costo IsNot Nothing Then dgrd.CurrentRow.Cells("ValorUnitario").Value = Costo.ToString

                End If

            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format("ZenreVik: {0}", ex.Message))
        End Try


    End Function

    Public Shared Function TotalAPagarALetra(ByVal Book As Object, ByVal sender As Object) As Boolean

        Try

            If Not Book.objDocumentUI Is Nothing Then
                ' Example: a total of 1234.5 formats as "1,234.50", which has length 8. Mid from
                ' position 6 gives ".50". Subtracting that string converts it to 0.5, so Num2Text
                ' receives 1234, and Mid(".50", 2) gives "50". The result ends in "  50/100".
                ' Totals of zero or less write nothing and return False.
                Dim Total As Decimal = Math.Round(CType(Book.objDocumentUI.GetFieldValue("TOTALAPAGAR"), Double), 2)

                If Total > 0 Then
                    Dim Longitud As Integer = Len(Format(Total, "###,###.00"))
                    Dim Centavos As String = Mid(Format(Total, "###,###.00"), Longitud - 2)
                    Dim strTotalLetra As String = CLS_Numeric.Num2Text(Total - Centavos) & "  " & Mid(Centavos, Len(Centavos) - 1) & "/100"
                    If strTotalLetra.Trim() <> "" Then
                        ' The text goes into the sender's own field, so this handler must be
                        ' attached to the field that shows the amount in words.
                        Book.objDocumentUI.WriteinHeaderField(sender.Field.FieldName, strTotalLetra)
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("TotalAPagarALetra: {0}", ex.Message))
        End Try

    End Function

    Public Shared Function NumeroALetra(ByVal Book As Object, ByVal Sender As Object) As Boolean

        Try


            Dim AParams() As String

            ' Only the first space-separated token is used, with its brackets removed, so
            ' "[CantidadEnLetra]" names the field CantidadEnLetra. An empty parameter string
            ' splits into one empty element, which the check below rejects.
            AParams = Sender.Field.FunctionInParameters.Split(" ")
            If AParams Is Nothing OrElse AParams.Count <= 0 OrElse String.IsNullOrEmpty(AParams(0)) Then
                MessageBox.Show("Debe especificar el nombre del campo donde se escribirá el texto como parámetro de entrada. Ejemplo [CantidadEnLetra]")
                Exit Function
            End If
            Dim strField As String = AParams(0)
            strField = strField.Replace("[", "").Replace("]", "")

            If Not Book.objDocumentUI Is Nothing Then

                ' The conversion itself happens in CalculateNumber2Letter, reading from the
                ' sender's field and writing into strField.
                Book.objDocumentUI.CalculateNumber2Letter(Sender.Field.FieldName, strField)

                Return True

            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("NumeroALetra: {0}", ex.Message))
        End Try


    End Function


    Public Shared Function EventoDuracPrecio(ByVal Book As Object, ByVal sender As Object) As Boolean


        ' These three run in this order, each even if an earlier one fails (And evaluates both
        ' sides); the result is True only when all three succeed.
        Return DuracionEvento(Book, sender) And RentaSalon(Book, sender) And Totales(Book, sender)


    End Function

    ''' <summary>
    ''' Duracion del evento en horas completas en base a HRAINICIO y HRAFINAL
    ''' </summary>
    Public Shared Function TecmDuracionEvento(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try

            Dim HraInicioDtPick, HraFinalDtPick As DateTime
            ' Example: 22:00 to 02:00 makes the start later than the end, so the end moves to the
            ' next day, giving 4 hours. DateDiff "h" counts hour boundaries crossed, so 10:50 to
            ' 11:10 gives 1 and 10:10 to 10:50 gives 0. A picker that is not found keeps the
            ' DateTime default value.
            Dim DuracionHoras As Integer
            Dim ctrl_duracion As Object = Nothing

            ' optiene las fechas de los dtpickers
            If Book Is Nothing = False Then

                For Each tbp In Book.tbcencabezado.tabpages
                    For Each ctrl In tbp.Controls

                        ' Controls are matched by the name of their direct base type, so a control
                        ' that derives from CTRL_BASE through an intermediate class is skipped.
                        If ctrl.GetType.BaseType.Name.ToString.Trim = "CTRL_BASE" Then
                            Dim FieldName As Object
                            FieldName = ctrl.field.fieldname.trim.toupper

                            If FieldName = "HRAINICIO" Then
                                Try
                                    HraInicioDtPick = CType(ctrl.dtpfield, DateTimePicker).Value
                                Catch ex As Exception
                                    MessageBox.Show("HRAINI: Error al dar CType: " & ex.Message)
                                End Try
                            ElseIf FieldName = "HRAFINAL" Then
                                Try
                                    HraFinalDtPick = CType(ctrl.dtpfield, DateTimePicker).Value
                                Catch ex As Exception
                                    MessageBox.Show("HRAFIN: Error al dar CType: " & ex.Message)
                                End Try
                            ElseIf FieldName = "DURACION" Then
                                Try
                                    ctrl_duracion = ctrl
                                Catch ex As Exception
                                    MessageBox.Show("DURACION: Error al hacer asignacion: " & ex.Message)
                                End Try
                            End If
                        End If
                    Next
                Next
            End If

            ' calcula la duracion
            If HraInicioDtPick > HraFinalDtPick Then
                ' ajusta un dia mas al HraFinal
                HraFinalDtPick = DateAdd(DateInterval.Day, 1, HraFinalDtPick)
            End If

            ' calcula duracion en horas
            DuracionHoras = CInt(DateDiff("h", HraInicioDtPick, HraFinalDtPick))

            ' pone la duracion en el control
            If Not IsNothing(ctrl_duracion) Then
                ' The Integer is converted implicitly to text. If no DURACION control was found,
                ' the duration is computed but not shown.
                ctrl_duracion.Editor.Text = DuracionHoras
            End If

            Return True

        Catch ex As Exception
            MessageBox.Show("Error en funcion TecmDuracionEvento: " & ex.Message & "<<<" & vbNewLine & ex.StackTrace)
            Return False
        End Try

    End Function


End Class
