Imports LORVAVEX.MINETRA.xBook

Public Class CatalogoTests

    <Fact>
    Public Sub Validaciones_de_Fausto_y_de_otro_proyecto()
        Dim fausto = xBook.Get_Validacion_Avanzada_("Fausto")
        Dim otro = xBook.Get_Validacion_Avanzada_("Otro")
        Assert.Contains("NOMBRE", fausto.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' Fausto's catalog is expected to hold exactly two more rules than another project's, and
        ' General_Prueba1 is one of them; shared rules such as General_Email appear in both.
        Assert.Equal(otro.Rows.Count + 2, fausto.Rows.Count)
        Assert.Contains(fausto.Rows.Cast(Of DataRow), Function(r) CStr(r("NOMBRE")) = "General_Prueba1")
        Assert.DoesNotContain(otro.Rows.Cast(Of DataRow), Function(r) CStr(r("NOMBRE")) = "General_Prueba1")
        Assert.Contains(otro.Rows.Cast(Of DataRow), Function(r) CStr(r("NOMBRE")) = "General_Email")
    End Sub

    <Fact>
    Public Sub Funciones_avanzadas()
        ' An empty name is passed here to get the whole function catalog rather than a single
        ' entry.
        Dim funciones = xBook.Get_Funcion_Avanzada_("")
        Dim nombres = funciones.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NOMBRE"))).ToList
        Assert.Contains("EventoDuracPrecio", nombres)
        Assert.Contains("Aldevia_NoFacturar", nombres)
    End Sub

    <Fact>
    Public Sub Handlers_de_una_licencia_mas_los_comunes()
        ' With -1 only rows of LicenseCode 0 come back; with 5, the license-5 handlers join those
        ' common ones, while hiltonvalidanotacredito, which belongs to another license, stays out.
        Dim todos = BookEventHandlers.GetAvailableHandlers(-1)
        Dim lic5 = BookEventHandlers.GetAvailableHandlers(5)
        Assert.True(todos.Rows.Count > 0)
        Assert.True(todos.Rows.Cast(Of DataRow).All(Function(r) CInt(r("LicenseCode")) = 0))
        Assert.Contains(lic5.Rows.Cast(Of DataRow), Function(r) CStr(r("Name")) = "eventosnetcancelarevento")
        Assert.Contains(lic5.Rows.Cast(Of DataRow), Function(r) CStr(r("Name")) = "deshabilitacontroles")
        Assert.DoesNotContain(lic5.Rows.Cast(Of DataRow), Function(r) CStr(r("Name")) = "hiltonvalidanotacredito")
    End Sub

End Class
