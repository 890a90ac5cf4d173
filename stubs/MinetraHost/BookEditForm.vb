' Stand-in for the MINETRA host's document edit form and its field controls: one form shows one
' document of one book (header fields on a tab page, the detail grid, a detail-row editor), with
' the members that the plug-in reaches late-bound. Values typed into the fields go into the
' document's header or detail row.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.PresentationLayer

    Public Class FieldDefinition
        Public Property FieldName As String
        Public Property FunctionInParameters As String
    End Class

    ''' <summary>Text editor with the EditValue of the host's editors.</summary>
    Public Class TextEdit
        Inherits TextBox
        Public Property EditValue As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString)
            End Set
        End Property
    End Class

    Public Class CheckEdit
        Inherits CheckBox
        Public Property [ReadOnly] As Boolean
            Get
                Return AutoCheck = False
            End Get
            Set(value As Boolean)
                AutoCheck = Not value
            End Set
        End Property
        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = Not (value Is Nothing OrElse IsDBNull(value)) AndAlso CBool(value)
            End Set
        End Property
    End Class

    ''' <summary>A field control: its editor is bound to one column of the document's row.</summary>
    Public MustInherit Class CTRL_BASE
        Inherits UserControl
        Public Property Field As New FieldDefinition
        Public Property Editor As Control
        Public Property Mandatory As Boolean
        Protected Fila As DataRow

        Public ReadOnly Property nombre_campo As String
            Get
                Return Field.FieldName
            End Get
        End Property

        Public Property EditValue As Object
            Get
                Return Valor
            End Get
            Set(value As Object)
                Valor = value
            End Set
        End Property

        ''' <summary>The value GetFieldValue gives: the editor's text, a Date or a Boolean.</summary>
        Public Overridable Property Valor As Object
            Get
                Return Editor.Text
            End Get
            Set(value As Object)
                CType(Editor, TextEdit).EditValue = value
            End Set
        End Property

        ''' <summary>A field whose editor is a text box.</summary>
        Protected Sub IniciarTexto(fila As DataRow, campo As String, etiqueta As String)
            Iniciar(fila, campo, New TextEdit, etiqueta)
            AddHandler Editor.TextChanged, Sub() Guardar(Editor.Text)
        End Sub

        Protected Sub Iniciar(fila As DataRow, campo As String, control As Control, etiqueta As String)
            Name = campo : Field.FieldName = campo : Tag = etiqueta : Editor = control
            Me.Fila = fila
            Height = 24 : Width = 330
            Controls.Add(New Label With {.Text = campo, .Width = 120, .Dock = DockStyle.Left})
            control.Dock = DockStyle.Fill
            Controls.Add(control) : control.BringToFront()
            If fila IsNot Nothing AndAlso Not IsDBNull(fila(campo)) Then Valor = fila(campo)
        End Sub

        ''' <summary>Writes the value into the bound row, DBNull when it does not convert.</summary>
        Protected Sub Guardar(valor As Object)
            If Fila Is Nothing Then Return
            Dim col = Fila.Table.Columns(Field.FieldName)
            Try
                Fila(col) = If(valor Is Nothing OrElse (TypeOf valor Is String AndAlso CStr(valor) = "" AndAlso col.DataType IsNot GetType(String)), DBNull.Value, Convert.ChangeType(valor, col.DataType))
            Catch ex As Exception
                Fila(col) = DBNull.Value
            End Try
        End Sub

        ''' <summary>The field control for a column of the row, by the column's type.</summary>
        Public Shared Function Crear(fila As DataRow, col As DataColumn) As CTRL_BASE
            If col.DataType Is GetType(Boolean) Then Return New CTRL_CheckBox(fila, col.ColumnName)
            If col.DataType Is GetType(DateTime) Then Return New CTRL_FECHA(fila, col.ColumnName)
            If col.DataType Is GetType(String) Then Return New CTRL_TEXTO(fila, col.ColumnName)
            Return New CTRL_NUMERO(fila, col.ColumnName)
        End Function
    End Class

    Public Class CTRL_TEXTO
        Inherits CTRL_BASE
        Public Sub New(fila As DataRow, campo As String)
            IniciarTexto(fila, campo, "TEXTO")
        End Sub
    End Class

    Public Class CTRL_NUMERO
        Inherits CTRL_BASE
        Public Sub New(fila As DataRow, campo As String)
            IniciarTexto(fila, campo, "NUMERO")
        End Sub
    End Class

    Public Class CTRL_FECHA
        Inherits CTRL_BASE
        Public ReadOnly dtpField As New System.Windows.Forms.DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm:ss"}
        ''' <summary>No date captured: GetFieldValue gives "".</summary>
        Private _vacia As Boolean = True

        Public Sub New(fila As DataRow, campo As String)
            Iniciar(fila, campo, New TextEdit, "FECHA")
            Controls.Add(dtpField) : dtpField.Dock = DockStyle.Right
            AddHandler dtpField.ValueChanged, Sub()
                                                  _vacia = False
                                                  Editor.Text = dtpField.Value.ToString(dtpField.CustomFormat)
                                                  Guardar(dtpField.Value)
                                              End Sub
        End Sub

        Public ReadOnly Property DateTimePicker As System.Windows.Forms.DateTimePicker
            Get
                Return dtpField
            End Get
        End Property

        Public Overrides Property Valor As Object
            Get
                Return If(_vacia, CObj(""), dtpField.Value)
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) OrElse value.ToString = "" OrElse CDate(value) < System.Windows.Forms.DateTimePicker.MinimumDateTime Then
                    _vacia = True : Editor.Text = "" : Guardar(Nothing)
                Else
                    dtpField.Value = CDate(value)
                    _vacia = False : Editor.Text = dtpField.Value.ToString(dtpField.CustomFormat)
                End If
            End Set
        End Property
    End Class

    Public Class CTRL_CheckBox
        Inherits CTRL_BASE
        Public Sub New(fila As DataRow, campo As String)
            Iniciar(fila, campo, New CheckEdit, "CHECK")
            AddHandler CType(Editor, CheckEdit).CheckedChanged, Sub() Guardar(CType(Editor, CheckEdit).Checked)
        End Sub

        Public Overrides Property Valor As Object
            Get
                Return CType(Editor, CheckEdit).Checked
            End Get
            Set(value As Object)
                CType(Editor, CheckEdit).EditValue = value
            End Set
        End Property
    End Class

    ''' <summary>The document's tables as the form exposes them.</summary>
    Public Class DocumentDataset
        Public Property dtEnc As DataTable
        Public Property dtDet As DataTable
        Public Property HeaderTable As DataTable
    End Class

    ''' <summary>The host calendar's appointment from which an event form is opened (the form's CustomObject).</summary>
    Public Class Appointment
        Public Property Start As Date
        Public Property [End] As Date
    End Class

    Public Class BarButtonItem
        Public Property Enabled As Boolean = True
    End Class

    ''' <summary>The document's API over a container of field controls (header or detail row).</summary>
    Public Class DocumentUI
        Private ReadOnly _campos As Control
        Private ReadOnly _form As BookEditForm

        Public Sub New(campos As Control, form As BookEditForm)
            _campos = campos : _form = form
        End Sub

        Public ReadOnly Property Campos As IEnumerable(Of CTRL_BASE)
            Get
                Return _campos.Controls.OfType(Of CTRL_BASE)()
            End Get
        End Property

        Public Function Campo(nombre As String) As CTRL_BASE
            Return Campos.FirstOrDefault(Function(c) String.Equals(c.Field.FieldName, nombre, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The field's value; Nothing when the document has no such field.</summary>
        Public Function GetFieldValue(nombre As String) As Object
            Dim c = Campo(nombre)
            Return If(c Is Nothing, Nothing, c.Valor)
        End Function

        Public Sub WriteinHeaderField(nombre As String, valor As Object)
            Campo(nombre).Valor = valor
        End Sub

        Public Sub EnableField(nombre As String, habilitado As Boolean)
            Campo(nombre).Enabled = habilitado
        End Sub

        Public Sub ChangeHeaderControlReadOnlyProperty(nombre As String, soloLectura As Boolean)
            CallByName(Campo(nombre).Editor, "ReadOnly", CallType.Let, soloLectura)
        End Sub

        Public Sub ChangeHeaderControlMandatoryProperty(nombre As String, obligatorio As Boolean)
            Campo(nombre).Mandatory = obligatorio
        End Sub

        Public Sub ChangeHeaderFieldsReadOnlyProperty(soloLectura As Boolean)
            For Each c In Campos
                ChangeHeaderControlReadOnlyProperty(c.Field.FieldName, soloLectura)
            Next
        End Sub

        Public Sub ChangeDetailFieldReadOnlyProperty(nombre As String, soloLectura As Boolean)
            _form.dgvdetail.Columns(nombre).ReadOnly = soloLectura
        End Sub

        ''' <summary>Locks or opens every detail column, so that one column can be reopened after.</summary>
        Public Sub ChangeDetailFieldsdReadOnlyProperty(soloLectura As Boolean)
            For Each col As DataGridViewColumn In _form.dgvdetail.Columns
                col.ReadOnly = soloLectura
            Next
        End Sub

        Public Sub SetEditControlsAsReadonly()
            ChangeHeaderFieldsReadOnlyProperty(True)
            ChangeDetailFieldsdReadOnlyProperty(True)
        End Sub

        Public Function GetDetailColumnTotal(columna As String) As Double
            Return _form.dgvdetail.Rows.Cast(Of DataGridViewRow).Sum(Function(r) Val(If(r.Cells(columna).Value, "").ToString))
        End Function

        ''' <summary>Writes the source field's number in words into the target field.</summary>
        Public Sub CalculateNumber2Letter(origen As String, destino As String)
            WriteinHeaderField(destino, PROCNASA.BusinessLayer.CLS_Numeric.Num2Text(Val(GetFieldValue(origen).ToString)))
        End Sub

        Public ReadOnly Property HeaderPanel As Control
            Get
                Return _form.tbcEncabezado
            End Get
        End Property

        Public ReadOnly Property NumDocTextBox As TextBox
            Get
                Return _form.txtNumDoc
            End Get
        End Property
    End Class

    ''' <summary>The principal header as the host's user control exposes it.</summary>
    Public Class HeaderUserControl
        Public Property objDocumentUI As DocumentUI
        Public Property Controls As Control.ControlCollection
    End Class

    ''' <summary>The editor of the current detail row: its field controls sit on a panel, so a
    ''' field's Parent.Parent is this editor.</summary>
    Public Class DetailEditor
        Inherits UserControl
        Public ReadOnly Panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
        Public Property objDocumentUI_Det As DocumentUI
        Public Property objDocumentUI_Enc As DocumentUI
        Public Property BookDataset As DocumentDataset

        Public ReadOnly Property objDocumentUI As DocumentUI
            Get
                Return objDocumentUI_Det
            End Get
        End Property

        Public Sub New()
            Dock = DockStyle.Bottom : Height = 150
            Controls.Add(Panel)
        End Sub
    End Class

    Public Class BookEditForm
        Inherits Form

        Public ReadOnly tbcEncabezado As New TabControl With {.Dock = DockStyle.Top, .Height = 300}
        Public ReadOnly dgvdetail As New DataGridView With {.Dock = DockStyle.Fill}
        Public ReadOnly txtNumDoc As New TextBox With {.Dock = DockStyle.Top}
        Public ReadOnly SaveBarButtonItem As New BarButtonItem
        Public ReadOnly DeleteDocumentBarButtonItem As New BarButtonItem
        Public ReadOnly HeaderDetail_Editor As New DetailEditor
        Public Property BookId As Integer
        Public Property ClientId As Integer
        Public Property AccountingSystemId As Integer
        Public Property CustomObject As Object
        Public Property BookDataset As New DocumentDataset
        Public Property objDocumentUI As DocumentUI
        Public Property BookHeaderXtraUserControlPrincipal As New HeaderUserControl

        Public ReadOnly Property dgvDetalle As DataGridView
            Get
                Return dgvdetail
            End Get
        End Property

        Public ReadOnly Property pnlencabezado As TabPage
            Get
                Return tbcEncabezado.TabPages(0)
            End Get
        End Property

        ''' <summary>Opens document numDoc (0: a new one) of the book, as a form of the class named
        ''' tipo (BookEditForm, xEBC850010 or xEBC110014), and shows it.</summary>
        Public Shared Function Abrir(libro As String, numDoc As Integer, Optional tipo As String = Nothing) As BookEditForm
            Dim info = New CLS_Book().GetBook(libro)
            If info Is Nothing Then Throw New ArgumentException("No existe el book " & libro)
            Dim f As BookEditForm = If(String.IsNullOrEmpty(tipo), New BookEditForm,
                CType(Activator.CreateInstance(GetType(BookEditForm).Assembly.GetTypes().First(Function(t) t.Name = tipo)), BookEditForm))
            Dim doc As New CLS_Book_Document(info)
            doc.SetNumDocto(numDoc)
            If numDoc = 0 Then
                Dim nuevo = doc.dtEnc.NewRow
                nuevo("CVE_ENC") = 0 : nuevo("CVE_BLOQ") = info.Id : nuevo("NUM_DOC") = 0
                ' As the host's amount editors, a DECIMAL field starts at 0.
                For Each col As DataColumn In doc.dtEnc.Columns
                    If col.DataType Is GetType(Decimal) Then nuevo(col) = 0D
                Next
                doc.dtEnc.Rows.Add(nuevo)
            ElseIf doc.dtEnc.Rows.Count = 0 Then
                Throw New ArgumentException($"No existe el documento {numDoc} del book {libro}")
            End If
            With f
                .Text = $"{libro} {numDoc}"
                .Width = 900 : .Height = 700
                .BookId = info.Id : .ClientId = numDoc
                .txtNumDoc.Text = If(numDoc = 0, "", numDoc.ToString)
                .BookDataset = New DocumentDataset With {.dtEnc = doc.dtEnc, .HeaderTable = doc.dtEnc, .dtDet = doc.dtDet}
                Dim pagina As New TabPage("Encabezado") With {.AutoScroll = True}
                .tbcEncabezado.TabPages.Add(pagina)
                Dim y = 0
                For Each col As DataColumn In doc.dtEnc.Columns
                    If {"CVE_ENC", "CVE_BLOQ", "NUM_DOC"}.Contains(col.ColumnName.ToUpper) Then Continue For
                    Dim c = CTRL_BASE.Crear(doc.dtEnc.Rows(0), col)
                    c.Top = (y \ 2) * 26 : c.Left = (y Mod 2) * 340 : y += 1
                    pagina.Controls.Add(c)
                Next
                .objDocumentUI = New DocumentUI(pagina, f)
                .BookHeaderXtraUserControlPrincipal = New HeaderUserControl With {.objDocumentUI = f.objDocumentUI, .Controls = f.tbcEncabezado.Controls}
                .Controls.Add(.dgvdetail)
                .Controls.Add(.HeaderDetail_Editor)
                .Controls.Add(.tbcEncabezado)
                .Controls.Add(.txtNumDoc)
                If doc.dtDet IsNot Nothing Then .dgvdetail.DataSource = doc.dtDet
                .HeaderDetail_Editor.objDocumentUI_Enc = .objDocumentUI
                .HeaderDetail_Editor.BookDataset = New DocumentDataset With {.dtEnc = doc.dtDet, .HeaderTable = doc.dtDet}
                .Show()
                Application.DoEvents()
                If doc.dtDet IsNot Nothing AndAlso doc.dtDet.Rows.Count > 0 Then .EditarRenglon(0)
            End With
            Return f
        End Function

        ''' <summary>Makes detail row i the grid's current row and loads it into the row editor.</summary>
        Public Sub EditarRenglon(i As Integer, Optional columna As String = Nothing)
            Dim fila = BookDataset.dtDet.Rows(i)
            Dim col = If(columna, dgvdetail.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.Visible).Name)
            dgvdetail.CurrentCell = dgvdetail.Rows(i).Cells(col)
            With HeaderDetail_Editor
                .Panel.Controls.Clear()
                For Each c As DataColumn In fila.Table.Columns
                    If Not {"CVE_ENC", "NUM_DOC", "IDDET"}.Contains(c.ColumnName.ToUpper) Then .Panel.Controls.Add(CTRL_BASE.Crear(fila, c))
                Next
                .objDocumentUI_Det = New DocumentUI(.Panel, Me)
            End With
        End Sub

        ''' <summary>What a user sees: each field's value and states, each grid cell and column
        ''' state, and the Save/Delete buttons.</summary>
        Public Function Estado() As SortedDictionary(Of String, String)
            Dim e As New SortedDictionary(Of String, String)
            For Each par In {Tuple.Create("", objDocumentUI), Tuple.Create("det.", HeaderDetail_Editor.objDocumentUI_Det)}
                If par.Item2 Is Nothing Then Continue For
                For Each c In par.Item2.Campos
                    Dim n = par.Item1 & c.Field.FieldName
                    e(n) = Convert.ToString(c.Valor)
                    e(n & " (solo lectura)") = CStr(CallByName(c.Editor, "ReadOnly", CallType.Get))
                    e(n & " (obligatorio)") = c.Mandatory.ToString
                    e(n & " (visible)") = c.Visible.ToString
                    e(n & " (habilitado)") = c.Enabled.ToString
                Next
            Next
            e("dgvdetail (solo lectura)") = dgvdetail.ReadOnly.ToString
            For Each col As DataGridViewColumn In dgvdetail.Columns
                e($"dgvdetail.{col.Name} (visible)") = col.Visible.ToString
                e($"dgvdetail.{col.Name} (solo lectura)") = col.ReadOnly.ToString
            Next
            If BookDataset.dtDet IsNot Nothing Then
                For i = 0 To BookDataset.dtDet.DefaultView.Count - 1
                    For Each col As DataColumn In BookDataset.dtDet.Columns
                        e($"dgvdetail[{i}].{col.ColumnName}") = Convert.ToString(BookDataset.dtDet.DefaultView(i)(col.ColumnName))
                    Next
                Next
            End If
            e("SaveBarButtonItem (habilitado)") = SaveBarButtonItem.Enabled.ToString
            e("DeleteDocumentBarButtonItem (habilitado)") = DeleteDocumentBarButtonItem.Enabled.ToString
            Return e
        End Function
    End Class

    ''' <summary>The form of the events book (EventosNet / Integrador handlers).</summary>
    Public Class xEBC850010
        Inherits BookEditForm
    End Class

    ''' <summary>The form of the front-office book (combinadatosfront, insertinfdes82).</summary>
    Public Class xEBC110014
        Inherits BookEditForm
    End Class

End Namespace
