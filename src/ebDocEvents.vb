Imports System.IO
Imports System.Reflection
Imports System.Collections
Imports System.Text
Imports System.Runtime.InteropServices
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BUSINESSLAYER
Imports LORVAVEX.PROCNASA.DASL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.LOGIC
Partial Public Class BookEventHandlers

    ''' <summary>
    ''' Members of eBookForm are resolved at run time because it is typed As Object. The body only
    ''' runs when the form's runtime type name is "xEBC110014". It fills the "descves" header field
    ''' with table names looked up in F_TABCONFENC. The InParameters and OutParameters arguments are
    ''' not read.
    ''' </summary>
    Public Shared Function combinadatosfront(ByVal eBookForm As Object, ByVal InParameters As String, ByVal OutParameters As String, ByVal ConnectionString As String) As Boolean
        Try

            If Not eBookForm Is Nothing Then

                ' This compares the type name as a string, so any class with that simple name
                ' matches, whatever its namespace.
                If eBookForm.GetType().Name = "xEBC110014" Then 'Clave de la forma
                    Dim valor As String

                    valor = eBookForm.objDocumentUI.GetFieldValue("defcves2").ToString().Trim()

                    ' When "defcves2" holds a second code, the description joins both names: names
                    ' "Sales" and "Costs" give "Sales + Costs". Otherwise only the name for
                    ' "defcves" is written.
                    If valor <> "" Then
                        Dim tabinf As String = eBookForm.objDocumentUI.GetFieldValue("defcves").ToString.Trim()
                        Dim tabden As String = eBookForm.objDocumentUI.GetFieldValue("defcves2").ToString.Trim() ' Cod. Tabla
                        Dim coinf As String = eBookForm.BookDataset.dtEnc.Rows(0).ItemArray(2).ToString ' Cod. Sub. Inf.
                        ' Quotes are doubled, so a code such as O'X stays one SQL literal. The
                        ' NUM_DOC found here picks which nomtab row the next query reads for the
                        ' same code.
                        Dim numtabinf As Integer = CInt(SqlHelper.ExecuteScalar(String.Format("select NUM_DOC from F_TABCONFENC where cvetab ='{0}'", tabinf.Replace("'", "''")), ConnectionString))
                        Dim numtabden As Integer = CInt(SqlHelper.ExecuteScalar(String.Format("select NUM_DOC from F_TABCONFENC where cvetab ='{0}'", tabden.Replace("'", "''")), ConnectionString))

                        ' numtabinf is put inside quotes and compared as a literal. If this lookup
                        ' gives no value, the ToString call on it throws and the Catch block
                        ' reports the error.
                        Dim nomtabinf As String = SqlHelper.ExecuteScalar(String.Format("select nomtab from F_TABCONFENC where cvetab = '{0}' and NUM_DOC = '{1}'", tabinf.Replace("'", "''"), numtabinf), ConnectionString).ToString
                        Dim nomtabden As String = SqlHelper.ExecuteScalar(String.Format("select nomtab from F_TABCONFENC where cvetab = '{0}' and NUM_DOC = '{1}'", tabden.Replace("'", "''"), numtabden), ConnectionString).ToString
                        Dim nomtabtot As String = nomtabinf + " + " + nomtabden
                        eBookForm.objDocumentUI.WriteinHeaderField("descves", nomtabtot)

                    Else
                        Dim tabinf As String = eBookForm.objDocumentUI.GetFieldValue("defcves").ToString.Trim() 'Cod. Tabla
                        Dim coinf As String = eBookForm.BookDataset.dtEnc.Rows(0).ItemArray(2).ToString 'Cod. Sub. Inf.
                        ' This branch repeats the same two-step lookup (NUM_DOC, then nomtab) for
                        ' the single "defcves" code.
                        Dim numtabinf As Integer = CInt(SqlHelper.ExecuteScalar(String.Format("select NUM_DOC from F_TABCONFENC where cvetab ='{0}'", tabinf.Replace("'", "''")), ConnectionString))
                        Dim nomtabinf As String = SqlHelper.ExecuteScalar(String.Format("select nomtab from F_TABCONFENC where cvetab = '{0}' and NUM_DOC = '{1}'", tabinf.Replace("'", "''"), numtabinf), ConnectionString).ToString
                        eBookForm.objDocumentUI.WriteinHeaderField("descves", nomtabinf)

                    End If

                End If

            End If
            ' The function reaches True both after a successful write and when the form is Nothing
            ' or has a different type name.
            Return True
        Catch ex As Exception
            ' There is no Return in this handler, so after the message the function ends with the
            ' Boolean default, False.
            MessageBox.Show(String.Format("combindatos: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function


    ''' <summary>
    ''' This writes one row of the form's *81 header fields into *82 columns as a single T-SQL
    ''' batch. The existence check and the update use the table name passed in InParameters, while
    ''' the insert branch names F_INFDES82ENC directly.
    ''' </summary>
    Public Shared Function insertinfdes82(ByVal eBookForm As Object, ByVal InParameters As String, ByVal ConnectionString As String) As Boolean

        Try
            If Not eBookForm Is Nothing Then

                If eBookForm.GetType.Name = "xEBC110014" Then 'Clave de la Forma
                    Dim valorcontrol As String
                    Dim numdoc As Integer
                    ' If NumDocTextBox is a Windows Forms TextBox, its ToString has the form
                    ' "System.Windows.Forms.TextBox, Text: 123". Mid from 1-based position 36 then
                    ' returns " 123", and Trim leaves "123".
                    valorcontrol = eBookForm.objDocumentUI.NumDocTextBox.ToString

                    ' When the control shows no number, the batch targets the highest num_doc
                    ' currently in F_TAB_DESCENC.
                    If Mid(valorcontrol, 36).Trim = "" Then
                        numdoc = CInt(SqlHelper.ExecuteScalar("select MAX(num_doc) from F_TAB_DESCENC", ConnectionString))
                    Else
                        ' Text that is not an integer makes Convert.ToInt32 throw, and the Catch
                        ' block below handles it.
                        numdoc = Convert.ToInt32(Mid(valorcontrol, 36).Trim)
                    End If

                    ' The Integer is converted to String here and parsed back by each later
                    ' Convert.ToInt32(valorcontrol).
                    valorcontrol = numdoc
                    Dim sm82 As String
                    ' Each field value is trimmed and its single quotes doubled before it is
                    ' placed inside a quoted SQL literal.
                    sm82 = Replace(eBookForm.objDocumentUI.GetFieldValue("cve_sm81").ToString.Trim, "'", "''")
                    Dim cta82 As String
                    cta82 = Replace(eBookForm.objDocumentUI.GetFieldValue("cve_cta81").ToString.Trim, "'", "''")
                    Dim ctades82 As String
                    ctades82 = Replace(eBookForm.objDocumentUI.GetFieldValue("ctades81").ToString.Trim, "'", "''")
                    Dim sm_nm82 As String
                    sm_nm82 = Replace(eBookForm.objDocumentUI.GetFieldValue("sm_nm81").ToString.Trim, "'", "''")
                    Dim estatu82 As String
                    estatu82 = Replace(eBookForm.objDocumentUI.GetFieldValue("estatu81").ToString.Trim, "'", "''")
                    Dim desc__82 As String
                    desc__82 = Replace(eBookForm.objDocumentUI.GetFieldValue("desc__81").ToString.Trim, "'", "''")

                    Dim CveBloq82 As Integer
                    ' The value is taken from the first dbMaestra row whose TAB_ENC contains
                    ' INFDES82 and is converted implicitly to Integer.
                    CveBloq82 = SqlHelper.ExecuteScalar("select CVE_BLOQ from dbMaestra where TAB_ENC like '%INFDES82%'", ConnectionString)
                    Dim Usuario As String
                    ' The brackets are needed because GLOBAL is a Visual Basic keyword.
                    Usuario = Replace([GLOBAL].gUsuario.Login, "'", "''")

                    ' Creamos la cadena de comandos a ejecutar
                    Dim strQuery As New StringBuilder("")

                    ' For document 15 the batch reads "if exists(select * from <table> where
                    ' NUM_DOC = 15) update ... where NUM_DOC = 15 else insert Into
                    ' F_INFDES82ENC(...) values(...)".
                    strQuery.AppendFormat("if exists(select * from {0} where NUM_DOC = {1})", InParameters, Convert.ToInt32(valorcontrol))
                    ' The placeholder indexes are not in argument order. CVE_BLOQ={1},
                    ' USUARIO='{2}' and NUM_DOC={3} map to CveBloq82, Usuario and the document
                    ' number.
                    strQuery.AppendFormat(" update {0} set CVE_BLOQ={1},NUM_DOC={3},USUARIO='{2}',cve_sm82='{4}', FHA_CAMBIO = getdate()", InParameters, CveBloq82, Usuario, Convert.ToInt32(valorcontrol), sm82)
                    strQuery.AppendFormat(",cve_cta82='{0}',ctades82='{1}',sm_nm82='{2}',estatu82='{3}',desc__82='{4}' where NUM_DOC = {5}", cta82, ctades82, sm_nm82, estatu82, desc__82, Convert.ToInt32(valorcontrol))

                    strQuery.Append(" else ")
                    ' The column list must stay in the same order as the values placeholders on
                    ' the next line.
                    strQuery.Append("insert Into F_INFDES82ENC(CVE_BLOQ,NUM_DOC,USUARIO,cve_sm82,cve_cta82,ctades82,sm_nm82,estatu82,desc__82,FHA_CAMBIO)")
                    strQuery.AppendFormat(" values({0},{1},'{2}','{3}','{4}','{5}','{6}','{7}','{8}',getdate())", CveBloq82, Convert.ToInt32(valorcontrol), Usuario, sm82, cta82, ctades82, sm_nm82, estatu82, desc__82)

                    ' Ejecutamos el comando que creamos
                    SqlHelper.ExecuteScalar(strQuery.ToString(), ConnectionString)

                End If

            End If
            Return True
        Catch ex As Exception
            ' The caption reuses the "combindatos" prefix, and the function again ends with False.
            MessageBox.Show(String.Format("combindatos: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    ''' <summary>
    ''' Splits on single spaces and sorts each token. Tokens containing "[" are fields, tokens
    ''' containing "&amp;" are environment variables, and all others are constants. A token holding
    ''' both marks goes into both the field and environment-variable lists. Consecutive spaces
    ''' produce empty tokens, which are dropped later.
    ''' </summary>
    Private Shared Function GetParameters(ByVal Parameters As String) As Hashtable
        Try
            Dim lstCampos As New List(Of String)
            Dim lstConstantes As New List(Of String)
            Dim lstVariableEntorno As New List(Of String)
            Dim tablaHash As New Hashtable
            Dim strEntorno() As String = Parameters.Split(" ")

            'Primero Separare los campos que estan entre corchetes
            For Each s As String In strEntorno
                If s.Contains("[") Then
                    lstCampos.Add(s)
                End If
                If (Not s.Contains("[")) AndAlso (Not s.Contains("&")) Then
                    lstConstantes.Add(s)
                End If
                If s.Contains("&") Then
                    lstVariableEntorno.Add(s)
                End If
            Next

            Return GetCleanList(lstCampos, lstVariableEntorno, lstConstantes)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Only the first item of each category is kept, under the keys "Campos", "Constantes" and
    ''' "Variable Entorno". For "[CVE] 10 &amp;USR" the result is CVE, 10 and USR.
    ''' </summary>
    Private Shared Function GetCleanList(ByVal Campos As List(Of String), ByVal VariableEntorno As List(Of String), ByVal Constantes As List(Of String)) As Hashtable
        Try
            Dim listaParametros As New Hashtable
            Dim Campo As String = ""
            Dim Tam As Integer = 0
            For Each s As String In Campos
                If s.Contains("[") Then
                    ' This drops the first and last characters: "[CVE]" gives "CVE". A lone "["
                    ' makes Substring(0, -1) throw, so the method shows the message and returns
                    ' Nothing.
                    Campo = s.Substring(1)
                    Tam = Campo.Length
                    Campo = Campo.Substring(0, Tam - 1)
                    If Not listaParametros.ContainsKey("Campos") Then listaParametros.Add("Campos", $"{Campo}")
                End If
            Next

            For Each s As String In Constantes
                If (Not s.Contains("[")) AndAlso (Not s.Contains("&")) AndAlso (Not String.IsNullOrWhiteSpace(s)) Then
                    If Not listaParametros.ContainsKey("Constantes") Then listaParametros.Add("Constantes", $"{s}")
                End If
            Next


            For Each s As String In VariableEntorno
                If s.Contains("&") Then
                    ' Only the leading character is removed: "&USR" gives "USR".
                    Campo = s.Substring(1)
                    If Not listaParametros.ContainsKey("Variable Entorno") Then listaParametros.Add("Variable Entorno", $"{Campo}")
                End If
            Next

            Return listaParametros

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a Hashtable of lists: "F" for fields, "C" for constants and "E" for environment
    ''' variables. Any leftover text that fits none of them goes under "X". Null or blank input
    ''' returns Nothing.
    ''' </summary>
    Private Shared Function GetParametersLists(Parameters As String) As Hashtable
        Try
            If Parameters Is Nothing OrElse String.IsNullOrEmpty(Parameters.Trim()) Then Return Nothing

            Dim Campos As New List(Of String)
            Dim Constantes As New List(Of String)
            Dim VariableEntorno As New List(Of String)
            Dim palabra As String = String.Empty
            Dim espera As Boolean = False
            Dim tablaHash As New Hashtable
            tablaHash.Add("F", Campos)
            tablaHash.Add("C", Constantes)
            tablaHash.Add("E", VariableEntorno)

            ' A "[" starts a capture and "]" completes it. A second "[" or any "&" inside abandons
            ' the capture, so "[A[B]" and "[A&B]" add nothing. An empty "[]" is ignored.
            For Each c As String In Parameters
                If c = "[" Then espera = True

                If espera Then
                    palabra += c
                    If (c = "[" AndAlso palabra <> "[") OrElse c = "&" Then
                        espera = False
                        palabra = String.Empty
                    End If
                    If c = "]" Then
                        espera = False
                        If Not palabra.Trim() = "[]" Then
                            Campos.Add(palabra)
                        End If
                        palabra = String.Empty
                    End If
                End If

            Next
            ' An unterminated "[" at the end is discarded. Resetting the state here lets the "&"
            ' scan start clean.
            If espera Then
                espera = False
                palabra = String.Empty
            End If


            ' Every occurrence of each captured token is cut from Parameters before the brackets
            ' are stripped. "[CVE] 10 &USR" becomes " 10 &USR", with Campos holding "CVE".
            For i As Integer = 0 To Campos.Count - 1
                Parameters = Parameters.Replace(Campos(i), String.Empty)
                Campos(i) = Campos(i).Replace("[", String.Empty).Replace("]", String.Empty)
            Next

            ' A "&" token ends at a space, and "[", "]" or a second "&" abandons it. A
            ' space-terminated token keeps that trailing space, so "&USR " is stored as "USR ".
            For Each c As String In Parameters
                If c = "&" Then espera = True

                If espera Then
                    palabra += c
                    If c = "[" OrElse c = "]" OrElse (c = "&" AndAlso palabra <> "&") Then
                        espera = False
                        palabra = String.Empty
                    End If
                    If c = " " Then
                        espera = False
                        If Not palabra.Trim() = "&" Then
                            VariableEntorno.Add(palabra)
                        End If
                        palabra = String.Empty
                    End If
                End If
            Next

            ' A token still open at the end of the string is stored trimmed. A bare trailing "&"
            ' therefore ends up as an empty entry.
            If espera Then
                espera = False
                VariableEntorno.Add(palabra.Trim())
                palabra = String.Empty
            End If

            For i As Integer = 0 To VariableEntorno.Count - 1
                Parameters = Parameters.Replace(VariableEntorno(i), String.Empty)
                VariableEntorno(i) = VariableEntorno(i).Replace("&", String.Empty)
            Next

            Parameters = Parameters.Trim()
            ' The remaining space-separated words without "[", "]" or "&" become constants.
            ' Continuing the example, " 10 " yields "10".
            For Each s As String In Parameters.Split(" ")
                If s <> "" AndAlso Not s.Contains("[") AndAlso Not s.Contains("]") AndAlso Not s.Contains("&") Then
                    Constantes.Add(s.Trim)
                End If
            Next

            For i As Integer = 0 To Constantes.Count - 1
                Parameters = Parameters.Replace(Constantes(i), String.Empty)
            Next

            ' Whatever is left after removing all constants, such as a stray "abc]", is returned
            ' under "X".
            If Not String.IsNullOrEmpty(Parameters.Trim()) Then
                tablaHash.Add("X", Parameters.Trim())
            End If

            Return tablaHash
        Catch ex As Exception
            ' Errors are rethrown with a "GetParameters:" prefix. The original exception is not
            ' attached as InnerException.
            Throw New Exception($"GetParameters: {ex.Message}")
        End Try
    End Function
End Class

''' <summary>
''' Module members are reachable project-wide without qualification.
''' </summary>
Public Module Mod_Global
    Public gConfig As CLS_Config99
    ''' <summary>
    ''' The resource is looked up as "&lt;assembly name&gt;.&lt;ResourceName&gt;", so assembly "App"
    ''' and "logo.png" give "App.logo.png". GetManifestResourceStream returns Nothing when no such
    ''' resource exists, so callers must check the result.
    ''' </summary>
    Public Function GetResourceStream(ByVal ResourceName As String) As Stream
        Dim resourceStream As Stream = Nothing
        Dim sAssembly As String
        Try
            sAssembly = Assembly.GetExecutingAssembly.GetName.Name
            resourceStream = Assembly.GetExecutingAssembly.GetManifestResourceStream(String.Format("{0}.{1}", sAssembly, ResourceName))
        Catch ex As Exception
            MessageBox.Show(String.Format("GetResourceStream: {0}", ex.Message))
        End Try
        Return resourceStream
    End Function
End Module
