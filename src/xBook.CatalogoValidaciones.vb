Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Core
Imports LORVAVEX.MINETRA.Logic
Imports LORVAVEX.PROCNASA
Imports System.Data.OleDb.OleDbConnection
Imports System.Data.OleDb.OleDbCommand
Imports System.Data.OleDb.OleDbDataAdapter
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.OleDb.OleDbException
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Drawing.Printing
Imports System.Math
Imports System.Drawing.Color

Partial Public Class xBook

#Region "Validación Avanzada"

    ' 25/01/2012: Se requiere crear una tabla con los codigos de las validaciones
    '             avanzadas para que el usuario solo elija el codigo que quiere
    '             usar sin necesidad de tener que copiar y pegar.

    Public Shared Function Get_Validacion_Avanzada_(ByVal Proyecto As String) As DataTable
        ' dtValidacionAv is built fresh on every call and handed to the caller. drValidacionAv is
        ' reused for each new row. AddCode is assigned only when an entry's code is assembled with
        ' AppendLine instead of by concatenating into the CODIGO cell.
        Dim dtValidacionAv As New DataTable, drValidacionAv As DataRow, AddCode As StringBuilder = Nothing

        ' Any exception while the table is being built is caught below and shown in a message box.
        ' The function then ends without a Return, so the caller receives Nothing instead of a
        ' partial table and has to check for it.
        Try
            ' The four columns are added without a type, so each is a String column, and no
            ' primary key or unique constraint is declared. The integer IDs assigned below are
            ' stored as text, and the table itself does not require IDs or names to be distinct.
            dtValidacionAv.Columns.Add("ID")
            dtValidacionAv.Columns.Add("NOMBRE")
            dtValidacionAv.Columns.Add("DESCRIPCION")
            dtValidacionAv.Columns.Add("CODIGO")

            ' Only the exact project value in the single Case adds IDs 1 and 2. Any other value
            ' falls through and the table starts at ID 3, including Nothing, which VB string
            ' comparison treats as equal to an empty string. Every row after End Select is added
            ' whatever Proyecto holds.
            Select Case Proyecto

                Case "Fausto"

                    'Inserción 1.
                    drValidacionAv = dtValidacionAv.NewRow
                    ' Each CODIGO fragment ends every stored line with vbCrLf, so the text keeps
                    ' one statement per line when read back. This first entry only shows its
                    ' message and then returns False.
                    drValidacionAv("ID") = 1
                    drValidacionAv("NOMBRE") = "General_Prueba1"
                    drValidacionAv("DESCRIPCION") = "Esta es una validación que unicamente despliega un mensaje de información y permite continuar"
                    drValidacionAv("CODIGO") = "MsgBox('Esta es una función de validación de prueba1')" & vbCrLf
                    drValidacionAv("CODIGO") &= "Return False" & vbCrLf
                    dtValidacionAv.Rows.Add(drValidacionAv)

                    'Inserción 2.
                    drValidacionAv = dtValidacionAv.NewRow
                    drValidacionAv("ID") = 2
                    drValidacionAv("NOMBRE") = "General_Prueba2"
                    drValidacionAv("DESCRIPCION") = "Esta es una función que cuenta y despliega en un mensaje el numero de caracteres y valida que la longitud del texto sea menor a 5 caracteres"
                    ' The stored body reads sender.Text, so it expects the sender to expose a Text
                    ' property. The test is strictly less than 5: a 4-character entry returns
                    ' True, while a 5-character one shows the message and returns False.
                    drValidacionAv("CODIGO") = "If sender.Text.Length < 5 Then" & vbCrLf
                    drValidacionAv("CODIGO") &= "   Return True" & vbCrLf
                    drValidacionAv("CODIGO") &= "Else" & vbCrLf
                    drValidacionAv("CODIGO") &= "   MsgBox('Debe ser de menos de 5 caracteres')" & vbCrLf
                    drValidacionAv("CODIGO") &= "   Return False" & vbCrLf
                    drValidacionAv("CODIGO") &= "End If" & vbCrLf
                    dtValidacionAv.Rows.Add(drValidacionAv)

            End Select

            '8/Ago/2023: Se agrega la validación para validar el Email
            'Inserción 3.
            drValidacionAv = dtValidacionAv.NewRow
            ' The same check shape is used by IDs 3, 4 and 6. A Match is computed first but
            ' consulted only when the trimmed text is non-empty. A blank field therefore passes
            ' with True, and only a non-blank value that fails the pattern is rejected.
            drValidacionAv("ID") = 3
            drValidacionAv("NOMBRE") = "General_Email"
            drValidacionAv("DESCRIPCION") = "Función que permite validar si se escribió un correo electrónico válido." & vbCrLf & vbCrLf & "Valida que se haya escrito una @ y por lo menos un punto"
            drValidacionAv("CODIGO") = "Dim pattern As String = '^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$'" & vbCrLf
            ' Regex.Match is called without options, so matching is case-sensitive and runs on the
            ' trimmed text, which drops only leading and trailing spaces.
            drValidacionAv("CODIGO") &= "Dim emailAddressMatch As Match = Regex.Match(sender.text.trim, pattern)" & vbCrLf
            drValidacionAv("CODIGO") &= " If sender.text.trim <> String.Empty Then" & vbCrLf
            drValidacionAv("CODIGO") &= "     If Not emailAddressMatch.Success Then" & vbCrLf
            drValidacionAv("CODIGO") &= "         MsgBox('Debe escribir un correo electrónico válido.')" & vbCrLf
            drValidacionAv("CODIGO") &= "         Return False" & vbCrLf
            drValidacionAv("CODIGO") &= "     End If" & vbCrLf
            drValidacionAv("CODIGO") &= " End If" & vbCrLf
            drValidacionAv("CODIGO") &= "Return True" & vbCrLf
            dtValidacionAv.Rows.Add(drValidacionAv)

            '8/Ago/2023: Se agrega la validación para validar el RFC de empresas
            'Inserción 4.
            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 4
            drValidacionAv("NOMBRE") = "General_RFC"
            drValidacionAv("DESCRIPCION") = "Función que permite validar que el texto excrito sea un RFC válido. Ejemplo: AAA 010101AAA"
            ' The first group takes exactly four characters from uppercase letters, ampersand, Ñ
            ' or whitespace, so a three-letter prefix plus a space fills it. Traced: AAA 010101AAA
            ' splits into AAA plus the space, then 010101, then AAA. The first ten characters are
            ' case-sensitive, but the last three accept any word character, so lowercase letters,
            ' digits or an underscore pass there.
            drValidacionAv("CODIGO") = "Dim pattern As String = '^([A-Z&Ñ\s]{4})\d{6}([A-Z\w]{3})$'" & vbCrLf
            drValidacionAv("CODIGO") &= "Dim RFCMatch As Match = Regex.Match(sender.text.trim, pattern)" & vbCrLf
            drValidacionAv("CODIGO") &= " If sender.text.trim <> String.Empty Then" & vbCrLf
            drValidacionAv("CODIGO") &= "     If Not RFCMatch.Success Then" & vbCrLf
            drValidacionAv("CODIGO") &= "         MsgBox('Debe escribir un RFC válido. Ejemplo: AAA 010101AAA')" & vbCrLf
            drValidacionAv("CODIGO") &= "         Return False" & vbCrLf
            drValidacionAv("CODIGO") &= "     End If" & vbCrLf
            drValidacionAv("CODIGO") &= " End If" & vbCrLf
            drValidacionAv("CODIGO") &= "Return True" & vbCrLf
            dtValidacionAv.Rows.Add(drValidacionAv)

            '23/Abr/2024: Se agrega la validación para validar si el salón esta ocupado
            'Inserción 5.
            drValidacionAv = dtValidacionAv.NewRow
            ' Unlike IDs 1 to 4, this CODIGO holds a complete Shared function declaration rather
            ' than a bare statement body. That function reads configuration and event data through
            ' the data helper to decide whether a new booking overlaps an existing one for the
            ' same room and day.
            drValidacionAv("ID") = 5
            drValidacionAv("NOMBRE") = "Banquetes_Ocupación"
            drValidacionAv("DESCRIPCION") = "Función que valida que el evento no se empalme con algún otro evento."
            ' The declared signature takes Book and sender as Object, and only Book is used inside
            ' the stored body.
            drValidacionAv("CODIGO") = "Private Shared Function Banquetes_Ocupacion(ByVal Book As Object, ByVal sender As Object) As Boolean" & vbCrLf
            drValidacionAv("CODIGO") &= "' USR13 30-07-08 Función Shared" & vbCrLf
            drValidacionAv("CODIGO") &= "' Función que regresa valida la ocupación del book de eventos de ZenleVio version Ramiro" & vbCrLf
            drValidacionAv("CODIGO") &= "' Recibe: el book " & vbCrLf
            drValidacionAv("CODIGO") &= "' Regresa: verdadero si la validación está correcta, falso si existe un evento en la fecha seleccionada." & vbCrLf
            drValidacionAv("CODIGO") &= "" & vbCrLf
            ' The four strings gather the event date, room key, start time and end time from the
            ' header controls. They start empty so that the overlap query later runs only when all
            ' four were found.
            drValidacionAv("CODIGO") &= "Dim cveSalon As String = '', fhaevento As String = '', horaini As String = '', horafin As String = ''" & vbCrLf
            drValidacionAv("CODIGO") &= "Dim sql As String = '', dt As DataTable, dtMaestra As DataTable, dtConfigGral As DataTable" & vbCrLf
            drValidacionAv("CODIGO") &= "Dim rowConfig As DataRow, dtM2 As DataTable, dtEvento As DataTable" & vbCrLf
            drValidacionAv("CODIGO") &= "" & vbCrLf
            drValidacionAv("CODIGO") &= "Try" & vbCrLf
            ' Before any query, the stored code requires gConfig to be set and the system
            ' connection string to be non-empty. Otherwise it shows a warning and still reaches
            ' Return True, so a missing connection never makes the validation fail.
            drValidacionAv("CODIGO") &= " If Not gConfig Is Nothing AndAlso procnasa.CONFIG.SystemConnectionString <> String.Empty Then" & vbCrLf
            ' First lookup: the table holding the general banquet configuration is named by the
            ' master table's tab_enc. The master table is joined to the block table on cve_bloq
            ' and filtered to the active, internal block with a positive initial folio and the
            ' description shown.
            drValidacionAv("CODIGO") &= "     sql = 'select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.des_bloq = 'BANQ_CONFIGGRAL' and bloq.estatus = 'A' and bloq.fol_init > 0 and bloq.interno = 1;'" & vbCrLf
            drValidacionAv("CODIGO") &= "     dtMaestra = LORVAVEX.PROCNASA.DataAccess.DataHelper.ExecuteDatatable(sql, procnasa.CONFIG.SystemConnectionString)" & vbCrLf
            ' Only the first returned row is used. A missing row or a blank TAB_ENC skips every
            ' later step and ends at Return True.
            drValidacionAv("CODIGO") &= "     If Not dtMaestra Is Nothing AndAlso dtMaestra.Rows.Count > 0 AndAlso dtMaestra.Rows(0)('TAB_ENC').ToString.Trim <> String.Empty Then" & vbCrLf
            drValidacionAv("CODIGO") &= "         sql = 'select * from ' & dtMaestra.Rows(0)('TAB_ENC').ToString.Trim & ' where num_doc > 0;'" & vbCrLf
            drValidacionAv("CODIGO") &= "         dtConfigGral = LORVAVEX.PROCNASA.DataAccess.DataHelper.ExecuteDatatable(sql, procnasa.CONFIG.SystemConnectionString)" & vbCrLf
            drValidacionAv("CODIGO") &= "         If Not dtConfigGral Is Nothing AndAlso dtConfigGral.Rows.Count > 0 Then" & vbCrLf
            ' The first configuration row supplies the column names (FHAEVENTFIELD,
            ' CVESALONFIELD02, HRAINICIALFIELD, HRAFINALFIELD) and the BOOKEVENTOS block key. The
            ' check therefore follows whatever fields the event book is configured with instead of
            ' fixed names.
            drValidacionAv("CODIGO") &= "             rowConfig = dtConfigGral.Rows(0)" & vbCrLf
            drValidacionAv("CODIGO") &= "             If Not Book Is Nothing Then" & vbCrLf
            ' Book is typed Object, so pnlencabezado, nombre_campo, DateTimePicker, textbox and
            ' txtnumdoc are looked up by late binding at run time.
            drValidacionAv("CODIGO") &= "                 For Each Ctrl As Object In Book.pnlencabezado.controls" & vbCrLf
            ' Only controls whose Tag is a String equal to TEXTO, FECHA, CLAVE or NUMERO are
            ' examined. AndAlso evaluates the GetType test before the comparisons, so a control
            ' with a non-string Tag is skipped rather than compared.
            drValidacionAv("CODIGO") &= "                     If Not CType(Ctrl, Control).Tag Is Nothing AndAlso GetType(String).Equals(CType(Ctrl, Control).Tag.GetType) AndAlso (CType(Ctrl, Control).Tag = 'TEXTO' OrElse CType(Ctrl, Control).Tag = 'FECHA' OrElse CType(Ctrl, Control).Tag = 'CLAVE' OrElse CType(Ctrl, Control).Tag = 'NUMERO') Then" & vbCrLf
            ' Both the control's field name and every Case value are trimmed and upper-cased, so
            ' the match ignores case and surrounding spaces. A control matching none of the four
            ' configured names is left alone.
            drValidacionAv("CODIGO") &= "                         Select Case Ctrl.nombre_campo.trim.toupper" & vbCrLf
            drValidacionAv("CODIGO") &= "                             Case rowConfig('FHAEVENTFIELD').ToString.Trim.ToUpper       ' Campo fecha del evento" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 Try" & vbCrLf
            ' The date is formatted as MM/dd/yyyy text to be embedded in the query. Each read sits
            ' in its own empty Try, so a control that lacks the expected member leaves its value
            ' empty. The all-four test below then skips the query rather than failing the
            ' validation.
            drValidacionAv("CODIGO") &= "                                     fhaevento = CType(Ctrl.DateTimePicker, DateTimePicker).Value.ToString('MM/dd/yyyy')" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 Catch ex As Exception" & vbCrLf
            drValidacionAv("CODIGO") &= "" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 End Try" & vbCrLf
            drValidacionAv("CODIGO") &= "                             Case rowConfig('cvesalonfield02').ToString.Trim.ToUpper       ' Campo fecha del evento" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 Try" & vbCrLf
            ' The room key comes from the control's TextBox text, trimmed, and is later passed as
            ' the @salon parameter.
            drValidacionAv("CODIGO") &= "                                     cveSalon = CType(Ctrl.textbox, TextBox).Text.Trim" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 Catch ex As Exception" & vbCrLf
            drValidacionAv("CODIGO") &= "" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 End Try" & vbCrLf
            drValidacionAv("CODIGO") &= "                             Case rowConfig('hrainicialfield').ToString.Trim.ToUpper       ' Campo fecha del evento" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 Try" & vbCrLf
            ' One second is added to the new start before formatting, and the times are compared
            ' as text. Traced: an existing event from 10:00 to 12:00 and a new one from 12:00 to
            ' 14:00 give horaini 12:00:01. The existing start (10:00:00:000) and end
            ' (12:00:00:000) both fall outside 12:00:01 to 14:00:00, and 12:00:01 falls outside
            ' 10:00 to 12:00, so back-to-back events do not collide.
            drValidacionAv("CODIGO") &= "                                     horaini = DateAdd(DateInterval.Second, 1, CType(Ctrl.datetimepicker, DateTimePicker).Value).ToString('HH:mm:ss')" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 Catch ex As Exception" & vbCrLf
            drValidacionAv("CODIGO") &= "" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 End Try" & vbCrLf
            drValidacionAv("CODIGO") &= "                             Case rowConfig('hrafinalfield').ToString.Trim.ToUpper       ' Campo fecha del evento" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 Try" & vbCrLf
            ' The end time is taken as is, so the new interval runs from start plus one second up
            ' to the exact end.
            drValidacionAv("CODIGO") &= "                                     horafin = CType(Ctrl.datetimepicker, DateTimePicker).Value.ToString('HH:mm:ss')" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 Catch ex As Exception" & vbCrLf
            drValidacionAv("CODIGO") &= "" & vbCrLf
            drValidacionAv("CODIGO") &= "                                 End Try" & vbCrLf
            drValidacionAv("CODIGO") &= "                         End Select" & vbCrLf
            drValidacionAv("CODIGO") &= "                     End If" & vbCrLf
            drValidacionAv("CODIGO") &= "                 Next" & vbCrLf
            drValidacionAv("CODIGO") &= "" & vbCrLf
            ' The overlap query is built only when all four values were captured. An incomplete
            ' header leads straight to Return True, meaning nothing is checked.
            drValidacionAv("CODIGO") &= "                 If fhaevento.Trim <> String.Empty AndAlso cveSalon.Trim <> String.Empty AndAlso horaini.Trim <> String.Empty AndAlso horafin.Trim <> String.Empty Then" & vbCrLf
            ' Second lookup: the event book's table is found through the block key held in the
            ' configuration row's BOOKEVENTOS field, again requiring an active block with a
            ' positive initial folio.
            drValidacionAv("CODIGO") &= "                     sql = 'select m.tab_enc from dbmaestra m inner join dbconf_bloq bloq on m.cve_bloq = bloq.cve_bloq where bloq.cve_bloq = ' & rowConfig('BOOKEVENTOS') & ' and bloq.estatus = 'A' and bloq.fol_init > 0;'" & vbCrLf
            drValidacionAv("CODIGO") &= "                     dtM2 = LORVAVEX.PROCNASA.DataAccess.DataHelper.ExecuteDatatable(sql, procnasa.CONFIG.SystemConnectionString)" & vbCrLf
            drValidacionAv("CODIGO") &= "                     If Not dtM2 Is Nothing AndAlso dtM2.Rows.Count > 0 AndAlso dtM2.Rows(0)('TAB_ENC').ToString.Trim <> String.Empty Then" & vbCrLf
            ' An existing event conflicts when it is in the same room on the same day and its
            ' start or end lies inside the new interval, or the new start lies inside its
            ' interval. Flooring the float cast of the date column drops the time, so only the day
            ' is compared. CONVERT style 114 renders times as hh:mi:ss:mmm text to compare with
            ' the HH:mm:ss values. When the book's own num_doc is numeric and positive, that
            ' document is excluded, so re-saving an event does not collide with itself.
            drValidacionAv("CODIGO") &= "                         sql = 'select * from ' & dtM2.Rows(0)('TAB_ENC').ToString.Trim & ' where num_doc > 0 and ' & rowConfig('CVESALONFIELD02').ToString.Trim & ' = @salon and CAST(FLOOR(CAST(' & rowConfig('FHAEVENTFIELD').ToString.Trim & ' AS float)) AS datetime) = '' & fhaevento & ''' & ' and (CONVERT(varchar(30), ' & rowConfig('HRAINICIALFIELD').ToString.Trim & ', 114) between '' & horaini & '' and '' & horafin & '' OR CONVERT(varchar(30), ' & rowConfig('HRAFINALFIELD').ToString.Trim & ', 114) between '' & horaini & '' and '' & horafin & '' OR '' & horaini & '' between CONVERT(varchar(30), ' & rowConfig('HRAINICIALFIELD').ToString.Trim & ', 114) and CONVERT(varchar(30), ' & rowConfig('HRAFINALFIELD').ToString.Trim & ', 114))' & IIf(Book.txtnumdoc.text.trim <> String.Empty AndAlso IsNumeric(Book.txtnumdoc.text.trim) AndAlso CInt(Book.txtnumdoc.text.trim) > 0, ' and num_doc <> ' & Book.txtnumdoc.text.trim, '') & ';'" & vbCrLf
            ' Only the room key is sent as a parameter (@salon); the date, times, table and column
            ' names are part of the query text itself.
            drValidacionAv("CODIGO") &= "                         dtEvento = LORVAVEX.PROCNASA.DataAccess.DataHelper.ExecuteDatatable(sql, procnasa.CONFIG.SystemConnectionString, New SqlClient.SqlParameter('@salon', cveSalon))" & vbCrLf
            ' Any returned row counts as an overlap: the user is informed and the function returns
            ' False. No rows means execution continues to Return True.
            drValidacionAv("CODIGO") &= "                         If Not dtEvento Is Nothing AndAlso dtEvento.Rows.Count > 0 Then" & vbCrLf
            drValidacionAv("CODIGO") &= "                             MessageBox.Show('Existe un evento programado para esas fechas, favor de revisar los datos capturados.', 'Información', MessageBoxButtons.OK, MessageBoxIcon.Information)" & vbCrLf
            drValidacionAv("CODIGO") &= "                             Return False" & vbCrLf
            drValidacionAv("CODIGO") &= "                         End If" & vbCrLf
            drValidacionAv("CODIGO") &= "                     End If" & vbCrLf
            drValidacionAv("CODIGO") &= "                 End If" & vbCrLf
            drValidacionAv("CODIGO") &= "             End If" & vbCrLf
            drValidacionAv("CODIGO") &= "         End If" & vbCrLf
            drValidacionAv("CODIGO") &= "     Else" & vbCrLf
            drValidacionAv("CODIGO") &= "         ' No encuentro el book de configuración general de banquetes" & vbCrLf
            drValidacionAv("CODIGO") &= "     End If" & vbCrLf
            drValidacionAv("CODIGO") &= " Else" & vbCrLf
            drValidacionAv("CODIGO") &= "     MessageBox.Show('No recibí el objeto de conexión gConfig, favor de revisar', 'Importante', MessageBoxButtons.OK, MessageBoxIcon.Exclamation)" & vbCrLf
            drValidacionAv("CODIGO") &= " End If" & vbCrLf
            drValidacionAv("CODIGO") &= "" & vbCrLf
            ' This line is reached when no overlap was found or when a prerequisite was missing,
            ' and in both cases the entry is accepted.
            drValidacionAv("CODIGO") &= " Return True" & vbCrLf
            drValidacionAv("CODIGO") &= " Catch ex As Exception" & vbCrLf
            drValidacionAv("CODIGO") &= "     MessageBox.Show('Error en la función Banquetes_Ocupacion(' & ex.TargetSite.Name & '): ' & ex.Message, 'Error', MessageBoxButtons.OK, MessageBoxIcon.Error)" & vbCrLf
            ' Errors inside the stored function are shown with the method name taken from
            ' TargetSite, and the function still returns True, so an exception never rejects the
            ' entry.
            drValidacionAv("CODIGO") &= "     Return True" & vbCrLf
            drValidacionAv("CODIGO") &= " End Try" & vbCrLf
            drValidacionAv("CODIGO") &= "End Function" & vbCrLf
            dtValidacionAv.Rows.Add(drValidacionAv)

            '8/Ago/2023: Se agrega la validación para validar el RFC de persona fisica
            'Inserción 6.
            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 6
            drValidacionAv("NOMBRE") = "PersonaFisica_RFC"
            drValidacionAv("DESCRIPCION") = "Función que permite validar que el texto excrito sea un RFC de persona fisica válido. Ejemplo: XAXX010101000"
            ' The leading three or four characters must be uppercase letters, & or Ñ, followed by
            ' exactly six digits; the last three-character group is optional, and (\D|\d) accepts
            ' any character. Traced: XAXX010101000 splits into XAXX, 010101 and 000, and
            ' XAXX010101 also matches with the group omitted. XAXX01010100 fails because two
            ' trailing characters fill neither three nor zero.
            drValidacionAv("CODIGO") = "Dim pattern As String = '^[A-Z&Ñ]{3,4}(\d{6})((\D|\d){3})?$'" & vbCrLf
            drValidacionAv("CODIGO") &= "Dim RFCMatch As Match = Regex.Match(sender.text.trim, pattern)" & vbCrLf
            drValidacionAv("CODIGO") &= " If sender.text.trim <> String.Empty Then" & vbCrLf
            drValidacionAv("CODIGO") &= "     If Not RFCMatch.Success Then" & vbCrLf
            drValidacionAv("CODIGO") &= "         MsgBox('Debe escribir un RFC válido. Ejemplo: XAXX010101000')" & vbCrLf
            drValidacionAv("CODIGO") &= "         Return False" & vbCrLf
            drValidacionAv("CODIGO") &= "     End If" & vbCrLf
            drValidacionAv("CODIGO") &= " End If" & vbCrLf
            drValidacionAv("CODIGO") &= "Return True" & vbCrLf
            dtValidacionAv.Rows.Add(drValidacionAv)

            '8/Ago/2023: Se agrega la validación para validar el RFC de persona fisica
            'Inserción 7.
            AddCode = New StringBuilder()
            ' This entry is assembled with AppendLine, one call per stored line. Like ID 5, it
            ' stores a full Shared function declaration instead of a bare body.
            AddCode.AppendLine("Private Shared Function PersonaFisica_RFCGuion(ByVal sender As Object) As Boolean  'AAA-010101-AAA")
            AddCode.AppendLine("   Try")
            ' The rules match the unhyphenated pattern, plus a hyphen after the prefix and another
            ' after the six digits. The second hyphen is required even when the final group is
            ' left out, so AAA-010101-AAA and AAA-010101- match while AAA-010101 does not.
            AddCode.AppendLine("       Dim pattern As String = '^[A-Z&Ñ]{3,4}-(\d{6})-((\D|\d){3})?$'")
            ' This stored code reads sender.txtfield.text rather than sender.text, so the sender
            ' it expects is an object exposing a txtField member with a Text property.
            AddCode.AppendLine("       Dim RFCMatch As Match = Regex.Match(sender.txtfield.text.trim, pattern)")
            AddCode.AppendLine("       If sender.txtField.text.trim <> String.Empty Then")
            AddCode.AppendLine("           If Not RFCMatch.Success Then")
            AddCode.AppendLine("               MsgBox('Debe escribir un RFC válido. Ejemplo: AAA-010101-AAA')")
            AddCode.AppendLine("               Return False")
            AddCode.AppendLine("           End If")
            AddCode.AppendLine("       End If")
            AddCode.AppendLine("       Return True")
            AddCode.AppendLine("   Catch ex As Exception")
            AddCode.AppendLine("       MessageBox.Show('Error en la función PersonaFisica_RFCGuion: ' & ex.Message, 'Error', MessageBoxButtons.OK, MessageBoxIcon.Error)")
            AddCode.AppendLine("   End Try")
            AddCode.AppendLine("End Function")
            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 7
            drValidacionAv("NOMBRE") = "PersonaFisica_RFCGuion"
            drValidacionAv("DESCRIPCION") = "Función que permite validar que el texto excrito sea un RFC de persona fisica válido. Ejemplo: XAXX010101000"
            ' The builder's text is copied into CODIGO only once every line has been appended, and
            ' then the row is added.
            drValidacionAv("CODIGO") = AddCode.ToString()
            dtValidacionAv.Rows.Add(drValidacionAv)

            ' From this row onward, each entry registers an ID, NOMBRE and DESCRIPCION and sets
            ' CODIGO to an empty string, keeping the same four-column layout as the entries above.
            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 8
            drValidacionAv("NOMBRE") = "Aldevia_RazonSocial"
            drValidacionAv("DESCRIPCION") = "Función que valida que una razón social no sea duplicada."
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 9
            drValidacionAv("NOMBRE") = "Inventarios_ValidaClave"
            drValidacionAv("DESCRIPCION") = "Función que valida la existencia de un articulo para el modulo de Inventarios"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 10
            drValidacionAv("NOMBRE") = "Inventarios_ValidaTotalesDet"
            drValidacionAv("DESCRIPCION") = "Función que valida los totales de la captura de un documento"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 10
            drValidacionAv("NOMBRE") = "Inventarios_ValidaTotalesEnc"
            drValidacionAv("DESCRIPCION") = "Función que valida los calculos segun el tio de iva"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 11
            drValidacionAv("NOMBRE") = "Inventarios_ValidaPrecioU"
            drValidacionAv("DESCRIPCION") = "Función que valida el precio unitario capturado"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 12
            drValidacionAv("NOMBRE") = "Inventarios_ValidaDocEntrada"
            drValidacionAv("DESCRIPCION") = "Función que valida que exista documento de entrada para devolución a proveedores"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 12
            drValidacionAv("NOMBRE") = "Inventarios_ValidaDocDevolucion"
            drValidacionAv("DESCRIPCION") = "Función que valida que exista documento de salida para devolución de departamento"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)
            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 13
            drValidacionAv("NOMBRE") = "Inventarios_ValidaClaveInvFisico"
            drValidacionAv("DESCRIPCION") = "Función que valida clave de articulo en la captura de inventario fisico"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 14
            drValidacionAv("NOMBRE") = "Inventarios_ValidaClaveRequisicion"
            drValidacionAv("DESCRIPCION") = "Función que valida la existencia de un articulo para el modulo de Inventarios"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 15
            drValidacionAv("NOMBRE") = "Inventarios_ValidaProveedor"
            drValidacionAv("DESCRIPCION") = "Función que valida clave del proveedor para inicializar variables de configuracion "
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 16
            drValidacionAv("NOMBRE") = "Inventarios_ValidaClaveTraspaso"
            drValidacionAv("DESCRIPCION") = "Función que valida clave del proveedor para inicializar variables de configuracion "
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 17
            drValidacionAv("NOMBRE") = "Inventarios_ValidaUnidadTraspaso"
            drValidacionAv("DESCRIPCION") = "Función que valida clave del proveedor para inicializar variables de configuracion "
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 18
            drValidacionAv("NOMBRE") = "Promovamos_ValidaProducto"
            drValidacionAv("DESCRIPCION") = "Función que valida clave del producto y busca el precion en las listas"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 19
            drValidacionAv("NOMBRE") = "SINF_Valida_CuentaDepto"
            drValidacionAv("DESCRIPCION") = "SINF: Valida relación Cuentas - Departamentos en Captura de Pólizas"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 20
            drValidacionAv("NOMBRE") = "SistContablesValidaCuentaDepto"
            drValidacionAv("DESCRIPCION") = "SINF: Valida relación Cuentas - Departamentos en Captura de Pólizas"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 21
            drValidacionAv("NOMBRE") = "SINF_Valida_PresupuestoCaptura"
            drValidacionAv("DESCRIPCION") = "SINF: Valida captura de Presupuesto (no repetir llave Cuenta - Depto)"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 22
            drValidacionAv("NOMBRE") = "Inventarios_ValidarFacturaXProveedor"
            drValidacionAv("DESCRIPCION") = "Función que valida si ya existe el numero de factura para el proveedor "
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 23
            drValidacionAv("NOMBRE") = "Inventarios_ValidaEstatusDocumento"
            drValidacionAv("DESCRIPCION") = "Función que valida si el usuario ha cambiado el Estatus de Documento"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 24
            drValidacionAv("NOMBRE") = "eFact_ValidaSerieFacturas"
            drValidacionAv("DESCRIPCION") = "Función que valida si la serie de facturas ya ha sido configurado antes"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 25
            drValidacionAv("NOMBRE") = "eFact_ValidaIDAlmacen"
            drValidacionAv("DESCRIPCION") = "Función que valida IDAlmacen"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 26
            drValidacionAv("NOMBRE") = "Inventarios_ValidarNombreArticulo"
            drValidacionAv("DESCRIPCION") = "Función que valida no repetir nombre de artículos"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 27
            drValidacionAv("NOMBRE") = "Inventarios_ValidarClaveArticulo"
            drValidacionAv("DESCRIPCION") = "Función que valida la clave, si ya existe, deshabilita el campo para no editar el valor."
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 28
            drValidacionAv("NOMBRE") = "PRUEBA_ObtenerFecha"
            drValidacionAv("DESCRIPCION") = "Obtener el valor de la fecha"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 29
            drValidacionAv("NOMBRE") = "Compras_ValidaTotalesEnc"
            drValidacionAv("DESCRIPCION") = "Función que valida los calculos segun el tio de iva en compras"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 30
            drValidacionAv("NOMBRE") = "Compras_ValidaPrecioU"
            drValidacionAv("DESCRIPCION") = "Función que valida el precio unitario capturado en Compras"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 31
            drValidacionAv("NOMBRE") = "Compras_ValidaClave"
            drValidacionAv("DESCRIPCION") = "Función que valida clave de articulo"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)


            ' Rows appear in the order they are added here. Because IDs are stored as text, a
            ' caller that sorts on the ID column would get text order, for example 10 before 2.
            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 32
            drValidacionAv("NOMBRE") = "Compras_ValidaTotalesDet"
            drValidacionAv("DESCRIPCION") = "Función que valida los calculos de detalles en compras"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 33
            drValidacionAv("NOMBRE") = "Compras_ValidaProveedor"
            drValidacionAv("DESCRIPCION") = "Función que trae el porcentaje de IVA configurado al proveedor"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 34
            drValidacionAv("NOMBRE") = "Compras_ValidaOrdenCompra"
            drValidacionAv("DESCRIPCION") = "Función que obtiene los datos de la orden de compra"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 35
            drValidacionAv("NOMBRE") = "Compras_ValidaCantidad"
            drValidacionAv("DESCRIPCION") = "Función que evita comprar con negativos"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 36
            drValidacionAv("NOMBRE") = "Garberex_BuscaFactura"
            drValidacionAv("DESCRIPCION") = "Función que Busca si ya esxiste el folio en alguna factura generada"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 37
            drValidacionAv("NOMBRE") = "Garberex_BuscaFactura_Det"
            drValidacionAv("DESCRIPCION") = "Función que Busca del detalle  si ya esxiste el folio en alguna factura generada"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 38
            drValidacionAv("NOMBRE") = "Garberex_ValidaEditable_Det"
            drValidacionAv("DESCRIPCION") = "Función que Valida si el pruducto esta configurado para editar la dscripcion en el detalle"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 39
            drValidacionAv("NOMBRE") = "Sinf_FormatoDecimal"
            drValidacionAv("DESCRIPCION") = "Convierte a decimal"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 40
            drValidacionAv("NOMBRE") = "Compras_ValidaCantidadASurtir"
            drValidacionAv("DESCRIPCION") = "Valida el máximo a surtir"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 41
            drValidacionAv("NOMBRE") = "Compras_ValidaCantidadAComprar"
            drValidacionAv("DESCRIPCION") = "Valida el campo Cant. a Comprar"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 42
            drValidacionAv("NOMBRE") = "Compras_ValidaCantAutCompra"
            drValidacionAv("DESCRIPCION") = "Valida el campo Cant. Autorizada a Comprar"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 43
            drValidacionAv("NOMBRE") = "Compras_ValidaFolioProv"
            drValidacionAv("DESCRIPCION") = "Obtiene el Ultimo precio del proveedor"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)


            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 44
            drValidacionAv("NOMBRE") = "Compras_ValidaClaveDepartamento"
            drValidacionAv("DESCRIPCION") = "Valida el valor de la clave departamento"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 45
            drValidacionAv("NOMBRE") = "Clinica_RUC_validaSRI"
            drValidacionAv("DESCRIPCION") = "Clinica_RUC_validaSRI"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 46
            drValidacionAv("NOMBRE") = "Clinica_cedula_validaSRI"
            drValidacionAv("DESCRIPCION") = "Clinica_cedula_validaSRI"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 47
            drValidacionAv("NOMBRE") = "Clinica_ValidaFacturaProveedor"
            drValidacionAv("DESCRIPCION") = "Clinica_ValidaFacturaProveedor"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 48
            drValidacionAv("NOMBRE") = "Clinica_ValidaRetencionProveedor"
            drValidacionAv("DESCRIPCION") = "Clinica_ValidaRetencionProveedor"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 49
            drValidacionAv("NOMBRE") = "Facturak_ValidaSucursalXUsuario"
            drValidacionAv("DESCRIPCION") = "Facturak_ValidaSucursalXUsuario"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 50
            drValidacionAv("NOMBRE") = "Clinica_pasaporte_validaSRI"
            drValidacionAv("DESCRIPCION") = "Clinica_pasaporte_validaSRI"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 51
            drValidacionAv("NOMBRE") = "Clinica_RegistroCivil_ValidaCedula"
            drValidacionAv("DESCRIPCION") = "Clinica_RegistroCivil_ValidaCedula"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            drValidacionAv = dtValidacionAv.NewRow
            drValidacionAv("ID") = 52
            drValidacionAv("NOMBRE") = "GSM_Contratos_ValidaConceptos"
            drValidacionAv("DESCRIPCION") = "GSM_Contratos_ValidaConceptos"
            drValidacionAv("CODIGO") = ""
            dtValidacionAv.Rows.Add(drValidacionAv)

            ' The table is returned only from inside the Try. On success it holds every row from
            ' ID 3 onward, preceded by IDs 1 and 2 when the one matching project value was given.
            Return dtValidacionAv

        Catch ex As Exception
            ' ex.TargetSite names the method where the exception arose, which can be a DataTable
            ' member rather than this function. After the message box closes, the function returns
            ' Nothing.
            MessageBox.Show("Error en la función Get_Validacion_Avanzada(" & ex.TargetSite.Name & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function


#End Region


End Class
