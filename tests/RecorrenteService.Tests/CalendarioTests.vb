Imports System.Globalization
Imports RecorrenteService.Services

''' <summary>J65: a class's calendar events; J66: holidays and calendar helpers of UtilService (no database).</summary>
<Collection("db")>
Public Class CalendarioTests
    ''' <summary>
    ''' Setting pt-PT on the test thread makes Date values print as dd/MM/yyyy when they are turned
    ''' into strings, and the J65 assertions are written against that form, as in "20/10/2665".
    ''' </summary>
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-PT")
    End Sub

    ''' <summary>J66: the holidays of 2024, the week of a date and the school days of February, as a calendar screen asks them.</summary>
    <Fact>
    Public Sub J66_FeriadosSemanaEDiasUteisDoMes()
        Dim u As New UtilService()
        ' Easter 2024 falls on 31 March. The other expected dates are fixed offsets from it:
        ' Carnaval is 47 days before (13 February), Good Friday is 2 days before (29 March), and
        ' Corpo de Deus is 60 days after (30 May).
        Assert.Equal(#3/31/2024#, u.Pascoa(2024))
        Assert.Equal(#2/13/2024#, u.Carnaval(2024))
        Assert.Equal(#3/29/2024#, u.SextaFeiraSanta(2024))
        Assert.Equal(#5/30/2024#, u.CorpoDeDeus(2024))
        ' The list mixes fixed-date holidays with the movable ones just checked. Easter Sunday
        ' itself must also count as a holiday.
        For Each feriado In {#1/1/2024#, #2/13/2024#, #3/29/2024#, #3/31/2024#, #4/25/2024#, #5/1/2024#, #6/10/2024#, #8/15/2024#, #11/1/2024#, #12/8/2024#, #12/25/2024#}
            Assert.True(u.DiaFeriado(feriado), feriado.ToString("d"))
        Next
        ' These are neighbours of holidays: Holy Saturday, the eve of 25 April, the day after 10
        ' June and Christmas Eve. Each must stay an ordinary day.
        For Each diaUtil In {#3/30/2024#, #4/24/2024#, #6/11/2024#, #12/24/2024#}
            Assert.False(u.DiaFeriado(diaUtil), diaUtil.ToString("d"))
        Next

        ' 15 May 2024 is a Wednesday, so its week runs from Monday 13 to Saturday 18, six dates.
        ' Comparing only .Date keeps the assertion free of any time part that the results may
        ' carry from the 10:30 input.
        Assert.Equal({#5/13/2024#, #5/14/2024#, #5/15/2024#, #5/16/2024#, #5/17/2024#, #5/18/2024#}, u.DaDatasSemana(#5/15/2024 10:30:00 AM#).Select(Function(d) d.Date).ToArray())
        ' With True as the second argument, the week goes on to Sunday, so its last date is 19
        ' May.
        Assert.Equal(#5/19/2024#, u.DaDatasSemana(#5/15/2024#, True).Last())

        ' February 2024 has 29 days, 8 of them at weekends. That leaves 21 weekdays, and Carnaval
        ' on the 13th is still among them. Two "0" entries pad the list to the 23 counted below.
        Dim fevereiro = u.ConstroiListaDiasMes(2, 2024)
        Assert.Equal(23, fevereiro.Count)
        ' February starts on a Thursday, so 1 and 2 come first, then the weekend 3–4 is skipped.
        Assert.Equal({"1", "2", "5", "6", "7", "8", "9", "12"}, fevereiro.Take(8).ToArray())
        ' Entry 17 is the 26th. After 29, which exists in a leap year, the list ends with the two
        ' "0" fillers.
        Assert.Equal({"26", "27", "28", "29", "0", "0"}, fevereiro.Skip(17).ToArray())
        ' Day 1 is Sunday and 7 is Saturday. An out-of-range 8 yields an empty string.
        Assert.Equal({"Domingo", "Segunda-Feira", "Sábado", ""}, {u.DaDiaSemanaTexto(1), u.DaDiaSemanaTexto(2), u.DaDiaSemanaTexto(7), u.DaDiaSemanaTexto(8)})
    End Sub

    ''' <summary>J65: a class's events of October (ids 665000-665099, year 2665, names "C6-"): absences with their period times and the
    ''' student's totals, a behaviour record, an agenda entry and the teacher's notifications, newest first.</summary>
    <Fact>
    Public Sub J65_EventosDaTurmaDoMes()
        ' Every row uses ids from 665000 and the year 2665, which keeps it apart from other tests'
        ' rows in the shared "db" database.
        Dim x = Sub(sql As String) Database.Exec(sql)
        x("INSERT INTO D_AnoLectivo (PK_AnoLectivo, Ano) VALUES (665000, 2665)")
        ' There are two periods: 1 runs 08:20–09:10 and 2 runs 09:10–10:00. Absences and the
        ' agenda entry take their displayed times from here.
        x("INSERT INTO D_AnoLectivoTempoLectivo (PK_AnoLectivoTempoLectivo, FK_AnoLectivo, Tempo, HoraInicio, HoraTermo) VALUES (665000, 665000, 1, '08:20', '09:10'), (665001, 665000, 2, '09:10', '10:00')")
        x("INSERT INTO D_TipoFalta (PK_TipoFalta, Letra, TipoFalta) VALUES (665000, 'I', '2'), (665001, 'J', '1')")
        x("INSERT INTO M_Turma (PK_Turma, AnoLectivo) VALUES (665000, 2665)")
        x("INSERT INTO C_Disciplina (PK_Disciplina, NomeExtenso) VALUES (665000, 'C6-Música')")
        x("INSERT INTO C_MatrizCurricular (PK_MatrizCurricular, FK_Disciplina, FK_GrupoOpcaoDisciplinar) VALUES (665000, 665000, 0)")
        x("INSERT INTO M_OfertaCurricular (PK_OfertaCurricular, FK_Turma, FK_MatrizCurricular, NumMaximoFaltas) VALUES (665000, 665000, 665000, 30)")
        x("INSERT INTO M_OfertaTurno (PK_OfertaTurno, FK_OfertaCurricular, Numero) VALUES (665000, 665000, 1)")
        x("INSERT INTO I_IdentAluno (PK_IdentAluno, Nome) VALUES (665000, 'C6-Rui Teles')")
        x("INSERT INTO M_Matricula (PK_Matricula, FK_Aluno) VALUES (665000, 665000)")
        x("INSERT INTO M_LinhaMatricula (PK_LinhaMatricula, FK_Matricula, FK_OfertaTurno) VALUES (665000, 665000, 665000)")
        ' Only the absences of 5 and 20 October fall in the queried month. The one on 1 December
        ' must not appear.
        x("INSERT INTO M_LinhaMatriculaFalta (PK_LinhaMatriculaFalta, FK_LinhaMatricula, DataFalta) VALUES (665000, 665000, '2665-10-05'), (665001, 665000, '2665-10-20'), (665002, 665000, '2665-12-01')")
        ' 5 October is period 1 with letter I. 20 October is period 2 with letter J. 1 December is
        ' period 1 with letter I.
        x("INSERT INTO M_TempoTipoFalta (PK_TempoTipoFalta, FK_LinhaMatriculaFalta, FK_TipoFalta, Tempo) VALUES (665000, 665000, 665000, 1), (665001, 665001, 665001, 2), (665002, 665002, 665000, 1)")
        x("INSERT INTO M_MatriculaComportamentoAluno (PK_MatriculaComportamentoAluno, FK_Matricula, FK_Disciplina, FK_Turma, Data, Comportamento, Grau) VALUES (665000, 665000, 665000, 665000, '2665-10-12 14:35', 'C6-Conversa', 2)")
        x("INSERT INTO P_ProfessorAgenda (PK_ProfessorAgenda, Data, FK_Disciplina, FK_Turma, FK_AnoLectivoTempoLectivo, HoraInicio, HoraTermo) VALUES (665000, '2665-10-15', 665000, 665000, 665001, '09:10', '10:00')")
        x("INSERT INTO D_Professor (PK_Professor, Nome) VALUES (665001, 'C6-Prof Ana')")
        x("INSERT INTO P_Professor (PK_Professor, Nome) VALUES (665002, 'C6-Prof Rui')")
        ' All three notifications go to recipient 665000. The first names its sender through
        ' D_Professor, the second through P_Professor. The third is flagged ApagadoDestinatario =
        ' 1 and is absent from the result.
        x("INSERT INTO P_NotificacaoProfessor (PK_NotificacaoProfessor, FK_ProfessorDestinatarioProfissional, FK_ProfessorProfissional, FK_ProfessorAlunos, Data, Assunto, Notificacao, ApagadoDestinatario) VALUES " &
          "(665000, 665000, 665001, 0, '2665-10-18', 'C6-Reunião', 'C6-Texto', 0), (665001, 665000, 0, 665002, '2665-10-03', 'C6-Visita', '', 0), (665002, 665000, 665001, 0, '2665-10-04', 'C6-Apagada', '', 1)")

        ' Passing -1 as the event class brings every kind into the result below: absences,
        ' notifications, agenda and behaviour. The range is 1–31 October.
        Dim eventos = New EventosService().DaEventos(601, 665000, 665000, 2665, CType(-1, UtilService.ClassesEventos), #10/1/2665#, #10/31/2665#, 0, 0, False)

        ' Both absence titles share this totals suffix. Only the letter in parentheses differs:
        ' (J) on 20 October and (I) on 5 October.
        Dim totais = " - C6-Rui Teles - C6-Música (J) (1I - 0J - 2M - 0D - 30MX)"
        ' Events come newest first. Only absences carry their period id in FK_TempoLectivo, and
        ' the others show 0. The behaviour row keeps its 14:35 time in Data.
        Assert.Equal({"20/10/2665|665001|09:10 / 10:00 - Falta" & totais,
                      "18/10/2665|0|Notificação - C6-Prof Ana - C6-Reunião",
                      "15/10/2665|0|09:10 / 10:00 - Agenda - C6-Música",
                      "12/10/2665 14:35:00|0|14:35 - Comportamento - C6-Rui Teles - Grau 2 - C6-Música",
                      "05/10/2665|665000|08:20 / 09:10 - Falta" & totais.Replace("(J)", "(I)"),
                      "03/10/2665|0|Notificação - C6-Prof Rui - C6-Visita"}, eventos.Select(Function(e) e.Data & "|" & e.FK_TempoLectivo & "|" & e.Titulo).ToArray())
        ' The behaviour text goes into Descricao, not into the title.
        Assert.Equal({"C6-Conversa"}, eventos.Where(Function(e) e.Tipo = UtilService.ClassesEventos.Comportamento).Select(Function(e) e.Descricao).ToArray())
        ' Asking only for absences with 665099 as the eighth argument, an id in the reserved range
        ' that has no rows, returns nothing.
        Assert.Empty(New EventosService().DaEventos(601, 665000, 665000, 2665, UtilService.ClassesEventos.Falta, #10/1/2665#, #10/31/2665#, 665099, 0, False))
    End Sub

    ''' <summary>Easter by the computus, and the movable days counted back or forward across a month boundary.</summary>
    <Theory>
    <InlineData(2008, "2008-03-23", "2008-02-05", "2008-03-21", "2008-05-22")>
    <InlineData(2018, "2018-04-01", "2018-02-13", "2018-03-30", "2018-05-31")>
    <InlineData(2025, "2025-04-20", "2025-03-04", "2025-04-18", "2025-06-19")>
    <InlineData(2038, "2038-04-25", "2038-03-09", "2038-04-23", "2038-06-24")>
    <InlineData(2285, "2285-03-22", "2285-02-03", "2285-03-20", "2285-05-21")>
    Public Sub PascoaEDiasMoveis(ano As Integer, pascoa As String, carnaval As String, sexta As String, corpo As String)
        Dim u As New UtilService()
        ' The cases cover the extremes of Easter: 22 March (2285) and 25 April (2038). In 2008
        ' Carnaval falls back across the month into 5 February, and in 2025 Corpo de Deus moves
        ' forward into June.
        Assert.Equal(Date.Parse(pascoa, CultureInfo.InvariantCulture), u.Pascoa(ano))
        Assert.Equal(Date.Parse(carnaval, CultureInfo.InvariantCulture), u.Carnaval(ano))
        Assert.Equal(Date.Parse(sexta, CultureInfo.InvariantCulture), u.SextaFeiraSanta(ano))
        Assert.Equal(Date.Parse(corpo, CultureInfo.InvariantCulture), u.CorpoDeDeus(ano))
        ' Good Friday must be a holiday in every year tested.
        Assert.True(u.DiaFeriado(u.SextaFeiraSanta(ano)))
    End Sub

    ''' <summary>February of a common year has no 29th, and 31-day months keep their last weekday.</summary>
    <Fact>
    Public Sub ListaDiasMesSaltaDiasInexistentesEFimDeSemana()
        Dim u As New UtilService()
        Dim fev2023 = u.ConstroiListaDiasMes(2, 2023)
        ' February 2023 has 28 days with 8 weekend days, so 20 real entries remain.
        Assert.Equal(20, fev2023.Where(Function(d) d <> "0").Count())
        ' The last real weekday, the 28th, sits at index 19, and no 29th is produced.
        Assert.Equal("28", fev2023(19))
        Assert.DoesNotContain("29", fev2023)
        Dim jul2024 = u.ConstroiListaDiasMes(7, 2024)
        ' July 2024 starts on a Monday. It has 23 weekdays, ending with Wednesday the 31st at
        ' index 22.
        Assert.Equal(23, jul2024.Count)
        Assert.Equal("31", jul2024(22))
        ' April 2024 ends on Tuesday the 30th. In August 2024, index 17 is the 26th, and the 15
        ' August holiday is still listed.
        Assert.Equal({"30", "26"}, {u.ConstroiListaDiasMes(4, 2024).Where(Function(d) d <> "0").Last(), u.ConstroiListaDiasMes(8, 2024)(17)})
    End Sub
End Class
