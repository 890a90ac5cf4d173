' Stand-in for the MINETRA host's PROCNASA library (configuration, signed-in user, lookup
' dialogs, permissions, number-to-words, RFC formats and mail), written from the plug-in's calls.
Imports System.Configuration
Imports System.Text.RegularExpressions

Namespace LORVAVEX.PROCNASA

    Public Class CLS_Config99
        Public Property SystemConnectionString As String
        Public Property CONN_STRING_BOOK As String
        Public Property EstuderConnectionString As String

        ''' <summary>Reads the connection strings from the host program's appSettings.</summary>
        Public Shared Function FromSettings() As CLS_Config99
            Dim s = ConfigurationManager.AppSettings
            Return New CLS_Config99 With {.SystemConnectionString = s("SystemConnectionString"),
                .CONN_STRING_BOOK = If(s("CONN_STRING_BOOK"), s("SystemConnectionString")),
                .EstuderConnectionString = If(s("EstuderConnectionString"), s("SystemConnectionString"))}
        End Function
    End Class

    ''' <summary>The signed-in user.</summary>
    Public Class CLS_ELEMENTO
        Public Property ID As Integer
        Public Property Login As String
        Public Property Password As String
        Public Property Nivel As Integer
        Public Property Puesto As Integer
        Public Property GroupId As Integer

        Public Shared Function FromSettings() As CLS_ELEMENTO
            Dim s = ConfigurationManager.AppSettings
            Return New CLS_ELEMENTO With {.ID = Val(s("Usuario.ID")), .Login = If(s("Usuario.Login"), ""),
                .Password = If(s("Usuario.Password"), ""), .Nivel = Val(s("Usuario.Nivel")),
                .Puesto = Val(s("Usuario.Puesto")), .GroupId = Val(s("Usuario.GroupId"))}
        End Function
    End Class

    Public Module Funciones

        ''' <summary>Accounts-receivable lookup: shows the table with the given columns and
        ''' returns the chosen row, or Nothing when the user cancels.</summary>
        Public Function ayudaF4x__CxC(tabla As DataTable, filtro As String, titulo As String, multiple As Boolean,
                                      c1 As String, t1 As String, c2 As String, t2 As String, c3 As String, t3 As String,
                                      c4 As String, t4 As String, c5 As String, t5 As String, c6 As String, t6 As String) As DataRow
            Return LookupForm.Choose(tabla, filtro, titulo, {c1, t1, c2, t2, c3, t3, c4, t4, c5, t5, c6, t6})
        End Function

        ''' <summary>The payments-to-invoices screen: the account's ePoliza movements for the
        ''' invoice reference, with the balance.</summary>
        Public Sub frmPagosAfacturas(cveCta As String, numRef As String, monto As String, fecha As Date, modal As Boolean)
            Dim dt = DataAccess.SqlHelper.ExecuteDatatable("SELECT NUM_DOC, FechaDocumento, Cargo, Credito, ReferenciaMovto FROM ePoliza WHERE num_doc > 0 AND CveCtaContable = @cta AND NumReferencia = @ref",
                                                          [GLOBAL].CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@cta", cveCta), New SqlClient.SqlParameter("@ref", numRef))
            LookupForm.Show(dt, $"Pagos a facturas {cveCta} / {numRef}   Saldo: {monto}   {fecha:d}", modal)
        End Sub
    End Module

End Namespace

Namespace LORVAVEX.PROCNASA.GLOBAL

    Public Module ModGlobal
        Public CONFIG As CLS_Config99 = CLS_Config99.FromSettings()
        Public gUsuario As CLS_ELEMENTO = CLS_ELEMENTO.FromSettings()

        ''' <summary>The system connection string, for callers that import CONFIG's members.</summary>
        Public ReadOnly Property SystemConnectionString As String
            Get
                Return CONFIG.SystemConnectionString
            End Get
        End Property
    End Module

End Namespace

Namespace LORVAVEX.PROCNASA.Classes

    ''' <summary>The user's permissions on one system: one Boolean per permission index.</summary>
    Public Class CLS_PERMISOS
        Private ReadOnly _permisos As New Dictionary(Of Integer, Boolean)

        Default Public ReadOnly Property Item(indice As Integer) As Boolean
            Get
                Return _permisos.ContainsKey(indice) AndAlso _permisos(indice)
            End Get
        End Property

        Public Shared Function GetPermisosByUserAndSystem_(cveSistema As Integer, idUsuario As Integer) As CLS_PERMISOS
            Return Leer("SELECT Indice, Permitido FROM PERMISOS WHERE CveSistema = @s AND IdUsuario = @u", cveSistema, idUsuario, 0, 0)
        End Function

        ''' <summary>Permissions given to the user, its job title or its group.</summary>
        Public Shared Function GetAllPerms_(cveSistema As Integer, idUsuario As Integer, puesto As Integer, grupo As Integer) As CLS_PERMISOS
            Return Leer("SELECT Indice, Permitido FROM PERMISOS WHERE CveSistema = @s AND (IdUsuario = @u OR Puesto = @p OR GroupId = @g)", cveSistema, idUsuario, puesto, grupo)
        End Function

        Private Shared Function Leer(sql As String, s As Integer, u As Integer, p As Integer, g As Integer) As CLS_PERMISOS
            Dim res As New CLS_PERMISOS
            Dim dt = DataAccess.SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString,
                New SqlClient.SqlParameter("@s", s), New SqlClient.SqlParameter("@u", u), New SqlClient.SqlParameter("@p", p), New SqlClient.SqlParameter("@g", g))
            For Each r As DataRow In dt.Rows
                Dim i As Integer = CInt(r("Indice"))
                res._permisos(i) = (res.Item(i) OrElse CBool(r("Permitido")))
            Next
            Return res
        End Function
    End Class

End Namespace

Namespace LORVAVEX.PROCNASA.BusinessLayer

    Public Class CLS_Numeric
        Private Shared ReadOnly Unidades As String() = {"", "UNO", "DOS", "TRES", "CUATRO", "CINCO", "SEIS", "SIETE", "OCHO", "NUEVE", "DIEZ",
            "ONCE", "DOCE", "TRECE", "CATORCE", "QUINCE", "DIECISEIS", "DIECISIETE", "DIECIOCHO", "DIECINUEVE", "VEINTE",
            "VEINTIUNO", "VEINTIDOS", "VEINTITRES", "VEINTICUATRO", "VEINTICINCO", "VEINTISEIS", "VEINTISIETE", "VEINTIOCHO", "VEINTINUEVE"}
        Private Shared ReadOnly Decenas As String() = {"", "", "", "TREINTA", "CUARENTA", "CINCUENTA", "SESENTA", "SETENTA", "OCHENTA", "NOVENTA"}
        Private Shared ReadOnly Centenas As String() = {"", "CIENTO", "DOSCIENTOS", "TRESCIENTOS", "CUATROCIENTOS", "QUINIENTOS", "SEISCIENTOS", "SETECIENTOS", "OCHOCIENTOS", "NOVECIENTOS"}

        ''' <summary>The whole part of a number in Spanish words, upper case: 1250 gives "MIL DOSCIENTOS CINCUENTA".</summary>
        Public Shared Function Num2Text(valor As Double) As String
            ' The whole part of the amount to the cent: 1.9999999999999998 is 2.
            Dim n As Long = CLng(Math.Truncate(Math.Round(Math.Abs(valor), 2)))
            If n = 0 Then Return "CERO"
            Return If(valor < 0, "MENOS ", "") & Texto(n)
        End Function

        Private Shared Function Texto(n As Long) As String
            If n = 0 Then Return ""
            If n < 30 Then Return Unidades(n)
            If n < 100 Then Return Decenas(n \ 10) & If(n Mod 10 > 0, " Y " & Unidades(n Mod 10), "")
            If n = 100 Then Return "CIEN"
            If n < 1000 Then Return (Centenas(n \ 100) & " " & Texto(n Mod 100)).Trim
            If n < 1000000 Then Return ((If(n \ 1000 = 1, "", Texto(n \ 1000) & " ") & "MIL ") & Texto(n Mod 1000)).Trim
            If n < 1000000000000 Then Return ((If(n \ 1000000 = 1, "UN MILLON", Texto(n \ 1000000) & " MILLONES")) & " " & Texto(n Mod 1000000)).Trim
            Return ((Texto(n \ 1000000000000) & " BILLONES ") & Texto(n Mod 1000000000000)).Trim
        End Function
    End Class

    ''' <summary>Mexican RFC formats: companies have 3 letters, persons 4, then the date
    ''' yymmdd and a 3-character homoclave.</summary>
    Public Class CLS_RegEx
        ''' <summary>"AAA 010101AA1" (3 or 4 letters, a space, date and homoclave).</summary>
        Public Shared Function IsRFCValid(rfc As String) As Boolean
            Return Regex.IsMatch(rfc, "^[A-ZÑ&]{3,4} ?\d{2}(0[1-9]|1[0-2])(0[1-9]|[12]\d|3[01])[A-Z\d]{3}$", RegexOptions.IgnoreCase)
        End Function

        ''' <summary>"ABCD800101AB1".</summary>
        Public Shared Function IsRFCValidPersonaFisica(rfc As String) As Boolean
            Return Regex.IsMatch(rfc, "^[A-ZÑ&]{4}\d{2}(0[1-9]|1[0-2])(0[1-9]|[12]\d|3[01])[A-Z\d]{3}$", RegexOptions.IgnoreCase)
        End Function

        ''' <summary>"AAA-010101-AA1".</summary>
        Public Shared Function IsRFCValidPersonaFisica_Guion(rfc As String) As Boolean
            Return Regex.IsMatch(rfc, "^[A-ZÑ&]{3,4}-\d{2}(0[1-9]|1[0-2])(0[1-9]|[12]\d|3[01])-[A-Z\d]{3}$", RegexOptions.IgnoreCase)
        End Function
    End Class

    Public Class CLS_Email
        ''' <summary>Sends an HTML message through the given SMTP server.</summary>
        Public Shared Sub SendEmailMessage(server As String, port As Integer, login As String, pass As String, from As String, fromName As String,
                                           [to] As String(), subject As String, body As String,
                                           Optional isHtml As Boolean = True, Optional async As Boolean = False, Optional attachments As Object = Nothing,
                                           Optional ssl As Boolean = False, Optional cc As String() = Nothing)
            Using msg As New System.Net.Mail.MailMessage()
                msg.From = New System.Net.Mail.MailAddress(from, fromName)
                For Each a In [to] : msg.To.Add(a) : Next
                If cc IsNot Nothing Then
                    For Each a In cc : msg.CC.Add(a) : Next
                End If
                msg.Subject = subject
                msg.Body = body
                msg.IsBodyHtml = isHtml
                Using client As New System.Net.Mail.SmtpClient(server, port)
                    client.EnableSsl = ssl
                    If Not String.IsNullOrEmpty(login) Then client.Credentials = New System.Net.NetworkCredential(login, pass)
                    client.Send(msg)
                End Using
            End Using
        End Sub
    End Class

End Namespace
