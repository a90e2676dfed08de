Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs

Namespace Services
    ''' <summary>
    ''' The state and the predicates the grade list with negatives (ImpressoesServicesNew)
    ''' passes to List.Find / FindAll with AddressOf, one instance per enrolment line. The caller
    ''' sets the fields before each Find that uses them.
    ''' </summary>
    ''' <remarks>
    ''' Module numbers (Fk_Modulo, 1 to 9) follow the Modulo the list prints: without a suffix the
    ''' module is the period (1 to 3). In the six-module layout Oit (class year 14) gives modules 1
    ''' to 3 for periods 1 to 3, and Nov (15) and Dec (16) both give 4 to 6. In the nine-module
    ''' layout Oit1, Nov1 and Dec1 give 1 to 3, 4 to 6 and 7 to 9.
    ''' </remarks>
    Public Class FiltroAvaliacaoAluno

        ''' <summary>The subject printed; IDDisc selects the student's qualification subject.</summary>
        Public Property disc As DTODisciplinaParaImpressao
        ''' <summary>The school period, 1 to 3.</summary>
        Public Property periodo As Integer
        ''' <summary>The student (IdentAluno key, Matricula.Fk_Aluno).</summary>
        Public Property idAluno As Integer
        ''' <summary>The enrolment line whose module grades are read.</summary>
        Public Property linhaMatId As Integer
        ''' <summary>The student's qualification record, found with filtroPorHabilitacao.</summary>
        Public Property habilitacao As HabilitacoesRecorrente
        ''' <summary>The subject of that record, found with filtroPorDisciplinaHabilitacao.</summary>
        Public Property habilitacaoDisciplina As HabilitacoesRecorrenteDisciplina
        ''' <summary>The criterion key looked up with GetIdAlinea.</summary>
        Public Property idAlinea As Integer

        ''' <summary>
        ''' Matches the student whose key equals idAluno. The field is read on each call, not when
        ''' the delegate is made, so set idAluno before passing this to Find.
        ''' </summary>
        Public Function filtroIdentAluno(ByVal aluno As DALIDENT.IdentAluno) As Boolean
            Return aluno.Pk_IdentAluno = idAluno
        End Function

        ''' <summary>
        ''' Matches on the student alone, so if the student has several qualification records,
        ''' List.Find returns the first in list order and FindAll returns them all.
        ''' </summary>
        Public Function filtroPorHabilitacao(ByVal hab As HabilitacoesRecorrente) As Boolean
            Return hab.Fk_Aluno = idAluno
        End Function

        ''' <summary>The subject of the qualification record for disc.IDDisc.</summary>
        Public Function filtroPorDisciplinaHabilitacao(ByVal habDisc As HabilitacoesRecorrenteDisciplina) As Boolean
            ' Returns False while habilitacao or disc is Nothing, so Find gives Nothing instead of
            ' throwing. Both keys must match: with record 12 and IDDisc 5, only the row with
            ' Fk_HabilitacoesRecorrente 12 and Fk_Disciplina 5 passes.
            Return habilitacao IsNot Nothing AndAlso disc IsNot Nothing AndAlso habDisc.Fk_HabilitacoesRecorrente = habilitacao.Pk_HabilitacoesRecorrente AndAlso habDisc.Fk_Disciplina = disc.IDDisc
        End Function

        ''' <summary>The modules of habilitacaoDisciplina.</summary>
        Public Function filtroPorModuloRecorrente(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' Returns False while habilitacaoDisciplina is Nothing, so when no subject is found,
            ' FindAll gives an empty list. Its result is the list that the module-number
            ' predicates below should search, because they do not check the subject.
            Return habilitacaoDisciplina IsNot Nothing AndAlso habMod.Fk_HabilitacoesRecorrenteDisciplinas = habilitacaoDisciplina.Pk_HabilitacoesRecorrenteDisciplinas
        End Function

        Private Function ModuloLinha(ByVal linha As LinhaMatriculaModulo, ByVal modulo As Integer) As Boolean
            Return linha.Fk_LinhaMatricula = linhaMatId AndAlso linha.Fk_Modulo = modulo
        End Function

        ''' <summary>
        ''' Checks only the module number, not the subject or the student. On a list not narrowed
        ''' with filtroPorModuloRecorrente, Find returns the first row with that number from any
        ''' subject.
        ''' </summary>
        Private Function ModuloHabilitacao(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo, ByVal modulo As Integer) As Boolean
            Return habMod.Fk_Modulo = modulo
        End Function

        ''' <summary>
        ''' Matches the criterion whose key is idAlinea. Every GetIdAlinea variant below calls this,
        ''' so the layout region has no effect on which criterion is found.
        ''' </summary>
        Private Function AlineaActual(ByVal alinea As Alinea) As Boolean
            Return alinea.Pk_Alinea = idAlinea
        End Function

#Region "Module of the period (3 modules)"

        ''' <summary>
        ''' Uses the current periodo as the module number: periodo 2 finds module 2 of line
        ''' linhaMatId. A periodo outside 1 to 3 is not rejected; it simply looks for that module
        ''' number.
        ''' </summary>
        Public Function filtroModuloLinha(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, periodo)
        End Function

        ''' <summary>
        ''' Same test as filtroTransicao and filtroTransSit below; the three give the same result
        ''' for any row.
        ''' </summary>
        Public Function GetId(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, periodo)
        End Function

        ''' <summary>
        ''' Ignores periodo; only idAlinea decides the match.
        ''' </summary>
        Public Function GetIdAlinea(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        ''' <summary>
        ''' Like GetId, it reads periodo at call time, so two Finds with periodo changed between
        ''' them pick different modules.
        ''' </summary>
        Public Function filtroTransicao(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, periodo)
        End Function

        ''' <summary>
        ''' Identical to filtroTransicao; editing one without the other would make the two lookups
        ''' disagree.
        ''' </summary>
        Public Function filtroTransSit(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, periodo)
        End Function

#End Region

#Region "OitPer1: module 1"

        ''' <summary>
        ''' Fixed at module 1 whatever periodo holds, so this gives the same module in every period.
        ''' </summary>
        Public Function filtroModuloLinhaOitPer1(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 1)
        End Function

        ''' <summary>
        ''' Module 1 of the narrowed subject modules; the same result as filtroTransicaoOitPer1 and
        ''' filtroTransSitOitPer1.
        ''' </summary>
        Public Function GetIdOitPer1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 1)
        End Function

        ''' <summary>
        ''' Same as GetIdAlinea; the OitPer1 name does not narrow the criterion.
        ''' </summary>
        Public Function GetIdAlineaOitPer1(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoOitPer1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 1)
        End Function

        Public Function filtroTransSitOitPer1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 1)
        End Function

#End Region

#Region "OitPer2: module 2"

        ''' <summary>
        ''' Module 2 of line linhaMatId; it differs from the OitPer1 version only in the fixed
        ''' number.
        ''' </summary>
        Public Function filtroModuloLinhaOitPer2(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 2)
        End Function

        ''' <summary>
        ''' Module 2 among the subject's modules; the result is the same as the two transition
        ''' filters of this region.
        ''' </summary>
        Public Function GetIdOitPer2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 2)
        End Function

        Public Function GetIdAlineaOitPer2(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoOitPer2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 2)
        End Function

        Public Function filtroTransSitOitPer2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 2)
        End Function

#End Region

#Region "OitPer3: module 3"

        ''' <summary>
        ''' Module 3 of line linhaMatId, the last of the first three.
        ''' </summary>
        Public Function filtroModuloLinhaOitPer3(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 3)
        End Function

        ''' <summary>
        ''' With a subject that has fewer than three modules, Find with this returns Nothing.
        ''' </summary>
        Public Function GetIdOitPer3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 3)
        End Function

        Public Function GetIdAlineaOitPer3(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoOitPer3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 3)
        End Function

        Public Function filtroTransSitOitPer3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 3)
        End Function

#End Region

#Region "NovPer1: module 4"

        ''' <summary>
        ''' NovPer1 maps period 1 to module 3 + 1 = 4, whatever periodo holds.
        ''' </summary>
        Public Function filtroModuloLinhaNovPer1(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 4)
        End Function

        ''' <summary>
        ''' Module 4 of the narrowed subject modules, the same test as filtroTransicaoNovPer1 and
        ''' filtroTransSitNovPer1.
        ''' </summary>
        Public Function GetIdNovPer1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 4)
        End Function

        Public Function GetIdAlineaNovPer1(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoNovPer1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 4)
        End Function

        Public Function filtroTransSitNovPer1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 4)
        End Function

