' Stand-in for the MINETRA host's CoreFoundation library: the book registry (DBCONF_BLOQ joined
' to DBMAESTRA), book documents and datasets on their header and detail tables, and the plain
' tables of systems, projects and folios, written from the plug-in's calls.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports Db = LORVAVEX.PROCNASA.DataAccess.SqlHelper

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

    Public Class CLS_BookInfo
        Public Property Id As Integer
        Public Property Name As String
        Public Property HeaderTableName As String
        Public Property DetailTableName As String
    End Class

    Public Class CLS_Template_Fields
        Public Property FieldName As String
    End Class

    ''' <summary>The fields of a book's header ("E") or detail ("D") template: its table's own columns.</summary>
    Public Class CLS_Template_Field_Collection
        Inherits List(Of CLS_Template_Fields)

        Public Shared Function getTemplateFields(bookId As Integer, seccion As String) As CLS_Template_Field_Collection
            Dim libro = New BusinessLayer.CLS_Book().GetBook(bookId)
            Dim res As New CLS_Template_Field_Collection
            If libro Is Nothing Then Return res
            Dim tabla = If(String.Equals(seccion, "D", StringComparison.OrdinalIgnoreCase), libro.DetailTableName, libro.HeaderTableName)
            For Each c As DataColumn In Db.ExecuteDatatable($"SELECT * FROM {tabla} LIMIT 0", PROCNASA.GLOBAL.CONFIG.SystemConnectionString).Columns
                If Not {"CVE_ENC", "CVE_BLOQ", "IDDET"}.Contains(c.ColumnName.ToUpper) Then res.Add(New CLS_Template_Fields With {.FieldName = c.ColumnName})
            Next
            Return res
        End Function
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

    Public Class CLS_Book
        Inherits CLS_BookInfo

        ''' <summary>The book named so in DBCONF_BLOQ (a String), or with that DBMAESTRA id (a number); Nothing when absent.</summary>
        Public Function GetBook(libro As Object) As CLS_Book
            Dim porNombre = TypeOf libro Is String
            Dim dt = Db.ExecuteDatatable("SELECT M.id, B.DES_BLOQ, M.TAB_ENC, M.TAB_DET FROM DBMAESTRA M INNER JOIN DBCONF_BLOQ B ON B.CVE_BLOQ = M.CVE_BLOQ WHERE B.ESTATUS = 'A' AND " &
                                         If(porNombre, "B.DES_BLOQ = @l", "M.id = @l"), PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@l", libro))
            If dt.Rows.Count = 0 Then Return Nothing
            Dim r = dt.Rows(0)
            Return New CLS_Book With {.Id = CInt(r("id")), .Name = r("DES_BLOQ").ToString, .HeaderTableName = r("TAB_ENC").ToString, .DetailTableName = r("TAB_DET").ToString}
        End Function
    End Class

    ''' <summary>One document of a book: its header row and detail rows.</summary>
    Public Class CLS_Book_Document
        Private ReadOnly _libro As CLS_BookInfo
        Public Property dtEnc As DataTable
        Public Property dtDet As DataTable

        Public Sub New(libro As CLS_BookInfo)
            _libro = libro
        End Sub

        Public Sub SetNumDocto(numDoc As Integer)
            If _libro Is Nothing Then Return
            Dim cn = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            dtEnc = Db.ExecuteDatatable($"SELECT * FROM {_libro.HeaderTableName} WHERE NUM_DOC = @n", cn, New SqlParameter("@n", numDoc))
            If Not String.IsNullOrEmpty(_libro.DetailTableName) Then
                dtDet = Db.ExecuteDatatable($"SELECT * FROM {_libro.DetailTableName} WHERE NUM_DOC = @n ORDER BY IDDET", cn, New SqlParameter("@n", numDoc))
            End If
        End Sub

        ''' <summary>Writes the changed header and detail rows back.</summary>
        Public Sub Save()
            Guardar(dtEnc, _libro.HeaderTableName, {"CVE_ENC"})
            Guardar(dtDet, _libro.DetailTableName, {"CVE_ENC", "IDDET"})
        End Sub

        ''' <summary>UPDATE of each changed row of the table, by its key columns.</summary>
        Friend Shared Sub Guardar(dt As DataTable, tabla As String, claves As String())
            If dt Is Nothing Then Return
            For Each r As DataRow In dt.Rows
                If r.RowState <> DataRowState.Modified Then Continue For
                Dim pars As New List(Of SqlParameter), sets As New List(Of String)
                For i = 0 To dt.Columns.Count - 1
                    pars.Add(New SqlParameter("@p" & i, r(i)))
                    If Not claves.Contains(dt.Columns(i).ColumnName.ToUpper) Then sets.Add($"{dt.Columns(i).ColumnName} = @p{i}")
                Next
                Dim where = String.Join(" AND ", claves.Select(Function(k) $"{k} = @p{dt.Columns(k).Ordinal}"))
                Db.ExecuteNonQuery($"UPDATE {tabla} SET {String.Join(", ", sets)} WHERE {where}", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, pars.ToArray)
            Next
            dt.AcceptChanges()
        End Sub
    End Class

    ''' <summary>The header rows of a book that match a filter.</summary>
    Public Class CLS_BookDataset
        Private ReadOnly _tabla As String
        Public Property HeaderTable As DataTable

        Public Sub New(libro As String, filtro As String)
            Dim info = New CLS_Book().GetBook(libro)
            If info Is Nothing Then Return
            _tabla = info.HeaderTableName
            HeaderTable = Db.ExecuteDatatable($"SELECT * FROM {_tabla} WHERE {If(String.IsNullOrEmpty(filtro), "1=1", filtro)}", PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Sub

        Public Sub Update()
            CLS_Book_Document.Guardar(HeaderTable, _tabla, {"CVE_ENC"})
        End Sub
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks

    Public Class CLS_AccountingSystemInfo
        Public Property Id As Integer
        Public Property BookRelacionCuentaDepto As Integer
    End Class

    ''' <summary>Accounting systems (table SISTEMASCONTABLES).</summary>
    Public Class CLS_AccountingSystemBAL
        Public Function GetEntityObjects(id As Integer) As CLS_AccountingSystemInfo
            Dim dt = Db.ExecuteDatatable("SELECT Id, BookRelacionCuentaDepto FROM SISTEMASCONTABLES WHERE Id = @i", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@i", id))
            If dt.Rows.Count = 0 Then Return Nothing
            Return New CLS_AccountingSystemInfo With {.Id = CInt(dt.Rows(0)("Id")), .BookRelacionCuentaDepto = CInt(dt.Rows(0)("BookRelacionCuentaDepto"))}
        End Function
    End Class

    ''' <summary>Registration-plate folios (table MATRICULAS: the next folio of each plate series).</summary>
    Public Class CLS_MatriculaBAL
        Public Function GetFolio(matricula As String) As Integer
            Dim r = Db.ExecuteScalar("SELECT Folio FROM MATRICULAS WHERE Matricula = @m", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@m", matricula))
            Return If(r Is Nothing OrElse IsDBNull(r), 0, CInt(r))
        End Function

        Public Sub UpdateFol(matricula As String)
            Db.ExecuteNonQuery("UPDATE MATRICULAS SET Folio = Folio + 1 WHERE Matricula = @m", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@m", matricula))
        End Sub
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

    Public Class CLS_MAESTRA
        Public Property ConnectionString As String

        ''' <summary>Header table of the active book with that name; Nothing when absent.</summary>
        Public Function GetHeaderTableName(libro As String) As String
            Dim r = Db.ExecuteScalar("SELECT M.TAB_ENC FROM DBMAESTRA M INNER JOIN DBCONF_BLOQ B ON B.CVE_BLOQ = M.CVE_BLOQ WHERE B.ESTATUS = 'A' AND B.DES_BLOQ = @l",
                                     If(ConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString), New SqlParameter("@l", libro))
            Return If(r Is Nothing OrElse IsDBNull(r), Nothing, r.ToString)
        End Function
    End Class

    Public Class Functions
        Public Shared Function GetHeaderTableName(libro As String) As String
            Return New CLS_MAESTRA().GetHeaderTableName(libro)
        End Function
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
    Public Class CLS_SystemInfo
        Public Property Id As Integer
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
    ''' <summary>The host's systems (table SISTEMAS: Id, Clave).</summary>
    Public Class CLS_System
        Public Function GetEntityObject(clave As String) As EntityObjects.CLS_SystemInfo
            Dim r = Db.ExecuteScalar("SELECT Id FROM SISTEMAS WHERE Clave = @c", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@c", clave))
            If r Is Nothing OrElse IsDBNull(r) Then Return Nothing
            Return New EntityObjects.CLS_SystemInfo With {.Id = CInt(r)}
        End Function
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
    Public Class CLS_ProjectInfo
        Public Property Id As Integer
        Public Property EbookDatabase As String
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.CHK_NET.BusinessLayer
    ''' <summary>The host's projects, read from the XML file that appSettings "ProjectsFile" names.</summary>
    Public Class CLS_Project
        Public Function DeserializeProjects() As List(Of EntityObjects.CLS_ProjectInfo)
            Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(List(Of EntityObjects.CLS_ProjectInfo)))
            Using rd = IO.File.OpenRead(System.Configuration.ConfigurationManager.AppSettings("ProjectsFile"))
                Return CType(ser.Deserialize(rd), List(Of EntityObjects.CLS_ProjectInfo))
            End Using
        End Function
    End Class
End Namespace
