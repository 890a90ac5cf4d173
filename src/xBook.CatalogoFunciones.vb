' Builds the catalog of special functions that the form designer can attach to capture fields, and
' holds a few validation routines that check a field's text. Get_Funcion_Avanzada_ returns a new
' DataTable of rows with ID, NOMBRE, DESCRIPCION and CODIGO, where CODIGO is Visual Basic source
' kept as text, or empty when the row only names and describes a function. The validators take the
' triggering control as a late-bound Object, read sender.Editor.Text, show a message box on bad
' input and return Boolean. That member access on Object compiles only with Option Strict Off. No
' fields or shared state are kept, so the methods can be called in any order.
Partial Public Class xBook

#Region "Funciones Especiales"

    ''' <summary>
    ''' Builds the table from scratch on every call by filling one reused DataRow variable per entry
    ''' and adding it, so callers get their own copy and may change it freely. The rows and their
    ''' order are the same for any Proyecto value, since the parameter is not read. Rows come out in
    ''' the order they are added here.
    ''' </summary>
    Public Shared Function Get_Funcion_Avanzada_(Proyecto As String) As DataTable

        'objeto para almacenar las funciones
        Dim dtValAvanc As New DataTable
        ' Columns are added without a type, so DataColumn defaults each to String. ID is stored as
        ' text, for example "10" and not the number 10, which matters to any caller that sorts or
        ' compares by ID.
        dtValAvanc.Columns.Add("ID")
        dtValAvanc.Columns.Add("NOMBRE")
        dtValAvanc.Columns.Add("DESCRIPCION")
        dtValAvanc.Columns.Add("CODIGO")

        Dim drValAvanc As DataRow

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 1
        drValAvanc("NOMBRE") = "General_FuncionPrueba1"
        drValAvanc("DESCRIPCION") = "Esta es una funcion de prueba"
        ' The stored code is only statement lines with no Function header, unlike row 2, so
        ' whatever compiles CODIGO must accept both a bare body and a full function text.
        drValAvanc("CODIGO") = "MsgBox('Esta es una función de prueba1')" & vbCrLf
        drValAvanc("CODIGO") &= "Return False" & vbCrLf
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 2
        drValAvanc("NOMBRE") = "General_FuncionPrueba2"
        drValAvanc("DESCRIPCION") = "Esta es una función que que regresa el tipo de cambio"
        ' This stored function takes only sender and writes into sender.Textbox. Later entries
        ' such as TotalAPagarALetra take (Book, sender) instead, so the signatures in the catalog
        ' are not uniform.
        drValAvanc("CODIGO") = "Private Shared Function General_FuncionPrueba2(ByVal sender As Object) As Boolean" & vbCrLf
        drValAvanc("CODIGO") &= "  MsgBox('El tipo de cambio es de 10.55')" & vbCrLf
        drValAvanc("CODIGO") &= "  sender.Textbox.Text = '10.55'" & vbCrLf
        drValAvanc("CODIGO") &= "  Return True" & vbCrLf
        drValAvanc("CODIGO") &= "End Function" & vbCrLf
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 3
        drValAvanc("NOMBRE") = "EventoDuracPrecio"
        drValAvanc("DESCRIPCION") = "Esta es una función es para Sistema EVENTOS y ejecuta las VALIDACIONES T CALCULOS"
        ' An empty CODIGO means the row carries only a name and description; this table holds no
        ' source for it. The same holds for every later row whose CODIGO is set to "".
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 4
        drValAvanc("NOMBRE") = "DorrariaEventoDuracPrecio"
        drValAvanc("DESCRIPCION") = "Esta es una función es para Sistema Salones-RenteBex y ejecuta las VALIDACIONES y CALCULOS"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 5
        drValAvanc("NOMBRE") = "CamBanqEventoDuracPrecio"
        drValAvanc("DESCRIPCION") = "Esta es una función es para Sistema Eventos-Cyverix y ejecuta las VALIDACIONES y CALCULOS"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)


        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 6
        drValAvanc("NOMBRE") = "VillBanqEventoDuracPrecio"
        drValAvanc("DESCRIPCION") = "Esta es una función es para Sistema Eventos-La Villa y ejecuta las VALIDACIONES y CALCULOS"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 6
        drValAvanc("NOMBRE") = "VillBanqEventoDuracPrecio"
        drValAvanc("DESCRIPCION") = "Esta es una función es para Sistema Eventos-La Villa y ejecuta las VALIDACIONES y CALCULOS"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        ' AppendLine ends each line with Environment.NewLine, so the stored text keeps the same
        ' line-per-statement shape as the rows built with & vbCrLf.
        Dim CodigoFuncionConvierteAMayusculas As New Text.StringBuilder
        CodigoFuncionConvierteAMayusculas.AppendLine("Private Shared Function ConvierteAMayusculas(ByVal sender As Object) As Boolean")
        CodigoFuncionConvierteAMayusculas.AppendLine("   Try")
        CodigoFuncionConvierteAMayusculas.AppendLine("       If sender IsNot Nothing Then")
        CodigoFuncionConvierteAMayusculas.AppendLine("           Dim txtField As TextBox = sender.txtField")
        CodigoFuncionConvierteAMayusculas.AppendLine("           txtField.CharacterCasing = CharacterCasing.Upper")
        CodigoFuncionConvierteAMayusculas.AppendLine("       End If")
        CodigoFuncionConvierteAMayusculas.AppendLine("   Catch ex As Exception")
        CodigoFuncionConvierteAMayusculas.AppendLine("       MessageBox.Show('ConvierteAMayusculas: ' & ex.Message)")
        CodigoFuncionConvierteAMayusculas.AppendLine("   End Try")
        CodigoFuncionConvierteAMayusculas.AppendLine("End Function")
        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 7
        drValAvanc("NOMBRE") = "ConvierteAMayusculas"
        drValAvanc("DESCRIPCION") = "Esta función convierte el contenido de un campo a mayúsculas."
        drValAvanc("CODIGO") = CodigoFuncionConvierteAMayusculas
        dtValAvanc.Rows.Add(drValAvanc)


        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 8
        drValAvanc("NOMBRE") = "Aldevia_NoFacturar"
        drValAvanc("DESCRIPCION") = "Esta función verifica si han seleccionado facturar el servicio o no, en caso de que no quieran facturar el servicio, se bloquea el campo de totales y se inicializa el monto en 1. En caso de que si lo quieran facturar se vuelve a habilitar el campo de monto."
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)


        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 9
        drValAvanc("NOMBRE") = "ZenreVik"
        drValAvanc("DESCRIPCION") = "Para considerar varios costos de producto"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)


        ' Inside these literals a doubled quote such as ""Book"" becomes one quote character. The
        ' stored source therefore has real VB string literals, for example
        ' GetFieldValue("TOTALAPAGAR"), and it includes its own ''' summary block.
        Dim CodigoFuncionTotalAPagarALetra As New Text.StringBuilder
        CodigoFuncionTotalAPagarALetra.AppendLine("''' <summary>")
        CodigoFuncionTotalAPagarALetra.AppendLine("''' Función que convierte el total a pagar a letras y lo escribe en el campo que manda llamar la funcion especial.")
        CodigoFuncionTotalAPagarALetra.AppendLine("''' </summary>")
        CodigoFuncionTotalAPagarALetra.AppendLine("''' <param name=""Book"">Formulario de captura.</param>")
        CodigoFuncionTotalAPagarALetra.AppendLine("''' <param name=""sender"">Caja de texto en la cual se debe dejar el total en letra.</param>")
        CodigoFuncionTotalAPagarALetra.AppendLine("''' <returns>Regresa verdadero si la funcion escribió la cantidad en letra de forma satisfactoria.</returns>")
        CodigoFuncionTotalAPagarALetra.AppendLine("''' <remarks></remarks>")
        CodigoFuncionTotalAPagarALetra.AppendLine("Public Shared Function TotalAPagarALetra(ByVal Book As Object, ByVal sender As Object) As Boolean")
        CodigoFuncionTotalAPagarALetra.AppendLine("   Try")
        CodigoFuncionTotalAPagarALetra.AppendLine("      ' objDocumentUI es un objeto en el book que contiene funciones que permite trabajar con los controles de la captura...")
        CodigoFuncionTotalAPagarALetra.AppendLine("      If Book.objDocumentUI IsNot Nothing Then")
        CodigoFuncionTotalAPagarALetra.AppendLine("         ' Obtenemos los valores del campo donde se encuentra el valor numérico (TOTALAPAGAR)...")
        ' The stored code reads the TOTALAPAGAR field through Book.objDocumentUI and rounds it to
        ' two decimals. If the total is zero or negative, nothing is written and the function
        ' falls through to return False.
        CodigoFuncionTotalAPagarALetra.AppendLine("         Dim iTotaPagar As Decimal = Math.Round(CDbl(Book.objDocumentUI.GetFieldValue(""TOTALAPAGAR"")), 2)")
        CodigoFuncionTotalAPagarALetra.AppendLine("         If iTotaPagar > 0 Then")
        CodigoFuncionTotalAPagarALetra.AppendLine("            ' Obtenemos la parte entera y la parte fraccionaria...")
        ' Works out the fraction by slicing the formatted text. For 1234.5, Format gives
        ' "1,234.50", largo is 8, and Mid from position 6 gives ".50". This assumes a
        ' one-character decimal separator followed by two digits.
        CodigoFuncionTotalAPagarALetra.AppendLine("            Dim largo As Integer = Len(CStr(Format(iTotaPagar, ""###,###.00"")))")
        CodigoFuncionTotalAPagarALetra.AppendLine("            Dim decimales As String = Mid(CStr(Format(iTotaPagar, ""###,###.00"")), largo - 2)")
        CodigoFuncionTotalAPagarALetra.AppendLine("            ' Obtemnemos la cantidad con letra...")
        ' Continuing the example, 1234.5 - ".50" converts the text implicitly and yields 1234,
        ' which is turned into words. Mid(".50", 2) gives "50", so the written result is the words
        ' for 1234, then two spaces, then "50/100".
        CodigoFuncionTotalAPagarALetra.AppendLine("            Dim sTotaPagar As String = LORVAVEX.PROCNASA.BusinessLayer.CLS_Numeric.Num2Text(iTotaPagar - decimales) & ""  "" & Mid(decimales, Len(decimales) - 1) & ""/100""")
        CodigoFuncionTotalAPagarALetra.AppendLine("            If sTotaPagar.Trim <> """" Then")
        CodigoFuncionTotalAPagarALetra.AppendLine("               ' Lo escribimos en el campo TOTALCONLETRA...")
        ' Writes into the field that triggered the function, whose name comes from
        ' sender.Field.FieldName, rather than a fixed field name. Any exception raised along the
        ' way is shown in a message box, and the function then returns False.
        CodigoFuncionTotalAPagarALetra.AppendLine("               Book.objDocumentUI.WriteinHeaderField(sender.Field.FieldName, sTotaPagar)")
        CodigoFuncionTotalAPagarALetra.AppendLine("               Return True")
        CodigoFuncionTotalAPagarALetra.AppendLine("            End If")
        CodigoFuncionTotalAPagarALetra.AppendLine("         End If")
        CodigoFuncionTotalAPagarALetra.AppendLine("      End If")
        CodigoFuncionTotalAPagarALetra.AppendLine("   Catch ex As Exception")
        CodigoFuncionTotalAPagarALetra.AppendLine("      MessageBox.Show(String.Format(""TotalAPagarALetra: {0}"", ex.Message))")
        CodigoFuncionTotalAPagarALetra.AppendLine("   End Try")
        CodigoFuncionTotalAPagarALetra.AppendLine("End Function")
        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 10
        drValAvanc("NOMBRE") = "TotalAPagarALetra"
        drValAvanc("DESCRIPCION") = "Función que convierte el campo TOTALAPAGAR del book a letra y lo escribe en el campo donde ha configurado esta función."
        drValAvanc("CODIGO") = CodigoFuncionTotalAPagarALetra.ToString
        dtValAvanc.Rows.Add(drValAvanc)

        ' The stored function copies the country and state of a pre-invoice into the current form.
        ' It reads the document number from the field that fired it, finds the header table,
        ' fetches one row and writes every column into a header field of the same name.
        Dim ObtenPaisEstadoDePrefactura As New Text.StringBuilder
        ObtenPaisEstadoDePrefactura.AppendLine("'   RAMON Transportes Delta")
        ObtenPaisEstadoDePrefactura.AppendLine("''' <summary>")
        ObtenPaisEstadoDePrefactura.AppendLine("''' Función para Transportes Delta (Implementa Ramon, programa Ernesto pues ya que) Esta funcion importa el pais y estado de la prefactura a unos campos de la carta porte.")
        ObtenPaisEstadoDePrefactura.AppendLine("''' </summary>")
        ObtenPaisEstadoDePrefactura.AppendLine("''' <param name=""Book"">Formulario que contiene todo la pantalla de captura.</param>")
        ObtenPaisEstadoDePrefactura.AppendLine("''' <param name=""Sender"">Campo que provocó que la función se disparara.</param>")
        ObtenPaisEstadoDePrefactura.AppendLine("''' <returns>Regresa verdadero si la función se ejecuta de forma correcta.</returns>")
        ObtenPaisEstadoDePrefactura.AppendLine("''' <remarks></remarks>")
        ObtenPaisEstadoDePrefactura.AppendLine("Public Shared Function ObtenPaisEstadoDePrefactura(ByVal Book As Object, ByVal Sender As Object) As Boolean")
        ObtenPaisEstadoDePrefactura.AppendLine("   Try")
        ObtenPaisEstadoDePrefactura.AppendLine("      ' Obtenemos el documento de la cotización...")
        ObtenPaisEstadoDePrefactura.AppendLine("      Dim PrefacturaDocument As String = Sender.Editor.EditValue")
        ' Continues only when the editor value is non-empty and numeric, because the number is
        ' placed unquoted into the NUM_DOC filter further down.
        ObtenPaisEstadoDePrefactura.AppendLine("      If Not String.IsNullOrEmpty(PrefacturaDocument) AndAlso IsNumeric(PrefacturaDocument) Then")
        ObtenPaisEstadoDePrefactura.AppendLine("         ' Obtenemos el nombre de la tabla de encabezado de las prefacturas...")
        ' The header table name is not fixed. It is looked up by joining the master table to the
        ' block configuration, keeping only the block with that description and status 'A'. An
        ' empty result stops the function quietly.
        ObtenPaisEstadoDePrefactura.AppendLine("         Dim SQL As String = ""select m.tab_enc from dbMaestra m left outer join dbconf_bloq b on (m.cve_bloq = b.cve_bloq) where b.des_Bloq = 'eFact_SAAA09' and b.estatus = 'A';""")
        ObtenPaisEstadoDePrefactura.AppendLine("         Dim TableName As String = PROCNASA.DataAccess.SqlHelper.ExecuteScalar(SQL, PROCNASA.CONFIG.SystemConnectionString)")
        ObtenPaisEstadoDePrefactura.AppendLine("         If Not String.IsNullOrEmpty(TableName) Then")
        ' The table name and document number are spliced in with String.Format. The eight selected
        ' column names must match header field names on the target form, because the loop below
        ' writes by column name.
        ObtenPaisEstadoDePrefactura.AppendLine("            Sql = String.Format(""select IdCountrySF, CountrySF, IdStateSF, StateSF, IdCountryST, CountryST, IdStateSt, StateST from {0} where NUM_DOC = {1}"", TableName, PrefacturaDocument)")
        ObtenPaisEstadoDePrefactura.AppendLine("            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Sql, PROCNASA.CONFIG.SystemConnectionString)")
        ObtenPaisEstadoDePrefactura.AppendLine("            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then")
        ObtenPaisEstadoDePrefactura.AppendLine("                For Each Column As DataColumn In dt.Columns")
        ' Only the first row is used, even if NUM_DOC matches several. Each value is turned into
        ' text and trimmed before writing, so a database null becomes an empty string.
        ObtenPaisEstadoDePrefactura.AppendLine("                   Book.objDocumentUI.WriteinHeaderField(Column.ColumnName, dt.Rows(0)(Column.ColumnName).ToString.Trim())")
        ObtenPaisEstadoDePrefactura.AppendLine("                Next")
        ObtenPaisEstadoDePrefactura.AppendLine("            End If")
        ObtenPaisEstadoDePrefactura.AppendLine("         End If")
        ObtenPaisEstadoDePrefactura.AppendLine("      End If")
        ObtenPaisEstadoDePrefactura.AppendLine("   Catch ex As Exception")
        ObtenPaisEstadoDePrefactura.AppendLine("      MessageBox.Show(String.Format(""ObtePaisEstadoDePrefactura: {0}"", ex.Message))")
        ObtenPaisEstadoDePrefactura.AppendLine("   End Try")
        ObtenPaisEstadoDePrefactura.AppendLine("End Function")
        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 11
        drValAvanc("NOMBRE") = "NorvoVia_ObtenPaisEstadoDePrefactura"
        drValAvanc("DESCRIPCION") = "Función que carga de la prefactura los datos de pais y estado de la prefactura a la carta porte."
        drValAvanc("CODIGO") = ObtenPaisEstadoDePrefactura.ToString
        dtValAvanc.Rows.Add(drValAvanc)

        'ObtenerCuentasReferenciadas
        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 12
        drValAvanc("NOMBRE") = "ObtenerCuentasReferenciadas"
        drValAvanc("DESCRIPCION") = "Función para obtener Cuentas Referenciadas de Dinero Electronico."
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        'GetProjectOrderDescription
        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 13
        drValAvanc("NOMBRE") = "GetProjectOrderDescription"
        drValAvanc("DESCRIPCION") = "Función que permite obtener los datos de detalle de una orden de proyecto."
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        'cxcObtenerFacturasDelCliente
        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 14
        drValAvanc("NOMBRE") = "cxcObtenerFacturasDelCliente"
        drValAvanc("DESCRIPCION") = "Función para obtener en CXC las Facturas Del Cliente."
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        'MinetraMatricula
        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 15
        drValAvanc("NOMBRE") = "MinetraMatricula"
        drValAvanc("DESCRIPCION") = "Función para generar un número único de Matrícula (función de Minetra interna)."
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        'NumeroALetra
        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 16
        drValAvanc("NOMBRE") = "NumeroALetra"
        drValAvanc("DESCRIPCION") = "Esta funcion convierte el valor de un campo numérico y escribe el valor en letra en un campo Texto. Para su correcto funcionamiento esta función se debe configurar en el campo numérico. En PARAMETROS DE ENTRADA debe configurar el campo texto donde desea que se escriba el valor en letra."
        ' Unlike the entries before it, this code is a bare body that uses InParameters, Book and
        ' Sender without declaring them. It therefore only compiles where the runner supplies
        ' those three names.
        Dim sCodigoNumeroALetra As New Text.StringBuilder
        sCodigoNumeroALetra.AppendLine("' Validación del parametros de Entrada...")
        ' The parameter text is split on spaces and only the first token is used, so
        ' "[CantidadEnLetra] extra" targets CantidadEnLetra and ignores the rest.
        sCodigoNumeroALetra.AppendLine("Dim aInParameters() As String = InParameters.Split("" "")")
        sCodigoNumeroALetra.AppendLine("If aInParameters Is Nothing OrElse aInParameters.Count <= 0 Then")
        sCodigoNumeroALetra.AppendLine("MessageBox.Show(""Debe especificar el nombre del campo donde se escribirá el texto. Ejemplo [CantidadEnLetra]"")")
        sCodigoNumeroALetra.AppendLine("Return False")
        sCodigoNumeroALetra.AppendLine("End If")
        sCodigoNumeroALetra.AppendLine("Dim CampoTexto As String = aInParameters(0)")
        ' Strips the square brackets, so "[CantidadEnLetra]" and "CantidadEnLetra" name the same
        ' target field.
        sCodigoNumeroALetra.AppendLine("CampoTexto = CampoTexto.Replace(""["", """").Replace(""]"", """")")
        sCodigoNumeroALetra.AppendLine("' objDocumentUI es un objeto en el book que contiene funciones que permite trabajar con los controles de la captura...")
        sCodigoNumeroALetra.AppendLine("If Book.objDocumentUI IsNot Nothing Then")
        ' The numeric source is the field this function is configured on, and the target is the
        ' parameter field. When objDocumentUI is Nothing, the body reaches no Return.
        sCodigoNumeroALetra.AppendLine("Book.objDocumentUI.CalculateNumber2Letter(Sender.Field.FieldName, CampoTexto)")
        sCodigoNumeroALetra.AppendLine("Return True")
        sCodigoNumeroALetra.AppendLine("End If")
        drValAvanc("CODIGO") = sCodigoNumeroALetra.ToString
        dtValAvanc.Rows.Add(drValAvanc)


        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 17
        drValAvanc("NOMBRE") = "Inventarios_ValidaEntradaTraspaso"
        drValAvanc("DESCRIPCION") = "Función que valida documento de entrada para traspaso de almacenes "
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        'SINF_CategoriaCuenta -----------
        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 18
        drValAvanc("NOMBRE") = "SINF_CategoriaCuenta"
        drValAvanc("DESCRIPCION") = "Función establece el Comportamiento de la Cuenta en la pantalla de Pólizas"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 19
        drValAvanc("NOMBRE") = "SINF_CveBusqueda2"
        drValAvanc("DESCRIPCION") = "Función que llena campo CveBusqueda2 en automático en la pantalla de Pólizas"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 20
        drValAvanc("NOMBRE") = "SINF_MuestraPagosAfacturas"
        drValAvanc("DESCRIPCION") = "Función que muestra los movimientos de una CveCtaContable-NumReferencia"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 21
        drValAvanc("NOMBRE") = "Clinica_ListaDePrecio"
        drValAvanc("DESCRIPCION") = "Función elegir Precio A o Precio B de catalogo de Precios"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)


        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 22
        drValAvanc("NOMBRE") = "Clinica_DependienteBeneficiario"
        drValAvanc("DESCRIPCION") = "Función si es Dependiente No, se llenan en automatico los datos del beneficiario con los del afiliado"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 23
        drValAvanc("NOMBRE") = "Clinica_CalcularEdad"
        drValAvanc("DESCRIPCION") = "Función para calcular edad en base a fecha de nacimiento"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 24
        drValAvanc("NOMBRE") = "Clinica_SINF_ExtraerNumAutorizacionXML"
        drValAvanc("DESCRIPCION") = "Función para ExtraerNumAutorizacionXML en CXP registro de facturas"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 25
        drValAvanc("NOMBRE") = "Clinica_ListaDePrecio_Polizas"
        drValAvanc("DESCRIPCION") = "Función elegir Precio A o Precio B de catalogo de Precios"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 26
        drValAvanc("NOMBRE") = "Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio"
        drValAvanc("DESCRIPCION") = "Función para traer la lista de precios a la pantalla de polizas pacientes, capturada desde el book de Admisiones"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 27
        drValAvanc("NOMBRE") = "Clinica_AccesoDirectoPoliza"
        drValAvanc("DESCRIPCION") = "Clinica_AccesoDirectoPoliza"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 28
        drValAvanc("NOMBRE") = "Clinica_cxcRetencion_DatosFactura"
        drValAvanc("DESCRIPCION") = "Clinica_cxcRetencion_DatosFactura"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 29
        drValAvanc("NOMBRE") = "Ecuador_DatosFacturaManual"
        drValAvanc("DESCRIPCION") = "Ecuador_DatosFacturaManual"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)


        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 30
        drValAvanc("NOMBRE") = "GSM_ContratosRentas_CalculaImporte"
        drValAvanc("DESCRIPCION") = "GSM_ContratosRentas_CalculaImporte"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 31
        drValAvanc("NOMBRE") = "GSM_Contratos_TipoDeRenta"
        drValAvanc("DESCRIPCION") = "GSM_Contratos_TipoDeRenta"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 32
        drValAvanc("NOMBRE") = "GSM_VentasRentaVariable_PeriodoMoneda"
        drValAvanc("DESCRIPCION") = "GSM_VentasRentaVariable_PeriodoMoneda"
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)


        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 33
        drValAvanc("NOMBRE") = "Habilitar_Deshabilitar_Campos"
        ' Each """" literal is a single double-quote character, so the stored description shows
        ' the example parameter wrapped in quotes: "RFC;!ResidenciaFiscal;!NumRegIdTrib".
        drValAvanc("DESCRIPCION") = "Habilita o deshabilita los campos recibidos como parámetros, ejemplo de parámetros: " & """" & "RFC;!ResidenciaFiscal;!NumRegIdTrib" & """" &
                                    ", usar el símbolo " & """" & "!" & """" & " para invertir la funcionalidad, en el ejemplo se habilitará el campo RFC y deshabilitará los campos !ResidenciaFiscal y !NumRegIdTrib."
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        drValAvanc = dtValAvanc.NewRow
        drValAvanc("ID") = 34
        drValAvanc("NOMBRE") = "Regex"
        ' The same quoting trick wraps both the example pattern and the [msg=...] override in
        ' quotes inside the description text.
        drValAvanc("DESCRIPCION") = "Valida el valor del campo en base a una expresión regular recibida como parámetro, ejemplo (solo letras y números): " & """" & "[a-zA-Z0-9]+" & """" & "; incluir el texto " & """" & "[msg=mi mensaje]" & """" & " para cambiar el mensaje de error default (el texto " & """" & "mi mensaje" & """" & " es de ejemplo)."
        drValAvanc("CODIGO") = ""
        dtValAvanc.Rows.Add(drValAvanc)

        ' The caller receives the filled table. Nothing else in this class keeps a reference to
        ' it.
        Return dtValAvanc

    End Function

    ''' <summary>
    ''' Takes no arguments, shows a fixed message and always returns True, so it never blocks
    ''' capture.
    ''' </summary>
    Private Shared Function General_Prueba1() As Boolean
        MsgBox("Esta es una función de validación de prueba1")
        Return True
    End Function

    ''' <summary>
    ''' Passes when the editor text is shorter than five characters. For example, "abcd" (4) returns
    ''' True and "abcde" (5) shows the message and returns False.
    ''' </summary>
    Private Shared Function General_Prueba2(ByVal sender As Object) As Boolean
        Try
            If sender.Editor.Text.Length < 5 Then
                Return True
            Else
                MsgBox("Debe ser de menos de 5 caracteres")
                Return False
            End If
        Catch ex As Exception
            ' After an error is shown, the function ends without a Return, so VB hands back the
            ' Boolean default False. The field is treated as invalid.
            MessageBox.Show("Error en la función General_Prueba2: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Accepts an empty field and rejects any other text that does not fully match the pattern. On
    ''' rejection it also moves focus back to the control so the user can correct it.
    ''' </summary>
    Private Shared Function General_Email(ByVal sender As Object) As Boolean
        Try
            Dim Regex As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
            Dim matches As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(sender.Editor.text.trim(), Regex)
            ' The text is trimmed before matching and before the empty check, so an entry of only
            ' spaces counts as empty and passes.
            If sender.Editor.text.trim() <> String.Empty AndAlso Not matches.Success Then
                MsgBox("Debe escribir un correo electrónico válido.")
                sender.focus()
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("xBook.General_Email: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' ClientForm is accepted to fit the (form, sender) signature but is not read. Validation
    ''' relies only on the sender's editor text.
    ''' </summary>
    Public Shared Function PersonaFisica_RFC(ByVal ClientForm As Object, ByVal sender As Object) As Boolean
        Try
            ' A length gate runs first. After trimming, only 12 or 13 characters reach the pattern
            ' check. "ABCD800101AB1" is 13, while an empty or 11-character entry is rejected here
            ' with the same message.
            If Len(sender.Editor.Text.Trim) = 13 OrElse Len(sender.Editor.Text.Trim) = 12 Then
                ' The final word on format belongs to the external persona-física RFC check. A 12-
                ' or 13-character text that fails it is rejected with the message below.
                If sender.Editor.text.trim() = String.Empty OrElse PROCNASA.BusinessLayer.CLS_RegEx.IsRFCValidPersonaFisica(sender.Editor.text.trim()) Then
                Else
                    MsgBox("Debe escribir un RFC válido. Ejemplo: ABCD800101AB1")
                    Return False
                End If
            Else
                MsgBox("Debe escribir un RFC válido. Ejemplo: ABCD800101AB1")
                Return False
            End If
            Return True
        Catch ex As Exception
            ' As in General_Prueba2, an exception shows the error and then returns the default
            ' False.
            MessageBox.Show("Error en la función PersonaFisica_RFC: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

End Class
