' Stand-in for the MINETRA host's lookup dialog: a grid of rows to pick one from.
Public Class LookupForm
    Inherits Form

    Public ReadOnly Property Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect}

    Public Sub New(tabla As DataTable, filtro As String, titulo As String, columnas As String())
        Text = titulo
        Width = 700 : Height = 400
        Dim vista = New DataView(tabla)
        If Not String.IsNullOrEmpty(filtro) Then vista.RowFilter = filtro
        Grid.DataSource = vista
        Controls.Add(Grid)
        Dim botones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
        Dim aceptar As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK}
        botones.Controls.Add(aceptar)
        botones.Controls.Add(New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel})
        Controls.Add(botones)
        AcceptButton = aceptar
        AddHandler Load, Sub()
                             If columnas Is Nothing OrElse columnas.All(Function(c) String.IsNullOrEmpty(c)) Then Return
                             For Each col As DataGridViewColumn In Grid.Columns
                                 Dim i = Array.IndexOf(columnas, col.DataPropertyName)
                                 col.Visible = i >= 0 AndAlso i Mod 2 = 0
                                 If col.Visible Then col.HeaderText = columnas(i + 1)
                             Next
                         End Sub
    End Sub

    ''' <summary>The chosen row, or Nothing when the dialog is cancelled or the table is empty.</summary>
    Public Shared Function Choose(tabla As DataTable, filtro As String, titulo As String, columnas As String()) As DataRow
        Using f As New LookupForm(tabla, filtro, titulo, columnas)
            If f.ShowDialog() <> DialogResult.OK OrElse f.Grid.CurrentRow Is Nothing Then Return Nothing
            Return CType(f.Grid.CurrentRow.DataBoundItem, DataRowView).Row
        End Using
    End Function

    Public Overloads Shared Sub Show(tabla As DataTable, titulo As String, modal As Boolean)
        Dim f As New LookupForm(tabla, "", titulo, Nothing)
        If modal Then f.ShowDialog() : f.Dispose() Else f.Show()
    End Sub
End Class
