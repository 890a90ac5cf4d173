' Field event handlers for the book's data-entry UI; each takes the book and the triggering
' control as late-bound Object values and returns True to let processing continue. One copies the
' header's calculation frequency and currency into header fields of the sheet holding the control,
' one toggles other fields' enabled state from a checkbox, and one checks a field's text against a
' regular expression kept in its parameters. Errors go to a message box, after which the function
' ends without Return and yields False, the Boolean default.
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Partial Public Class xBook

#Region "Handlers"

    Private Shared Function GSM_VentasRentaVariable_PeriodoMoneda(Book As Object, sender As Object) As Boolean
        Try
            ' With no document on the principal header nothing is copied, and True is still
            ' returned.
            If Book.BookHeaderXtraUserControlPrincipal.objDocumentUI IsNot Nothing Then

                Dim Periodo As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("FrecuenciaClcul").ToString.Trim
                Dim Moneda As String = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("Moneda").ToString.Trim

                ' The sheet control is taken to be the sender's grandparent in the control tree,
                ' and its own document receives both values.
                Dim SheetUserControl = sender.Parent.Parent
                If SheetUserControl IsNot Nothing Then
                    SheetUserControl.objDocumentUI.WriteinHeaderField("PeriodoVentas", Periodo)
                    SheetUserControl.objDocumentUI.WriteinHeaderField("MonedaDeVentas", Moneda)
                End If
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show($"GSM_VentasRentaVariable_PeriodoMoneda: {ex.Message}")
        End Try
    End Function


#End Region

#Region "Funciones API xBook"

    Private Shared Function HabilitarDeshabilitarCampos(book As Object, sender As Object) As Boolean
        Try
            If sender IsNot Nothing AndAlso sender.Field IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(sender.Field.FunctionInParameters) Then
                Dim ParametrosEntrada As String() = sender.Field.FunctionInParameters.split({";"}, StringSplitOptions.RemoveEmptyEntries)
                Dim SenderType As String = sender.GetType.Name
                ' Only a CTRL_CheckBox whose editor is a CheckEdit is handled; any other sender
                ' falls through to True.
                If SenderType = "CTRL_CheckBox" AndAlso sender.Editor IsNot Nothing AndAlso sender.Editor.GetType.Name = "CheckEdit" Then
                    For Each Parametro As String In ParametrosEntrada
                        Dim Activo As Boolean = True
                        Dim NombreCampo As String = Parametro.Trim.ToUpper
                        ' A "!" inverts the field. For "campo1;!campo2", checking the box enables
                        ' CAMPO1 and disables CAMPO2, and unchecking does the reverse; names are
                        ' upper-cased first.
                        If NombreCampo.Contains("!") Then
                            Activo = False
                            NombreCampo = NombreCampo.Replace("!", "")
                        End If
                        If sender.Editor.Checked Then book.objDocumentUI.EnableField(NombreCampo, Activo) Else book.objDocumentUI.EnableField(NombreCampo, Not Activo)
                    Next
                End If
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show($"HabilitarDeshabilitarCampos: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Function

    ''' <remarks>
    ''' Ingrese en la propiedad "FunctionInParameters" del campo el formato "AAAAAA[msg=nnnnnn]" (la parte [msg=nnnnnn] es opcional)
    ''' AAAAAA = es la expresión regular que se evaluará contra el contenido del campo
    ''' nnnnnn = es el mensaje que se mostrará al usuario cuando el contenido del campo no es válido
    ''' </remarks>
    Private Shared Function Regex_(sender As Object) As Boolean
        Dim strMensaje As String = String.Empty
        Try


            If sender IsNot Nothing AndAlso sender.Field IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(sender.Field.FunctionInParameters) Then
                Dim Map As String = sender.Field.FunctionInParameters.trim
                Dim Valor As String = sender.Editor.text.trim

                ' A blank value skips validation and passes.
                If Not String.IsNullOrWhiteSpace(Valor) Then
                    ' The greedy group spans from the first "[msg=" to the last "]". For
                    ' "^\d{3}$[msg=Tres dígitos]" the match is 18 characters, Substring(5, 12)
                    ' gives "Tres dígitos", and the pattern left is "^\d{3}$".
                    Dim rgxMensaje As Match = Regex.Match(Map, "\[msg=(.*)\]", RegexOptions.Singleline)
                    If rgxMensaje IsNot Nothing AndAlso rgxMensaje.Success Then
                        strMensaje = rgxMensaje.Value.Trim.Substring(5, rgxMensaje.Length - 6)
                        Map = Map.Replace(rgxMensaje.Value, "")
                    Else
                        strMensaje = $"El valor del campo no es válido. No cumple con el patrón especificado: {Map}"
                    End If
                    Dim rst As Boolean = True
                    Try
                        ' IsMatch succeeds on a match anywhere in the text, so the pattern must
                        ' anchor itself to demand a whole-value match; an invalid pattern throws
                        ' and is reported here.
                        rst = Regex.IsMatch(Valor, Map)
                    Catch ex As Exception
                        MsgBox($"Error en el patrón de validación: {ex.Message}")
                        Return False
                    End Try
                    If Not rst Then
                        MsgBox(strMensaje)
                        ' Focus goes back to the control so the user can correct it, and False
                        ' marks the value as rejected.
                        sender.focus()
                        Return False
                    End If
                End If
            End If


            Return True
        Catch ex As Exception
            MessageBox.Show($"Regex: {ex.Message}")
        End Try
    End Function

#End Region

End Class
