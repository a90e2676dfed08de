Imports RecorrenteService.Services

''' <summary>
''' Does the web application's part: its settings are in App.config, it sets the culture the program ran under,
''' creates TurmaService and prints the classes of the lective year given on the command line.
''' </summary>
Module Program
    Function Main(args As String()) As Integer
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-PT")
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: Example.exe <lective year, e.g. 2025>")
            Return 2
        End If
        Dim turmas = New TurmaService().DaListaTurmasDoAnoLectivo(CInt(args(0)))
        For Each t In turmas
            Console.WriteLine("{0}  {1}  {2}", t.Designacao, t.NomeCurso, String.Join(", ", t.ListaDisciplina.Select(Function(d) d.NomeDisciplina)))
        Next
        Console.WriteLine("{0} turma(s)", turmas.Count)
        Return 0
    End Function
End Module
