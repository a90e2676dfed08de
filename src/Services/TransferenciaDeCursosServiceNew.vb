Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL

Namespace Services
    ''' <summary>
    ''' Moves the classes from the official courses to the school's own (non-official) copies, the
    ''' layout of the new model: qualification records point at the official course, while a class's
    ''' offers point at the curriculum rows of a non-official copy with the same internal code.
    ''' </summary>
    Public Class TransferenciaDeCursosServiceNew

        ''' <summary>
        ''' For every official course whose curriculum rows are still used by class offers, finds the
        ''' non-official copy with the same CodigoInterno (creating it with CursoServiceNew.CriaCurso
        ''' when there is none) and points each of those offers at the copy's row for the same
        ''' subject and option group. Offers whose subject has no row in the copy are left as they
        ''' are. Running it again changes nothing, because no offer then points at an official course.
        ''' Qualification records are not touched.
        ''' </summary>
        Public Sub TransitaCursos()
            Dim cursoSrv As New CursoServiceNew

            Dim oficiais As List(Of Curso) = DB.Select().From(Curso.Schema) _
                .Where(Curso.Columns.CursoOficial).IsNotEqualTo(0) _
                .ExecuteAsCollection(Of CursoCollection)().GetList()

            For Each oficial As Curso In oficiais
                Dim matrizesOficiais As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, oficial.Pk_Curso).Load().GetList()
                If matrizesOficiais.Count = 0 Then Continue For

                Dim idsMatrizes As List(Of Integer) = matrizesOficiais.Select(Function(m) m.Pk_MatrizCurricular).ToList()
                Dim ofertas As List(Of OfertaCurricular) = DB.Select().From(OfertaCurricular.Schema) _
                    .Where(OfertaCurricular.Columns.Fk_MatrizCurricular).In(idsMatrizes) _
                    .ExecuteAsCollection(Of OfertaCurricularCollection)().GetList()
                ' Official courses no class uses need no copy.
                If ofertas.Count = 0 Then Continue For

                Dim copia As Curso = DB.Select().From(Curso.Schema) _
                    .Where(Curso.Columns.CodigoInterno).IsEqualTo(oficial.CodigoInterno) _
                    .And(Curso.Columns.CursoOficial).IsEqualTo(0) _
                    .ExecuteAsCollection(Of CursoCollection)().FirstOrDefault()
                If copia Is Nothing Then copia = cursoSrv.CriaCurso(oficial.CodigoInterno)
                If copia Is Nothing OrElse copia.Pk_Curso = oficial.Pk_Curso Then Continue For

                Dim matrizesCopia As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, copia.Pk_Curso).Load().GetList()

                For Each oferta As OfertaCurricular In ofertas
                    Dim idMatriz As Integer = oferta.Fk_MatrizCurricular
                    Dim origem As MatrizCurricular = matrizesOficiais.Find(Function(m) m.Pk_MatrizCurricular = idMatriz)
                    If origem Is Nothing Then Continue For
                    Dim destino As MatrizCurricular = matrizesCopia.Find(Function(m) m.Fk_Disciplina = origem.Fk_Disciplina AndAlso m.Fk_GrupoOpcaoDisciplinar = origem.Fk_GrupoOpcaoDisciplinar)
                    If destino Is Nothing Then Continue For
                    oferta.Fk_MatrizCurricular = destino.Pk_MatrizCurricular
                    oferta.Save()
                Next
            Next
        End Sub

    End Class
End Namespace
