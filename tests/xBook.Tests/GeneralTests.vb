Imports LORVAVEX.MINETRA.xBook

''' <summary>General: the validation rules, field functions and handler of every project.</summary>
Public Class GeneralTests

    ''' <summary>
    ''' Form of book General, document 1, opened in the constructor. Each test gets its own instance
    ''' and a freshly built database.
    ''' </summary>
    Private ReadOnly forma As LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer.BookEditForm

    Public Sub New()
        ' Header 1 is seeded with Nombre 'Ana' and Activo 0, plus one detail line.
        NuevaBase("INSERT INTO dbEnc1 (CVE_ENC,CVE_BLOQ,NUM_DOC,Nombre,Activo) VALUES (1,1,1,'Ana',0)",
                  "INSERT INTO dbDet1 VALUES (1,1,1,'A1',2,10.5)")
        forma = Abrir("General", 1)
    End Sub

    ''' <summary>
    ''' Writes the value into the field first, then runs the rule with that field's control as
    ''' sender.
    ''' </summary>
    Private Function Validar(regla As String, nombre As String, valor As String) As Tuple(Of Boolean, List(Of String))
        forma.objDocumentUI.WriteinHeaderField(nombre, valor)
        Return Ejecutar(Function() xBook.Validacion_Avanzada_(forma, Campo(forma, nombre), regla))
    End Function

    ''' <summary>
    ''' Parameters are set on the sender field before the call, because the function reads them
    ''' there. Passing Nothing clears the parameters left by an earlier call.
    ''' </summary>
    Private Function Funcion(funcionAvanzada As String, nombre As String, Optional parametros As String = Nothing) As Tuple(Of Boolean, List(Of String))
        Campo(forma, nombre).Field.FunctionInParameters = parametros
        Return Ejecutar(Function() xBook.Funcion_Avanzada_(forma, Campo(forma, nombre), funcionAvanzada))
    End Function

    <Fact>
    Public Sub Reglas_de_prueba_muestran_su_mensaje_y_la_segunda_exige_menos_de_5_caracteres()
        ' Prueba1 only informs, and returns True even for an empty name.
        Dim r = Validar("General_Prueba1", "Nombre", "")
        Assert.True(r.Item1)
        Assert.Contains("validación de prueba1", r.Item2.Single)
        ' Prueba2 passes 4 characters and rejects 5.
        Assert.True(Validar("General_Prueba2", "Nombre", "abcd").Item1)
        r = Validar("General_Prueba2", "Nombre", "abcde")
        Assert.False(r.Item1)
        Assert.Contains("menos de 5 caracteres", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub General_Email_rechaza_un_correo_mal_formado_y_acepta_vacio()
        ' A doubled '@' is rejected. Surrounding spaces and an empty value are both accepted.
        Dim r = Validar("General_Email", "Email", "ana@@mal")
        Assert.False(r.Item1)
        Assert.Contains("correo electrónico válido", r.Item2.Single)
        Assert.True(Validar("General_Email", "Email", " ana.lopez@empresa.com.mx ").Item1)
        Assert.True(Validar("General_Email", "Email", "").Item1)
    End Sub

    <Fact>
    Public Sub Reglas_de_RFC_por_formato()
        ' General_RFC checks the date part: month 13 in "011301" fails.
        Assert.True(Validar("General_RFC", "RFC", "AAA 010101AA1").Item1)
        Assert.False(Validar("General_RFC", "RFC", "AAA 011301AA1").Item1)
        ' PersonaFisica_RFC needs four letters. An empty value fails with a message showing
        ' ABCD800101AB1 as the expected form.
        Assert.True(Validar("PersonaFisica_RFC", "RFC", "ABCD800101AB1").Item1)
        Dim r = Validar("PersonaFisica_RFC", "RFC", "")
        Assert.False(r.Item1)
        Assert.Contains("ABCD800101AB1", r.Item2.Single)
        ' The dash variant requires the dashes and rejects the same RFC without them.
        Assert.True(Validar("PersonaFisica_RFCGuion", "RFC", "AAA-010101-AA1").Item1)
        Assert.False(Validar("PersonaFisica_RFCGuion", "RFC", "AAA010101AA1").Item1)
    End Sub

    <Fact>
    Public Sub PRUEBA_ObtenerFecha_muestra_la_fecha_del_campo()
        Dim r = Validar("PRUEBA_ObtenerFecha", "Fecha", "2026-12-15")
        Assert.True(r.Item1)
        Assert.Contains("15/12/2026", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub Sinf_FormatoDecimal_da_dos_decimales_y_rechaza_texto()
        ' "12" is rewritten as "12.00". Text fails with a message naming the rule.
        Assert.True(Validar("Sinf_FormatoDecimal", "Importe", "12").Item1)
        Assert.Equal("12.00", forma.objDocumentUI.GetFieldValue("Importe"))
        Dim r = Validar("Sinf_FormatoDecimal", "Importe", "doce")
        Assert.False(r.Item1)
        Assert.Contains("sinf_FormatoDecimal", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub Funciones_de_prueba_y_mayusculas()
        ' Prueba1 only shows its message. Prueba2 writes 10.55 into Importe.
        Dim r = Funcion("General_FuncionPrueba1", "Nombre")
        Assert.True(r.Item1)
        Assert.Contains("función de prueba1", r.Item2.Single)
        Assert.True(Funcion("General_FuncionPrueba2", "Importe").Item1)
        Assert.Equal("10.55", forma.objDocumentUI.GetFieldValue("Importe"))
        ' The upper-casing keeps accents: "ó" becomes "Ó".
        forma.objDocumentUI.WriteinHeaderField("Nombre", "ana lópez")
        Assert.True(Funcion("ConvierteAMayusculas", "Nombre").Item1)
        Assert.Equal("ANA LÓPEZ", forma.objDocumentUI.GetFieldValue("Nombre"))
    End Sub

    <Fact>
    Public Sub Importes_en_letra()
        ' 1024.10 becomes "MIL VEINTICUATRO  10/100", with two spaces before the cents.
        forma.objDocumentUI.WriteinHeaderField("TOTALAPAGAR", "1024.10")
        Assert.True(Funcion("TotalAPagarALetra", "ImporteLetra").Item1)
        Assert.Equal("MIL VEINTICUATRO  10/100", forma.objDocumentUI.GetFieldValue("ImporteLetra"))
        ' With "[ImporteLetra]" as parameter, the words go into that field and have no cents.
        Assert.True(Funcion("NumeroALetra", "TOTALAPAGAR", "[ImporteLetra]").Item1)
        Assert.Equal("MIL VEINTICUATRO", forma.objDocumentUI.GetFieldValue("ImporteLetra"))
    End Sub

    <Fact>
    Public Sub Un_total_en_cero_no_se_escribe_en_letra()
        ' A zero total returns False and leaves ImporteLetra blank.
        forma.objDocumentUI.WriteinHeaderField("TOTALAPAGAR", "0")
        Assert.False(Funcion("TotalAPagarALetra", "ImporteLetra").Item1)
        Assert.Equal("", forma.objDocumentUI.GetFieldValue("ImporteLetra"))
    End Sub

    <Fact>
    Public Sub Habilitar_Deshabilitar_Campos_sigue_la_casilla_y_el_signo_de_admiracion()
        ' The list is split on ';', so the trailing ';' is harmless. A checked box enables RFC and
        ' disables the '!' field Email; an unchecked box reverses both.
        forma.objDocumentUI.WriteinHeaderField("Activo", True)
        Assert.True(Funcion("Habilitar_Deshabilitar_Campos", "Activo", "RFC;!Email;").Item1)
        Assert.True(Campo(forma, "RFC").Enabled)
        Assert.False(Campo(forma, "Email").Enabled)
        forma.objDocumentUI.WriteinHeaderField("Activo", False)
        Funcion("Habilitar_Deshabilitar_Campos", "Activo", "RFC;!Email;")
        Assert.False(Campo(forma, "RFC").Enabled)
        Assert.True(Campo(forma, "Email").Enabled)
    End Sub

    <Fact>
    Public Sub Regex_rechaza_lo_que_no_cumple_el_patron_con_su_mensaje()
        ' The text in [msg=...] after the pattern is the failure message. The dialog text ends
        ' with "| Solo números -> OK".
        forma.objDocumentUI.WriteinHeaderField("RFC", "12a")
        Dim r = Funcion("Regex", "RFC", "^\d+$[msg=Solo números]")
        Assert.False(r.Item1)
        Assert.EndsWith("| Solo números -> OK", r.Item2.Single)
        forma.objDocumentUI.WriteinHeaderField("RFC", "123")
        Assert.True(Funcion("Regex", "RFC", "^\d+$[msg=Solo números]").Item1)
        ' An unbalanced parenthesis returns False with an error about the pattern instead of
        ' throwing.
        r = Funcion("Regex", "RFC", "^(\d+$")
        Assert.False(r.Item1)
        Assert.Contains("Error en el patrón", r.Item2.Single)
    End Sub

    <Fact>
    Public Sub deshabilitacontroles_deja_de_solo_lectura_encabezado_y_detalle()
        ' The name has a leading space and mixed case and still resolves to the handler.
        Assert.True(BookEventHandlers.ExecuteHandler(forma, " DeshabilitaControles", "", ""))
        Assert.True(CType(Campo(forma, "Nombre").Editor, TextBox).ReadOnly)
        ' Checking that columns exist first keeps Assert.All from passing on an empty grid.
        Assert.NotEmpty(forma.dgvdetail.Columns)
        Assert.All(forma.dgvdetail.Columns.Cast(Of DataGridViewColumn), Sub(c) Assert.True(c.ReadOnly))
    End Sub

End Class
