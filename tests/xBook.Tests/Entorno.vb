Imports LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer
Imports LORVAVEX.PROCNASA.DataAccess

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the host does around a rule, function or handler: a database made from db/schema.sql plus the test's
''' rows, the document open in the host's form, and the dialogs answered.</summary>
Public Module Entorno

    ''' <summary>The SQL Server stand-in, on a free port, for the code that opens its own SqlConnection.</summary>
    Private _servidor As SqlServer.Servidor

    Public Function NuevaBase(ParamArray sentencias As String()) As String
        ' The forms of the previous test are closed, so that they do not pile up.
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            If Not f.InvokeRequired Then f.Dispose()
        Next
        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".db")
        If _servidor Is Nothing Then
            _servidor = New SqlServer.Servidor(0)
            _servidor.Iniciar()
        End If
        Dim cadena = $"Data Source=127.0.0.1,{_servidor.Puerto};Initial Catalog={archivo};User ID=xbook;Password=xbook;Pooling=false"
        With LORVAVEX.PROCNASA.GLOBAL.CONFIG
            .SystemConnectionString = cadena : .CONN_STRING_BOOK = cadena : .EstuderConnectionString = cadena
        End With
        SqlHelper.ExecuteNonQuery(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")), cadena)
        For Each s In sentencias
            SqlHelper.ExecuteNonQuery(s, cadena)
        Next
        Return cadena
    End Function

    Public Function Abrir(libro As String, numDoc As Integer, ParamArray campos As String()) As BookEditForm
        Dim forma = BookEditForm.Abrir(libro, numDoc)
        For Each c In campos
            forma.objDocumentUI.WriteinHeaderField(c.Split("="c)(0), c.Substring(c.IndexOf("="c) + 1))
        Next
        Return forma
    End Function

    ''' <summary>Runs the call with the dialogs answered; gives its result and the dialogs' texts.</summary>
    Public Function Ejecutar(llamada As Func(Of Boolean), ParamArray respuestas As String()) As Tuple(Of Boolean, List(Of String))
        Using c As New Contestador(respuestas)
            Dim r = llamada()
            Application.DoEvents()
            Return Tuple.Create(r, c.Dialogos)
        End Using
    End Function

    Public Function Campo(forma As BookEditForm, nombre As String) As CTRL_BASE
        Return forma.objDocumentUI.Campo(nombre)
    End Function

End Module