#End Region

#Region "NovPer2: module 5"

        ''' <summary>
        ''' Period 2 maps to module 3 + 2 = 5.
        ''' </summary>
        Public Function filtroModuloLinhaNovPer2(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 5)
        End Function

        ''' <summary>
        ''' Module 5 among the subject's modules; with fewer than five modules, Find returns
        ''' Nothing.
        ''' </summary>
        Public Function GetIdNovPer2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 5)
        End Function

        Public Function GetIdAlineaNovPer2(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoNovPer2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 5)
        End Function

        Public Function filtroTransSitNovPer2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 5)
        End Function

#End Region

#Region "NovPer3: module 6"

        ''' <summary>
        ''' Period 3 maps to module 3 + 3 = 6, the highest the six-module layout reaches.
        ''' </summary>
        Public Function filtroModuloLinhaNovPer3(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 6)
        End Function

        ''' <summary>
        ''' Module 6 among the subject's modules, the same test as the two transition filters that
        ''' follow.
        ''' </summary>
        Public Function GetIdNovPer3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 6)
        End Function

        Public Function GetIdAlineaNovPer3(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoNovPer3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 6)
        End Function

        Public Function filtroTransSitNovPer3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 6)
        End Function

#End Region

#Region "DecPer1: module 4"

        ''' <summary>
        ''' Returns exactly what filtroModuloLinhaNovPer1 returns for any row; if the mapping for
        ''' either class year changes, change both sets, or the two years will print different
        ''' modules.
        ''' </summary>
        Public Function filtroModuloLinhaDecPer1(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 4)
        End Function

        ''' <summary>
        ''' Same as GetIdNovPer1: module 4.
        ''' </summary>
        Public Function GetIdDecPer1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 4)
        End Function

        Public Function GetIdAlineaDecPer1(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoDecPer1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 4)
        End Function

        Public Function filtroTransSitDecPer1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 4)
        End Function

