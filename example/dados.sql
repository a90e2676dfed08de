-- Sample data for the example program (loaded into database dbo after db/*.sql): one course with three
-- subjects, two classes of lective year 2025 with their offers and shifts, and a teacher on two of them.
USE dbo;

INSERT INTO D_Configuracao (PK_Configuracao, FK_Escola, NumMinutosUmTempo, SumariosPorHoraInicioFim) VALUES (1, 1, 45, 0);

INSERT INTO C_Curso (PK_Curso, Nome, CodigoInterno, Abreviatura, CursoOficial, FK_Escola) VALUES
    (1, 'Técnico de Informática de Gestão', 'TIG', 'TIG', 0, 1);

INSERT INTO C_Disciplina (PK_Disciplina, NomeExtenso, Sigla) VALUES
    (1, 'Português', 'PORT'), (2, 'Matemática', 'MAT'), (3, 'Programação', 'PROG');

INSERT INTO C_MatrizCurricular (PK_MatrizCurricular, FK_Curso, FK_Disciplina, FK_GrupoOpcaoDisciplinar, FK_ComponenteFormacao, Ordem, CargaHorariaTotal, Ativo, MatrizOficial) VALUES
    (1, 1, 1, 0, 1, 1, 320, 1, 1), (2, 1, 2, 0, 2, 2, 300, 1, 1), (3, 1, 3, 0, 3, 3, 400, 1, 1);

INSERT INTO M_Turma (PK_Turma, AnoLectivo, Designacao, FK_Ano) VALUES (1, 2025, '10º A', 10), (2, 2025, '11º B', 11);

INSERT INTO M_OfertaCurricular (PK_OfertaCurricular, FK_Turma, FK_MatrizCurricular, CargaHoraria, FK_Escola, Ordem) VALUES
    (1, 1, 1, 135, 1, 1), (2, 1, 2, 90, 1, 2), (3, 1, 3, 180, 1, 3), (4, 2, 1, 90, 1, 1), (5, 2, 3, 135, 1, 2);

INSERT INTO M_OfertaTurno (PK_OfertaTurno, FK_OfertaCurricular, Numero) VALUES (1, 1, 1), (2, 2, 1), (3, 3, 1), (4, 4, 1), (5, 5, 1);

INSERT INTO D_Professor (PK_Professor, Nome, NomeReduzido, FK_Escola, Apagado) VALUES (1, 'Maria Silva', 'M. Silva', 1, 0);

INSERT INTO P_ProfessorTurno (FK_OfertaTurno, FK_Professor, Activo, Inicio) VALUES (3, 1, 1, '2025-09-15'), (5, 1, 1, '2025-09-15');
