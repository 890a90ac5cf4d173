' Stand-in for the MINETRA host's EVRERA library (its configuration module, lookup dialog and
' mail class), written from the plug-in's calls.
Namespace LORVAVEX.EVRERA

    Public Module Funciones
        ''' <summary>Shows the table with the given columns; the chosen row, or Nothing when cancelled.</summary>
        Public Function ayudaF4x_(tabla As DataTable, filtro As String, titulo As String, c1 As String, t1 As String,
                                  c2 As String, t2 As String, c3 As String, t3 As String, c4 As String, t4 As String) As DataRow
            Return LookupForm.Choose(tabla, filtro, titulo, {c1, t1, c2, t2, c3, t3, c4, t4})
        End Function
    End Module

End Namespace

Namespace LORVAVEX.EVRERA.GLOBAL
    Public Module ModGlobal
        ''' <summary>The same configuration as PROCNASA's.</summary>
        Public ReadOnly Property CONFIG As LORVAVEX.PROCNASA.CLS_Config99
            Get
                Return LORVAVEX.PROCNASA.GLOBAL.CONFIG
            End Get
        End Property
    End Module
End Namespace

Namespace LORVAVEX.EVRERA.BusinessLayer
    Public Class CLS_Email
        Inherits LORVAVEX.PROCNASA.BusinessLayer.CLS_Email

        Public Shared Function IsValidEmailAddress(email As String) As Boolean
            Return System.Text.RegularExpressions.Regex.IsMatch(email, "^[^@\s]+@[^@\s]+\.[^@\s]+$")
        End Function
    End Class
End Namespace