#End Region

#Region "DecPer2: module 5"

        ''' <summary>
        ''' Same result as filtroModuloLinhaNovPer2 for every row: module 5 of line linhaMatId.
        ''' </summary>
        Public Function filtroModuloLinhaDecPer2(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 5)
        End Function

        ''' <summary>
        ''' Same as GetIdNovPer2: module 5.
        ''' </summary>
        Public Function GetIdDecPer2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 5)
        End Function

        Public Function GetIdAlineaDecPer2(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoDecPer2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 5)
        End Function

        Public Function filtroTransSitDecPer2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 5)
        End Function

#End Region

#Region "DecPer3: module 6"

        ''' <summary>
        ''' Same result as filtroModuloLinhaNovPer3: module 6 of line linhaMatId.
        ''' </summary>
        Public Function filtroModuloLinhaDecPer3(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 6)
        End Function

        ''' <summary>
        ''' Same as GetIdNovPer3: module 6.
        ''' </summary>
        Public Function GetIdDecPer3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 6)
        End Function

        Public Function GetIdAlineaDecPer3(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoDecPer3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 6)
        End Function

        Public Function filtroTransSitDecPer3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 6)
        End Function

#End Region

#Region "Oit1Per1: module 1"

        ''' <summary>
        ''' The nine-module layout starts at module 1 for Oit1 period 1, the same result as
        ''' filtroModuloLinhaOitPer1.
        ''' </summary>
        Public Function filtroModuloLinhaOit1Per1(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 1)
        End Function

        ''' <summary>
        ''' Same as GetIdOitPer1; the two layouts agree on modules 1 to 3.
        ''' </summary>
        Public Function GetIdOit1Per1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 1)
        End Function

        Public Function GetIdAlineaOit1Per1(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoOit1Per1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 1)
        End Function

        Public Function filtroTransSitOit1Per1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 1)
        End Function

#End Region

#Region "Oit1Per2: module 2"

        ''' <summary>
        ''' Module 2 of line linhaMatId, as in OitPer2.
        ''' </summary>
        Public Function filtroModuloLinhaOit1Per2(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 2)
        End Function

        Public Function GetIdOit1Per2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 2)
        End Function

        Public Function GetIdAlineaOit1Per2(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoOit1Per2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 2)
        End Function

        Public Function filtroTransSitOit1Per2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 2)
        End Function

#End Region

