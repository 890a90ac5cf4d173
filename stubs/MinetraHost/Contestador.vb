' Stand-in for the user in front of the host: it watches for the modal dialogs that the plug-in
' opens (MessageBox, MsgBox, InputBox, the lookup dialog), records each one and answers it with
' the next scripted answer or with its default, so that nothing blocks.
Imports System.Reflection

Public Class Contestador
    Implements IDisposable

    ''' <summary>Scripted answers, in order: OK, Yes, No, Cancel...; the text of an InputBox;
    ''' row:N (or Cancel) for a lookup dialog.</summary>
    Public ReadOnly Property Respuestas As New Queue(Of String)
    ''' <summary>Each dialog shown: "title | text -> answer".</summary>
    Public ReadOnly Property Dialogos As New List(Of String)

    Private WithEvents Reloj As New Timer With {.Interval = 50}
    Private ReadOnly _atendidos As New HashSet(Of Form)

    Public Sub New(ParamArray respuestas As String())
        For Each r In respuestas : Me.Respuestas.Enqueue(r) : Next
        Reloj.Start()
    End Sub

    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            If Not f.Modal OrElse Not f.Visible OrElse _atendidos.Contains(f) Then Continue For
            _atendidos.Add(f)
            Dim guion = If(Respuestas.Count > 0, Respuestas.Dequeue, Nothing)
            Dim texto As String, respuesta As DialogResult
            If TypeOf f Is LookupForm Then
                Dim rejilla = CType(f, LookupForm).Grid
                Dim n As Integer = 0
                If guion IsNot Nothing AndAlso guion.StartsWith("row:") Then n = CInt(guion.Substring(4))
                respuesta = If(guion = "Cancel" OrElse rejilla.Rows.Count <= n, DialogResult.Cancel, DialogResult.OK)
                If respuesta = DialogResult.OK Then rejilla.CurrentCell = rejilla.Rows(n).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
                texto = $"{rejilla.Rows.Count} renglones"
                guion = If(respuesta = DialogResult.OK, "row:" & n, "Cancel")
            ElseIf f.GetType.Name = "MessageBoxForm" Then
                texto = CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                Dim botones = CType(f.GetType.GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), MessageBoxButtons)
                If guion Is Nothing OrElse Not [Enum].TryParse(guion, True, respuesta) Then
                    respuesta = If(botones = MessageBoxButtons.YesNo OrElse botones = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK)
                    If botones = MessageBoxButtons.RetryCancel Then respuesta = DialogResult.Retry
                    If botones = MessageBoxButtons.AbortRetryIgnore Then respuesta = DialogResult.Abort
                End If
                guion = respuesta.ToString
            Else
                Dim caja = f.Controls.OfType(Of TextBox).FirstOrDefault
                texto = String.Join(" ", f.Controls.OfType(Of Label).Select(Function(l) l.Text))
                respuesta = If(guion = "Cancel", DialogResult.Cancel, DialogResult.OK)
                If caja IsNot Nothing AndAlso guion IsNot Nothing AndAlso respuesta = DialogResult.OK Then caja.Text = guion
                guion = If(respuesta = DialogResult.OK, $"OK ""{caja?.Text}""", "Cancel")
            End If
            Dialogos.Add($"{f.Text} | {texto} -> {guion}")
            f.DialogResult = respuesta
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Reloj.Stop()
        Reloj.Dispose()
    End Sub
End Class
