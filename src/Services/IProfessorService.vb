Namespace Services
    ''' <summary>
    ''' The teacher operations on class minutes, director summaries and teacher assignments, as
    ''' ProfessorService implements them (Services/ProfessorService.ActasEDirectores.vb).
    ''' </summary>
    Public Interface IProfessorService

        ''' <summary>
        ''' Takes a class id and returns that class's minutes as DTOActasEquipaPedagogica entries.
        ''' </summary>
        Function DaListaActasEquipaPedagogica(ByVal IDTurma As Integer) As List(Of RecorrenteService.DALDTOs.DTOActasEquipaPedagogica)

        ''' <summary>
        ''' This one is keyed by the acta id, not the class id, and returns that acta's agenda
        ''' items.
        ''' </summary>
        Function DaListaActasOrdemTrabalhos(ByVal IDActa As Integer) As List(Of RecorrenteService.DALDTOs.DTOActasOrdemTrabalho)

        Function DaListaActasOutrosElementos(ByVal IDActa As Integer) As List(Of RecorrenteService.DALDTOs.DTOActasOutrosElementos)

        ''' <summary>
        ''' The acta's fields, its agenda items and its other members are all passed together in one
        ''' call.
        ''' </summary>
        Sub GravaActaEquipaPegagogica(ByVal IDActa As Integer, ByVal IDTurma As Integer, ByVal Data As Date, ByVal Hora As String, ByVal IDPresidente As Integer, ByVal IDSecretario As Integer, ByVal TextoActa As String, ByVal Bloqueada As Boolean, ByVal ListaOrdem As List(Of RecorrenteService.DALDTOs.DTOActasOrdemTrabalho), ByVal ListaOutros As List(Of RecorrenteService.DALDTOs.DTOActasOutrosElementos))

        ''' <summary>
        ''' Results are filtered by teacher, class, school year and a summary type given as a
        ''' string.
        ''' </summary>
        Function DaListaSumariosDTurmaDCurso(ByVal FKProfessor As Integer, ByVal IDTurma As Integer, ByVal TipoSumario As String, ByVal AnoLectivo As Integer) As List(Of RecorrenteService.DALDTOs.DTOsumarioDTurmaDCurso)

        ''' <summary>
        ''' The whole list of summaries is passed in one call, and nothing is returned.
        ''' </summary>
        Sub GravaSumarioDTurmaDCurso(ByVal Lista As List(Of RecorrenteService.DALDTOs.DTOsumarioDTurmaDCurso))

        ''' <summary>
        ''' This takes the same parameters as VerificaProfessorDirectorCurso and gives a yes or no
        ''' answer.
        ''' </summary>
        Function VerificaProfessorDirectorTurma(ByVal AnoLectivo As Integer, ByVal IDProfessor As Integer, ByVal IDEscola As Integer) As Boolean

        Function VerificaProfessorDirectorCurso(ByVal AnoLectivo As Integer, ByVal IDProfessor As Integer, ByVal IDEscola As Integer) As Boolean

        ''' <summary>
        ''' The start date is keyed by teacher, discipline and class together.
        ''' </summary>
        Function DaDataInicioProfessorActivo(ByVal IDProfessor As Integer, ByVal IDDisciplina As Integer, ByVal IDTurma As Integer) As Date

        Function DaDataTermoProfessorActivo(ByVal IDProfessor As Integer, ByVal IDDisciplina As Integer, ByVal IDTurma As Integer) As Date

        ''' <summary>
        ''' Unlike the other list methods, this returns a DataTable rather than a DTO list, and it
        ''' takes only a school id.
        ''' </summary>
        Function DaListaProfessoresParaDisciplina(ByVal IDEscola As Integer) As DataTable

    End Interface
End Namespace
