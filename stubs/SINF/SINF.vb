' Stand-in for the external accounting program SINF.exe: it records the arguments it was
' started with, one line per start, in SINF.argumentos.txt in the current folder.
Module Programa
    Sub Main(args As String())
        IO.File.AppendAllText("SINF.argumentos.txt", String.Join(" | ", args) & Environment.NewLine)
    End Sub
End Module
