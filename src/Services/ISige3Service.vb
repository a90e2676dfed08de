Namespace Services
    ''' <summary>
    ''' What the callers do with the SIGE3 system, whichever server version answers:
    ''' Sige3Service.getWs(url) returns Sige3Service_36 or Sige3Service behind this interface.
    ''' </summary>
    Public Interface ISige3Service
        ''' <summary>Sends the students of the given classes (with their classes, years and scales) and returns how many were sent.</summary>
        Function CreateUsers(ByVal url As String, ByVal ListaT As List(Of DALDTOs.DTOTurmaNew), ByVal ExportarEscaloesSase As Boolean, ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal DTOEquivEsc As DALDTOs.DTOConfigEscalaoSIGE3, ByVal Utilizador As String, ByVal EnderecoIP As String) As Integer
        ''' <summary>Sends one student of one class; returns 1 when sent, 0 otherwise.</summary>
        Function CreateUser(ByVal url As String, ByVal PKTurma As Integer, ByVal PKALuno As Integer, ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal DTOEquivEsc As DALDTOs.DTOConfigEscalaoSIGE3, ByVal Utilizador As String, ByVal EnderecoIP As String) As Integer
        ''' <summary>Takes every student of the server out of their classes; True when the server reports success.</summary>
        Function ColocaAlunosSemTurma(ByVal url As String, ByVal AnoLectivo As Integer, ByVal Utilizador As String, ByVal EnderecoIP As String) As Boolean
        ''' <summary>True when the server at url answers.</summary>
        Function VerificaLigacaoWebServiceSigeOK(ByVal url As String) As Boolean
        ''' <summary>The saved equivalence between local scales and SIGE3 scales for a school and year.</summary>
        Function DaEquivalenciaEscaloesSIGE3(ByVal IDEscola As Integer, ByVal AnoLectivo As Integer) As DALDTOs.DTOConfigEscalaoSIGE3
        Sub GravaEquivalenciaEscaloesSIGE3(ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal D As DALDTOs.DTOConfigEscalaoSIGE3)
    End Interface
End Namespace