#Region "Oit1Per3: module 3"

        ''' <summary>
        ''' Module 3 of line linhaMatId, as in OitPer3.
        ''' </summary>
        Public Function filtroModuloLinhaOit1Per3(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 3)
        End Function

        Public Function GetIdOit1Per3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 3)
        End Function

        Public Function GetIdAlineaOit1Per3(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoOit1Per3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 3)
        End Function

        Public Function filtroTransSitOit1Per3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 3)
        End Function

#End Region

#Region "Nov1Per1: module 4"

        ''' <summary>
        ''' Nov1 period 1 maps to 3 + 1 = 4, matching NovPer1; only the Dec1 regions differ from the
        ''' six-module layout.
        ''' </summary>
        Public Function filtroModuloLinhaNov1Per1(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 4)
        End Function

        ''' <summary>
        ''' Module 4 among the subject's modules, the same as GetIdNovPer1.
        ''' </summary>
        Public Function GetIdNov1Per1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 4)
        End Function

        Public Function GetIdAlineaNov1Per1(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoNov1Per1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 4)
        End Function

        Public Function filtroTransSitNov1Per1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 4)
        End Function

#End Region

#Region "Nov1Per2: module 5"

        ''' <summary>
        ''' Module 3 + 2 = 5 of line linhaMatId.
        ''' </summary>
        Public Function filtroModuloLinhaNov1Per2(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 5)
        End Function

        Public Function GetIdNov1Per2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 5)
        End Function

        Public Function GetIdAlineaNov1Per2(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoNov1Per2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 5)
        End Function

        Public Function filtroTransSitNov1Per2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 5)
        End Function

#End Region

#Region "Nov1Per3: module 6"

        ''' <summary>
        ''' Module 3 + 3 = 6 of line linhaMatId.
        ''' </summary>
        Public Function filtroModuloLinhaNov1Per3(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 6)
        End Function

        Public Function GetIdNov1Per3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 6)
        End Function

        Public Function GetIdAlineaNov1Per3(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoNov1Per3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 6)
        End Function

        Public Function filtroTransSitNov1Per3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 6)
        End Function

#End Region

#Region "Dec1Per1: module 7"

        ''' <summary>
        ''' Dec1 period 1 maps to 6 + 1 = 7, whereas DecPer1 gives 4; here the nine-module layout
        ''' departs from the six-module one.
        ''' </summary>
        Public Function filtroModuloLinhaDec1Per1(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 7)
        End Function

        ''' <summary>
        ''' Module 7 among the subject's modules; with a six-module subject, Find returns Nothing.
        ''' </summary>
        Public Function GetIdDec1Per1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 7)
        End Function

        ''' <summary>
        ''' Same as every other GetIdAlinea variant: only idAlinea matters.
        ''' </summary>
        Public Function GetIdAlineaDec1Per1(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoDec1Per1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 7)
        End Function

        Public Function filtroTransSitDec1Per1(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 7)
        End Function

#End Region

#Region "Dec1Per2: module 8"

        ''' <summary>
        ''' Module 6 + 2 = 8 of line linhaMatId.
        ''' </summary>
        Public Function filtroModuloLinhaDec1Per2(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 8)
        End Function

        ''' <summary>
        ''' Module 8 among the subject's modules, the same test as the two transition filters below.
        ''' </summary>
        Public Function GetIdDec1Per2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 8)
        End Function

        Public Function GetIdAlineaDec1Per2(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        Public Function filtroTransicaoDec1Per2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 8)
        End Function

        Public Function filtroTransSitDec1Per2(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 8)
        End Function

#End Region

#Region "Dec1Per3: module 9"

        ''' <summary>
        ''' Module 6 + 3 = 9, the highest module any predicate here looks for, so a tenth module on
        ''' a line is never matched.
        ''' </summary>
        Public Function filtroModuloLinhaDec1Per3(ByVal linha As LinhaMatriculaModulo) As Boolean
            Return ModuloLinha(linha, 9)
        End Function

        ''' <summary>
        ''' Module 9 among the narrowed subject modules; with fewer than nine modules on the
        ''' subject, Find returns Nothing.
        ''' </summary>
        Public Function GetIdDec1Per3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 9)
        End Function

        Public Function GetIdAlineaDec1Per3(ByVal alinea As Alinea) As Boolean
            Return AlineaActual(alinea)
        End Function

        ''' <summary>
        ''' Identical to GetIdDec1Per3.
        ''' </summary>
        Public Function filtroTransicaoDec1Per3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 9)
        End Function

        ''' <summary>
        ''' Identical to GetIdDec1Per3 and filtroTransicaoDec1Per3; all three test for module 9
        ''' only.
        ''' </summary>
        Public Function filtroTransSitDec1Per3(ByVal habMod As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return ModuloHabilitacao(habMod, 9)
        End Function

#End Region

    End Class
End Namespace
