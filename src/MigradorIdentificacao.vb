' Moves student identification data that points at the recurring database's lookup tables
' (professions, postal codes, vaccine types) so it points at the matching rows in the MISI and
' identity lookup tables. Run is the entry point. It skips the work when JaCorreuMigracao reports
' a finished run, copies backup tables, runs the three remaps in order and then renames the
' recurring lookup tables. Each remap matches entries by code or name, not by key, and collects
' per-row key changes in a dictionary. It then issues plain UPDATE statements against I_IdentAluno
' or I_BoletimVacinas.
Imports InovarMais.Core.Shared
Imports InovarServices
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports InovarRecorrenteDAL.DALMISI
Imports InovarRecorrenteDAL.DALIDENT

Public Class MigradorIdentificacao

  ''' <summary>
  ''' Typed projection of a t_codigos_postais row, so postal codes from both databases can be
  ''' compared in memory.
  ''' </summary>
  Private Class CP
    Public Property ID As Integer
    Public Property Codigo As String
    Public Property CP3 As String
    Public Property Localidade As String
  End Class
  ''' <summary>
  ''' Shared lock object, so concurrent calls to Run within the process run one at a time.
  ''' </summary>
  Private Shared _semaforo As New Object

  ''' <summary>
  ''' The order matters. BackupData creates tmp_D_Escola, which JaCorreuMigracao later treats as the
  ''' mark of a finished migration. The renames come last because the remaps still read the
  ''' recurring tables being renamed.
  ''' </summary>
  Sub Run()
    SyncLock _semaforo

      If JaCorreuMigracao() = True Then Return

      If SubSistema.TemRecorrente Then
        BackupData()
      End If

      RunProfissoes()
      RunPostais()
      RunVacinas()

      If SubSistema.TemRecorrente Then
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_ProfissaoMISI, D_ProfissaoMISI_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename T_CODIGOS_POSTAIS, T_CODIGOS_POSTAIS_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_NacionalidadeMISI, D_NacionalidadeMISI_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_FreguesiasMISI, D_FreguesiasMISI_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_DistritosMISI, D_DistritosMISI_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_ConcelhosMISI, D_ConcelhosMISI_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_SituacaoEmpregoMISI, D_SituacaoEmpregoMISI_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_TipoTransporte, D_TipoTransporte_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_SistemaSaude, D_SistemaSaude_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_FormacaoAcademicaMISI, D_FormacaoAcademicaMISI_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_TipoAbonoFamilia, D_TipoAbonoFamilia_unused;")
        SQL.X(BdItem.DBRecorrente, "exec sp_rename D_TipoVacina, D_TipoVacina_unused;")
      End If

    End SyncLock
  End Sub

  ''' <summary>
  ''' Returns True when there is no recurring subsystem. Otherwise it returns True only if the query
  ''' on tmp_D_Escola succeeds, meaning BackupData has already created it.
  ''' </summary>
  Public Function JaCorreuMigracao() As Boolean
    'Não correr em sistemas "novos"
    If SubSistema.TemRecorrente = False Then
      'Já correu
      Return True
    Else
      Try
        ' Any exception, such as the table not existing, is read as "not migrated yet".
        Dim dt = SQL.Q(BdItem.DBRecorrente, "select top(1) * from tmp_D_Escola")
        Return True
      Catch ex As Exception
        Return False
      End Try
    End If
  End Function

  Private Sub BackupData()
    ' SELECT INTO creates each backup table, so this fails if the table already exists.
    SQL.X(BdItem.DBRecorrente, "select * into dbo.tmp_D_Escola from D_Escola")
    ' Backs up the identity rows of students enrolled in the recurring database, reached through a
    ' cross-database join built from its name.
    SQL.X(BdItem.DBIdentidade, "select i.* into dbo.tmp_I_IdentAluno_rec from I_IdentAluno i join " + SQL.GetBdName(BdItem.DBRecorrente) + ".dbo.M_Matricula on PK_IdentAluno = FK_Aluno")
    SQL.X(BdItem.DBRecorrente, "select * into dbo.tmp_D_EncarregadoEducacao from D_EncarregadoEducacao")
  End Sub

  Public Sub RunProfissoes()

    Dim allToSaveIdentidade As New Dictionary(Of Integer, Integer)
    Dim allToSaveRecorrente As New Dictionary(Of Integer, Integer)
    Dim profissaoPai As New Dictionary(Of Integer, Integer)
    Dim profissaoMae As New Dictionary(Of Integer, Integer)

    Dim pais As DataTable
    Dim aP As New List(Of Profissao_Misi)
    aP = (New Profissao_MisiCollection).Load().GetList()
    Dim aR As New List(Of InovarRecorrenteDAL.DAL.ProfissaoMISI)

    If SubSistema.TemRecorrente Then aR = (New InovarRecorrenteDAL.DAL.ProfissaoMISICollection).Load().GetList()

    Dim dt = New DataTable
    ' One row per enrolled student, holding their latest enrollment date and tagged 'R'.
    If SubSistema.TemRecorrente Then dt.Merge(SQL.Q(BdItem.DBRecorrente, "select FK_Aluno, max(DataMatricula) data, 'R' Tipo from M_Matricula group by FK_Aluno"))
    dt.Sort("data", False)

    Dim idU As List(Of Integer) = dt.Distinct("FK_Aluno")
    If Not idU.Any Then Return
    ' Loads the father and mother profession keys for every enrolled student in one IN query.
    pais = SQL.Q(BdItem.DBIdentidade, $"select pk_identaluno, codigo_socio_pai, codigo_socio_mae from i_identaluno where pk_identaluno in ({idU.ToCsv()})")

    For Each i In idU
      Dim id = i
      Dim row = dt.Select($"FK_Aluno = {id}").First

      If row.Try("Tipo") = "A" Then Continue For
      Dim eid = pais.Select($"pk_identaluno = {id}").FirstOrDefault

      'Não existe nada a migrar, saltar
      If eid Is Nothing Then Continue For

      If row.Try("Tipo") = "R" Then
        ' Finds the recurring profession the student's stored key refers to.
        Dim r1 = aR.FirstOrDefault(Function(x) x.Pk_ProfissaoMISI = eid.Try("Codigo_Socio_Pai", 0))
        Dim r2 = aR.FirstOrDefault(Function(x) x.Pk_ProfissaoMISI = eid.Try("Codigo_Socio_Mae", 0))
        If r1 IsNot Nothing Then
          Dim p1 = aP.FirstOrDefault(Function(x) x.CodProf = r1.CodProf)
          ' No MISI profession with the same CodProf, so one is created and added to aP. Later
          ' students with that code then reuse it instead of creating a duplicate.
          If p1 Is Nothing Then
            Dim p2 = New Profissao_Misi
            p2.CodProf = r1.CodProf
            p2.Profissao = r1.Profissao
            p2.Classe_Id = r1.Classe_Id
            p2.Save()
            aP.Add(p2)
            ' profissaoPai collects the father's profession and profissaoMae the mother's.
            profissaoPai(id) = p2.Pk_ProfissaoMISI
          Else
            ' Only keys that differ are queued. For example, recurring key 7 with CodProf X and
            ' MISI key 12 with CodProf X queue Codigo_Socio_Pai = 12. If both keys were 7, nothing
            ' would be queued.
            If r1.Pk_ProfissaoMISI <> p1.Pk_ProfissaoMISI Then
              profissaoPai(id) = p1.Pk_ProfissaoMISI
            End If
          End If
        End If
        If r2 IsNot Nothing Then
          Dim p1 = aP.FirstOrDefault(Function(x) x.CodProf = r2.CodProf)
          If p1 Is Nothing Then
            Dim p2 = New Profissao_Misi
            p2.CodProf = r2.CodProf
            p2.Profissao = r2.Profissao
            p2.Classe_Id = r2.Classe_Id
            p2.Save()
            aP.Add(p2)
            profissaoMae(id) = p2.Pk_ProfissaoMISI
          Else
            If r2.Pk_ProfissaoMISI <> p1.Pk_ProfissaoMISI Then
              profissaoMae(id) = p1.Pk_ProfissaoMISI
            End If
          End If
        End If
      End If

    Next

    ' Each dictionary holds at most one entry per student, so each student gets at most one update
    ' per parent.
    Dim updatesPai As String = String.Join("; ", profissaoPai.Select(Function(x) "update I_IdentAluno set Codigo_Socio_Pai = " & x.Value & " where PK_IdentAluno = " & x.Key))
    Dim updatesMae As String = String.Join("; ", profissaoMae.Select(Function(x) "update I_IdentAluno set Codigo_Socio_Mae = " & x.Value & " where PK_IdentAluno = " & x.Key))

    ' All updates for one parent are sent as a single batch through SQL.Q, with no chunking.
    If profissaoPai.Any Then SQL.Q(BdItem.DBIdentidade, updatesPai)
    If profissaoMae.Any Then SQL.Q(BdItem.DBIdentidade, updatesMae)
  End Sub

  Public Sub RunPostais()

    Dim pToSaveIdentidade As New Dictionary(Of Integer, Integer)
    Dim codigoPostalAluno As New Dictionary(Of Integer, Integer)

    Dim pais As DataTable
    ' MISI postal codes, the target set. New codes are appended to it during the loop.
    Dim aP = SQL.Q(BdItem.DBMisi, "select * from t_codigos_postais").ToTypedList(Of CP)()
    Dim aR As New List(Of CP)

    If SubSistema.TemRecorrente Then aR = SQL.Q(BdItem.DBRecorrente, "select * from t_codigos_postais").ToTypedList(Of CP)()

    Dim dt = New DataTable
    If SubSistema.TemRecorrente Then dt.Merge(SQL.Q(BdItem.DBRecorrente, "select FK_Aluno, max(DataMatricula) data, 'R' Tipo from M_Matricula group by FK_Aluno"))
    dt.Sort("data", False)

    Dim idU As List(Of Integer) = dt.Distinct("FK_Aluno")
    If Not idU.Any Then Return
    ' Maps student key to current postal code key. Students with no identity row are absent and
    ' are skipped below.
    Dim alunoCP = SQL.Q(BdItem.DBIdentidade, $"select pk_identaluno, ID_Codigo_Postal from i_identaluno where pk_identaluno in ({idU.ToCsv()})").ToDictionary(Of Integer, Integer)("pk_identaluno", "ID_Codigo_Postal")

    For Each i In idU
      Dim id = i
      Dim row = dt.Select($"FK_Aluno = {id}").First

      If row.Try("Tipo") = "A" Then Continue For

      'Não existe nada a migrar, saltar
      If alunoCP.ContainsKey(id) = False Then Continue For

      Dim cpID = alunoCP(id)

      If row.Try("Tipo") = "R" Then
        Dim cpRec As CP = aR.FirstOrDefault(Function(x) x.ID = cpID)
        'no recorrente existe
        If cpRec IsNot Nothing Then
          ' A postal code is the same when both Codigo and CP3 match. Localidade is not compared.
          Dim r1 = aP.FirstOrDefault(Function(x) x.Codigo = cpRec.Codigo And x.CP3 = cpRec.CP3)
          If r1 Is Nothing Then
            Dim p2 = New T_Codigos_Postai
            p2.Codigo = cpRec.Codigo
            p2.CP3 = cpRec.CP3
            p2.Localidade = cpRec.Localidade
            p2.Save()
            ' The saved entity's generated Id is copied into the cache, so later students match it
            ' by code.
            aP.Add(New CP With {.ID = p2.Id, .Codigo = p2.Codigo, .CP3 = p2.CP3, .Localidade = p2.Localidade})
            codigoPostalAluno(id) = p2.Id
          Else
            ' The student is queued only when the MISI key differs from the stored recurring key.
            If cpRec.ID <> r1.ID Then
              codigoPostalAluno(id) = r1.ID
            End If
          End If
        End If
      End If

    Next

    Dim ss1 = From x In codigoPostalAluno Select "update I_IdentAluno set ID_Codigo_Postal = " & x.Value & " where PK_IdentAluno = " & x.Key

    If ss1.Any Then
      ' Updates go out in batches of 200 statements. For example, 450 updates run at i = 0, 200
      ' and 400, sending 200, 200 and 50 statements.
      For i = 0 To ss1.Count - 1 Step 200
        Dim ss = ss1.Skip(i).Take(200)
        SQL.X(BdItem.DBIdentidade, String.Join(";", ss))
      Next
    End If

  End Sub

  Public Sub RunVacinas()

    Dim allToSaveIdentidade As New Dictionary(Of Integer, Integer)
    Dim vacinas As DataTable

    Dim aV = (New TipoVacinaCollection).Load().GetList()
    Dim aVR As New List(Of InovarRecorrenteDAL.DAL.TipoVacina)

    If SubSistema.TemRecorrente Then aVR = (New InovarRecorrenteDAL.DAL.TipoVacinaCollection).Load().GetList()

    ' Every vaccination record in the identity database is loaded. The students found here limit
    ' the enrollment query below.
    vacinas = SQL.Q(BdItem.DBIdentidade, "select PK_BoletimVacina, id_aluno, ID_Vacina from I_BoletimVacinas")

    Dim ida As List(Of Integer) = vacinas.Distinct("id_aluno")

    'nao existem registo duma aluno saltar
    If Not ida.Any Then Return

    Dim dt = New DataTable
    ' Latest enrollment per student, limited to students who have vaccination records.
    If SubSistema.TemRecorrente Then dt.Merge(SQL.Q(BdItem.DBRecorrente, $"select FK_Aluno, max(DataMatricula) data, 'R' Tipo from M_Matricula where fk_aluno in ({ida.ToCsv}) group by FK_Aluno"))
    dt.Sort("data", False)

    For Each c In ida
      Dim cc = c
      'todos os registos q estão no rec e ainda n estão no ident
      Dim r = dt.Select($"FK_Aluno = {cc}")

      ' Students not enrolled in the recurring database are left unchanged.
      If r.Length = 0 Then Continue For

      Dim row = r.First

      If row.Try("Tipo") = "A" Then
        'existe no ident + recente logo é mais recente no ident portanto não é preciso fazer nada, já foi migrado
        Continue For
      ElseIf row.Try("Tipo") = "R" Then
        Dim rs = vacinas.Select($"id_aluno = {cc}")

        If rs.Length = 0 Then
          Continue For
        End If

        For Each rvacina In rs
          Dim boletimId As Integer = rvacina.Try("PK_BoletimVacina", 0)

          Dim vacina As Integer = rvacina.Try("ID_Vacina", 0)
          ' Resolves the stored vaccine key against the recurring vaccine types.
          Dim rV = aVR.FirstOrDefault(Function(x) x.Pk_TipoVacina = vacina)

          If rV Is Nothing Then
            'não esta no recorrente? nem q seja pelo sql director xD
            Continue For
          Else
            'procura se esta no ident para poder fazer o atalho neste momento
            Dim rVI = aV.FirstOrDefault(Function(x) x.Vacina.ToUpper = rV.Vacina.ToUpper)
            ' Vaccine types are matched by name, ignoring case. Unlike professions and postal
            ' codes, no missing type is created, so the record keeps its key.
            If rVI Is Nothing Then Continue For

            ' Keyed by vaccination record rather than by student, so each record of a student can
            ' be remapped on its own.
            If vacina <> rVI.Pk_TipoVacina Then

              allToSaveIdentidade(boletimId) = rVI.Pk_TipoVacina
            End If
          End If

        Next

      End If
    Next

    Dim cmd = From x In allToSaveIdentidade Select "update I_BoletimVacinas set ID_Vacina = " & x.Value & " where PK_BoletimVacina = " & x.Key

    If cmd.Any Then
      ' Same 200-statement batching as the postal code updates.
      For i = 0 To cmd.Count - 1 Step 200
        Dim ss = cmd.Skip(i).Take(200)
        SQL.X(BdItem.DBIdentidade, String.Join(";", ss))
      Next
    End If
  End Sub


End Class
