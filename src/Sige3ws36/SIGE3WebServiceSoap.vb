' Declares the client side of a SOAP web service as a WCF service contract. Each method is one
' request-reply operation, sent under the Action URI in its attribute, with message bodies written
' and read by XmlSerializer. A channel or proxy built for this interface turns a call into one
' request, waits for the reply, and reads it into the declared return type, or throws if the reply
' is a fault. The interface holds no state, and the contract imposes no call order, so any
' sequencing between operations belongs to the service. Option Strict Off lets callers pass wider
' numbers to narrower parameters, and an overflow then shows only at run time.
Option Strict Off
Option Explicit On

Imports System

Namespace Sige3ws36
    
    ''' <summary>
    ''' ConfigurationName ties this contract to client endpoint configuration whose contract
    ''' attribute reads exactly Sige3ws36.SIGE3WebServiceSoap. Renaming the interface or its
    ''' namespace leaves configuration working, but changing this string breaks the lookup. No
    ''' Namespace is set, so WCF uses the default tempuri namespace. Every Action below shares that
    ''' prefix, and the request and reply wrapper elements are qualified by it.
    ''' GeneratedCodeAttribute only marks the type as tool-produced for analysis tools and has no
    ''' effect at run time.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Sige3ws36.SIGE3WebServiceSoap")>  _
    Public Interface SIGE3WebServiceSoap
        
        ''' <summary>
        ''' The service matches the Action value to choose the operation. ReplyAction star means the
        ''' client requires no particular Action header on the reply. ServiceKnownType prepares the
        ''' serializer for WSBase in this operation's messages, and SupportFaults makes
        ''' XmlSerializer handle fault details as well. Every operation below repeats the same three
        ''' attributes in the same pattern. With no parameters, the request body is an empty wrapper
        ''' element named after the method.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllCicloWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllCicloWithoutExternalID() As WSCiclo()
        
        ''' <summary>
        ''' Each of the eighteen parameters becomes a child element of the request wrapper, named
        ''' exactly as the parameter and kept in declaration order, so renaming or reordering a
        ''' parameter changes what the service receives. CodigoPostal and CodigoPostalExtensao are
        ''' Integer, so leading zeros cannot travel: an extension written as 0050 is sent as 50.
        ''' dataNascimento goes out as xs:dateTime, carrying a time and an offset that depends on
        ''' the value's Kind.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarAluno", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarAluno(ByVal ExternalID As String, ByVal Nome As String, ByVal Processo As Integer, ByVal dataNascimento As Date, ByVal NIF As String, ByVal Sexo As String, ByVal Morada As String, ByVal CodigoPostal As Integer, ByVal CodigoPostalExtensao As Integer, ByVal localidade As String, ByVal SaidaLivre As Boolean, ByVal SaidaUltimoTempo As Boolean, ByVal SaidaAlmoco As Boolean, ByVal IDEscalao As Long, ByVal Ano As Integer, ByVal TipoEnsino As Integer, ByVal NomeTurma As String, ByVal IDMISIEscola As Integer) As Result
        
        ''' <summary>
        ''' Shares its name stem, Action prefix and return type with the Without variant below; on
        ''' the wire only the wrapper element and Action header tell the two apart.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllDisciplinaWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllDisciplinaWithExternalID() As WSDisciplina()
        
        ''' <summary>
        ''' Differs from the With variant above only in method name and Action. Whatever selection
        ''' separates the two results happens on the service, and the contract gives the caller no
        ''' way to steer it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllDisciplinaWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllDisciplinaWithoutExternalID() As WSDisciplina()
        
        ''' <summary>
        ''' Takes nothing and returns a bare Boolean, so apart from that flag the caller learns of a
        ''' problem only through a FaultException or a communication exception.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/PassarTodasParaSemTurma", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function PassarTodasParaSemTurma() As Boolean
        
        ''' <summary>
        ''' The WSUtilizador argument is serialized whole by XmlSerializer, which writes only the
        ''' public read/write members of the object. The ResultOfInt64 wrapper is read back from the
        ''' reply body.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilzador2", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarUtilzador2(ByVal utilizador As WSUtilizador) As ResultOfInt64
        
        ''' <summary>
        ''' Has exactly the same parameter and return types as SalvarUtilzador2, so only the Action
        ''' URI and the wrapper element name decide which of the two operations the service runs.
        ''' Swapping the attribute values would silently call the other one.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilzadorByExternID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarUtilzadorByExternID(ByVal utilizador As WSUtilizador) As ResultOfInt64
        
        ''' <summary>
        ''' Forms a With/Without pair with the next operation. Both return WSEscalao arrays and are
        ''' told apart only by Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllEscalaoWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllEscalaoWithExternalID() As WSEscalao()
        
        ''' <summary>
        ''' Counterpart of GetAllEscalaoWithExternalID. It has an identical signature, so the method
        ''' name alone determines the operation invoked.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllEscalaoWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllEscalaoWithoutExternalID() As WSEscalao()
        
        ''' <summary>
        ''' One of the parameterless With/Without pairs. The reply is a WSTurma array read by
        ''' XmlSerializer, and the request carries only the empty wrapper element.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllTurmaWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllTurmaWithExternalID() As WSTurma()
        
        ''' <summary>
        ''' Same empty request shape and same WSTurma array reply as the With variant; only the
        ''' Action header differs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllTurmaWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllTurmaWithoutExternalID() As WSTurma()
        
        ''' <summary>
        ''' Parameterless query whose reply body is read into a WSUtilizador array. It is the With
        ''' half of the pair that follows.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllUtilizadorWithExternalID() As WSUtilizador()
        
        ''' <summary>
        ''' Mirror of GetAllUtilizadorWithExternalID, differing only in Action and wrapper element
        ''' name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllUtilizadorWithoutExternalID() As WSUtilizador()
        
        ''' <summary>
        ''' Returns WSUtilizadorGrupo items. The same element type is returned by GetAllGrupo and
        ''' GetAllUtilizadorGrupo further down, so the type alone does not reveal which operation
        ''' produced a list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorGrupoWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllUtilizadorGrupoWithExternalID() As WSUtilizadorGrupo()
        
        ''' <summary>
        ''' Without half of the UtilizadorGrupo pair, with an empty request and a WSUtilizadorGrupo
        ''' array reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorGrupoWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllUtilizadorGrupoWithoutExternalID() As WSUtilizadorGrupo()
        
        ''' <summary>
        ''' Parameterless With variant for WSHorario. Its sibling queries below narrow the result by
        ''' a Long id or by an external string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllHorarioWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllHorarioWithExternalID() As WSHorario()
        
        ''' <summary>
        ''' Empty request, WSHorario array reply. Only the Action header separates it from the With
        ''' variant.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllHorarioWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllHorarioWithoutExternalID() As WSHorario()
        
        ''' <summary>
        ''' utilizadorID is a Long sent as xs:long inside an element named utilizadorID. Element
        ''' names are case-sensitive, so the casing of the parameter name is part of the request.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetHorarioByUtilizadorID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetHorarioByUtilizadorID(ByVal utilizadorID As Long) As WSHorario()
        
        ''' <summary>
        ''' Takes the external key as a String instead of the Long used by GetHorarioByUtilizadorID.
        ''' Both return WSHorario arrays, so picking the wrong one compiles but sends a different
        ''' request.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetHorarioByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetHorarioByExternalID(ByVal externalID As String) As WSHorario()
        
        ''' <summary>
        ''' Needs no input and returns a single string read from the reply element.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetDatabaseVersion", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetDatabaseVersion() As String
        
        ''' <summary>
        ''' Same shape as GetDatabaseVersion: empty request, string reply, separate Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetCodeVersion", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetCodeVersion() As String
        
        ''' <summary>
        ''' dataInicio and dataFim are written as xs:dateTime. XmlSerializer writes a Local value
        ''' with the machine's UTC offset, a Utc value with Z, and an Unspecified value with no
        ''' offset, so the Kind of the Date values decides the instant the service sees. The two
        ''' Long ids follow them in the request body in this order.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllDocumentosNotExported", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllDocumentosNotExported(ByVal dataInicio As Date, ByVal dataFim As Date, ByVal UtilizadorID As Long, ByVal TerceiroID As Long) As WSDocumento()
        
        ''' <summary>
        ''' A Sub with IsOneWay left unset is still request-reply, so the caller blocks until the
        ''' service answers and can receive a fault. The ExportedIDs array is written as repeated
        ''' long items inside one ExportedIDs element.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MarkDocumentosAsExported", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub MarkDocumentosAsExported(ByVal ExportedIDs() As Long)
        
        ''' <summary>
        ''' Takes a single request object and returns a response object instead of plain parameters,
        ''' so the body layout is defined by those two types rather than by this signature.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetImagemProduto", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetImagemProduto(ByVal request As GetImagemProdutoRequest) As GetImagemProdutoResponse
        
        ''' <summary>
        ''' The whole WSProdutoGrupo object is serialized into the request, not just an identifier.
        ''' Both dates follow it as xs:dateTime values whose offset depends on their Kind.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoIOByGrupoDatas", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProdutoIOByGrupoDatas(ByVal grupo As WSProdutoGrupo, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO()
        
        ''' <summary>
        ''' Same shape as GetProdutoIOByGrupoDatas with a WSProduto as the first element. All four
        ''' ProdutoIO queries return the same WSProdutoIO array type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoIOByProdutoDatas", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProdutoIOByProdutoDatas(ByVal produto As WSProduto, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO()
        
        ''' <summary>
        ''' Passes a WSSectorIRS object and a date range. The element names sector, dataInicio and
        ''' dataFim must match what the service expects.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoIOBySectorDatas", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProdutoIOBySectorDatas(ByVal sector As WSSectorIRS, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO()
        
        ''' <summary>
        ''' Fourth ProdutoIO query, keyed by a serialized WSFamilia object plus the same two date
        ''' elements.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoIOByFamiliaDatas", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProdutoIOByFamiliaDatas(ByVal familia As WSFamilia, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO()
        
        ''' <summary>
        ''' Returns a Double, a binary floating-point value, so a quantity such as 0.1 comes back as
        ''' its nearest binary approximation rather than exactly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetStockAData", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetStockAData(ByVal produto As WSProduto, ByVal data As Date) As Double
        
        ''' <summary>
        ''' valor is a Double sent as xs:double. descricao is sent as given, and the outcome comes
        ''' back in a ResultOfBoolean rather than as a bare Boolean.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetStockProduto", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SetStockProduto(ByVal produtoID As Long, ByVal armazemID As Long, ByVal descricao As String, ByVal valor As Double) As ResultOfBoolean
        
        ''' <summary>
        ''' Identical to SetStockProduto except for the extra data element at the end. Because it is
        ''' a separate operation with its own Action, the two are not overloads.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetStockProdutoByData", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SetStockProdutoByData(ByVal produtoID As Long, ByVal armazemID As Long, ByVal descricao As String, ByVal valor As Double, ByVal data As Date) As ResultOfBoolean
        
        ''' <summary>
        ''' First of six parameterless totals queries that all return WSTotaisExternalID arrays.
        ''' They differ only in method name and Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisAno", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetTotaisAno() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Same empty request and same reply type as GetTotaisAno. Callers cannot tell the results
        ''' apart from the type alone.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisCiclo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetTotaisCiclo() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Another WSTotaisExternalID query without parameters, distinguished only by its Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisGrupo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetTotaisGrupo() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Parameterless totals query sharing its reply type with its five siblings.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisHorario", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetTotaisHorario() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Same shape as the other GetTotais operations, under its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisTurma", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetTotaisTurma() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Last of the six totals queries, again with an empty request and a WSTotaisExternalID
        ''' array reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetTotaisUtilizador() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Processo is Integer here but Long in ActualizarChaveUtilizador. A value above 2147483647
        ''' fits the latter, but passing it here raises OverflowException under Option Strict Off
        ''' before anything is sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorByProcesso", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetUtilizadorByProcesso(ByVal Processo As Integer) As WSUtilizador
        
        ''' <summary>
        ''' Returns one WSUtilizador rather than an array. The lookup key travels as a String
        ''' element named ExternalID.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetUtilizadorByExternalID(ByVal ExternalID As String) As WSUtilizador
        
        ''' <summary>
        ''' Single-object lookup by external string key, returning one WSTurma.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTurmaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetTurmaByExternalID(ByVal ExternalID As String) As WSTurma
        
        ''' <summary>
        ''' Same pattern as the other ByExternalID lookups: a String element in, one WSCiclo out.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetCicloByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetCicloByExternalID(ByVal ExternalID As String) As WSCiclo
        
        ''' <summary>
        ''' Looks up one WSDisciplina by its external string key.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetDisciplinaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetDisciplinaByExternalID(ByVal ExternalID As String) As WSDisciplina
        
        ''' <summary>
        ''' Returns a single WSEscalao for the given ExternalID string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetEscalaoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetEscalaoByExternalID(ByVal ExternalID As String) As WSEscalao
        
        ''' <summary>
        ''' Returns one WSAno. It pairs with SalvarAnoExternalID, which takes the same type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAnoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAnoByExternalID(ByVal ExternalID As String) As WSAno
        
        ''' <summary>
        ''' Both parameters are Strings, so swapping the user and class keys compiles without
        ''' complaint and sends the values under the wrong element names.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UtilizadorAdicionarTurmaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UtilizadorAdicionarTurmaByExternalID(ByVal UtilizadorExternalID As String, ByVal TurmaExternalID As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Same two-String signature as UtilizadorAdicionarTurmaByExternalID, so argument order is
        ''' again unchecked by the compiler. Only the Action decides whether the service adds or
        ''' removes.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UtilizadorRemoverTurmaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UtilizadorRemoverTurmaByExternalID(ByVal UtilizadorExternalID As String, ByVal TurmaExternalID As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Sends one user key followed by an array of WSNotasDisciplinas, each written as an item
        ''' inside the notas element. The single ResultOfBoolean reply covers the whole batch.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarNotasFaltas", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarNotasFaltas(ByVal UtilizadorExternalID As String, ByVal notas() As WSNotasDisciplinas) As ResultOfBoolean
        
        ''' <summary>
        ''' Takes the whole WSEscalao object and returns a ResultOfInt64. Unlike SalvarEscalao
        ''' further down, there is no Novo flag to send.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarEscalaoExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarEscalaoExternalID(ByVal escalao As WSEscalao) As ResultOfInt64
        
        ''' <summary>
        ''' ExternalID-keyed save for WSTurma with the same single-object request and ResultOfInt64
        ''' reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarTurmaExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarTurmaExternalID(ByVal turma As WSTurma) As ResultOfInt64
        
        ''' <summary>
        ''' Saves a WSAno without the Novo flag that SalvarAno carries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarAnoExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarAnoExternalID(ByVal ano As WSAno) As ResultOfInt64
        
        ''' <summary>
        ''' Single WSDisciplina in, ResultOfInt64 out, under its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarDisciplinaExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarDisciplinaExternalID(ByVal disciplina As WSDisciplina) As ResultOfInt64
        
        ''' <summary>
        ''' Saves a WSHorario object and returns a ResultOfInt64, like the other ExternalID saves.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarHorarioExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarHorarioExternalID(ByVal horario As WSHorario) As ResultOfInt64
        
        ''' <summary>
        ''' Product list pair, With half. The reply element type is the same WSProduto used by
        ''' GetAllProduto.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllProdutoWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllProdutoWithExternalID() As WSProduto()
        
        ''' <summary>
        ''' Without half of the Produto pair, differing only in Action and wrapper name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllProdutoWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllProdutoWithoutExternalID() As WSProduto()
        
        ''' <summary>
        ''' The parameter is lowercase-first externalID, unlike the ExternalID used by most lookups.
        ''' Element names are case-sensitive, so this casing is part of the request.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorGrupoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetUtilizadorGrupoByExternalID(ByVal externalID As String) As WSUtilizadorGrupo
        
        ''' <summary>
        ''' Same signature shape as SalvarUtilizadorGrupo without the Novo flag. The object is
        ''' serialized in full.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilizadorGrupoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarUtilizadorGrupoByExternalID(ByVal grupo As WSUtilizadorGrupo) As ResultOfInt64
        
        ''' <summary>
        ''' Two String keys of the same type, so their order is easy to swap without any compile
        ''' error.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetEscalaoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SetEscalaoByExternalID(ByVal UtilizadorExternalID As String, ByVal EscalaoExternalID As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Uses the request/response object pattern, so the message body is shaped by
        ''' AlterarFotoUtilizadorByExternalIDRequest and its response type rather than by plain
        ''' parameters.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AlterarFotoUtilizadorByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function AlterarFotoUtilizadorByExternalID(ByVal request As AlterarFotoUtilizadorByExternalIDRequest) As AlterarFotoUtilizadorByExternalIDResponse
        
        ''' <summary>
        ''' processo is Long here, while GetUtilizadorByProcesso and Venda take Integer. A value
        ''' that fits here may not fit there. The reply is a bare Boolean with no wrapper.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ActualizarChaveUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ActualizarChaveUtilizador(ByVal processo As Long, ByVal ExternalID As String) As Boolean
        
        ''' <summary>
        ''' Both colour arguments are Integer, so the compiler cannot catch swapped corBack and
        ''' corText. Any 32-bit value is accepted on the client side.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MudarCoresDaDisciplina", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function MudarCoresDaDisciplina(ByVal ID As Long, ByVal corBack As Integer, ByVal corText As Integer) As Result
        
        ''' <summary>
        ''' quant is a Single sent as xs:float, carrying about seven significant digits: 16777217
        ''' cannot be stored and is sent as 16777216. precounitario is Decimal, written exactly as
        ''' xs:decimal. XmlSerializer writes tipo as the enum member's name, so the client's
        ''' ProdutoIOTipo names must match the service's.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MovimentarStock", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function MovimentarStock(ByVal produtoExternalID As String, ByVal tipo As ProdutoIOTipo, ByVal quant As Single, ByVal armazemExternalID As String, ByVal descricao As String, ByVal precounitario As Decimal) As Result
        
        ''' <summary>
        ''' Same as MovimentarStock but keyed by Long ids. The warehouse id is the fourth parameter
        ''' here too, so existing call sites line up position for position.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MovimentarStockByID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function MovimentarStockByID(ByVal produtoID As Long, ByVal tipo As ProdutoIOTipo, ByVal quant As Single, ByVal idArmazem As Long, ByVal descricao As String, ByVal precounitario As Decimal) As Result
        
        ''' <summary>
        ''' Parameterless query returning a WSPeriodo array.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllPeriodo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllPeriodo() As WSPeriodo()
        
        ''' <summary>
        ''' Date range query. Both bounds travel as full xs:dateTime values, so any time part of the
        ''' Date values is sent too.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetEmentasByDatas", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetEmentasByDatas(ByVal dataInicio As Date, ByVal dataFim As Date) As WSEmenta()
        
        ''' <summary>
        ''' Parameterless query returning the WSArmazem list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllArmazem", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllArmazem() As WSArmazem()
        
        ''' <summary>
        ''' Returns an array of Result rather than a single one, so a batch of WSMarcarRefeicao
        ''' items can report more than one outcome. userid is written before the array in the
        ''' request.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetRefeicaoExportada", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SetRefeicaoExportada(ByVal userid As Long, ByVal refeicoes() As WSMarcarRefeicao) As Result()
        
        ''' <summary>
        ''' datai and dataf are the element names on the wire, so they must stay spelled this way.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetRefeicaoNaoExportada", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetRefeicaoNaoExportada(ByVal datai As Date, ByVal dataf As Date) As WSMarcarRefeicao()
        
        ''' <summary>
        ''' Same signature as SetRefeicaoExportada; only the Action separates the two batch
        ''' operations.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MarcarRefeicaoCustoZero", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function MarcarRefeicaoCustoZero(ByVal userid As Long, ByVal refeicoes() As WSMarcarRefeicao) As Result()
        
        ''' <summary>
        ''' Takes only the array of zones, with no user id, and returns one Result array for the
        ''' batch.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilizadorZona", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarUtilizadorZona(ByVal zonas() As WSUtilizadorZona) As Result()
        
        ''' <summary>
        ''' Uses WSCancelarRefeicao items rather than the WSMarcarRefeicao used by
        ''' MarcarRefeicaoCustoZero, so the two operations cannot share an item array.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CancelarRefeicaoCustoZero", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function CancelarRefeicaoCustoZero(ByVal userid As Long, ByVal refeicoes() As WSCancelarRefeicao) As Result()
        
        ''' <summary>
        ''' The password goes into the SOAP body as a plain String element named Pass. Any
        ''' protection in transit comes from the endpoint's binding configuration, not from this
        ''' contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CheckLogin", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function CheckLogin(ByVal user As String, ByVal Pass As String, ByVal aluno As Boolean) As Result
        
        ''' <summary>
        ''' The Novo Boolean is written after the object. SalvarAnoExternalID offers the same save
        ''' without that flag.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarAno", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarAno(ByVal ano As WSAno, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' WSDisciplina object plus the Novo flag, returning a ResultOfInt64.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarDisciplina", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarDisciplina(ByVal disciplina As WSDisciplina, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Request/response object pattern, with the body shaped by AlterarFotoRequest and
        ''' AlterarFotoResponse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AlterarFoto", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function AlterarFoto(ByVal request As AlterarFotoRequest) As AlterarFotoResponse
        
        ''' <summary>
        ''' Saves a WSEscalao with the Novo flag, the flagged counterpart of
        ''' SalvarEscalaoExternalID.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarEscalao", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarEscalao(ByVal escalao As WSEscalao, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' WSHorario plus Novo, returning a ResultOfInt64.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarHorario", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarHorario(ByVal horario As WSHorario, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Serializes both a WSHorario and a WSSala object, followed by a String key named
        ''' ProfessorExternalID.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarHorarioSalaProfessor", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarHorarioSalaProfessor(ByVal horario As WSHorario, ByVal sala As WSSala, ByVal ProfessorExternalID As String) As ResultOfInt64
        
        ''' <summary>
        ''' Sends the user ids as repeated long items inside the utilizadores element. Unlike the
        ''' other horario saves, it returns a ResultOfBoolean, not a ResultOfInt64.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarHorarioMultiUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarHorarioMultiUtilizador(ByVal horario As WSHorario, ByVal utilizadores() As Long, ByVal Novo As Boolean) As ResultOfBoolean
        
        ''' <summary>
        ''' WSTurma plus the Novo flag, returning ResultOfInt64.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarTurma", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarTurma(ByVal turma As WSTurma, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Saves a WSProduto with the Novo flag.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarProduto", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarProduto(ByVal produto As WSProduto, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Same types as SalvarUtilzador2 plus a trailing Novo Boolean, which makes it a separate
        ''' operation under its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilzador", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarUtilzador(ByVal utilizador As WSUtilizador, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Takes a WSUtilizadorFiliacao under the short element name ut, with no Novo flag.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilzadorFiliacao", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarUtilzadorFiliacao(ByVal ut As WSUtilizadorFiliacao) As ResultOfInt64
        
        ''' <summary>
        ''' Identical parameter and return types to SalvarUtilizadorGrupo, so only the Action
        ''' decides which operation runs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarGrupo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarGrupo(ByVal grupo As WSUtilizadorGrupo, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Twin of SalvarGrupo on the wire except for the Action header and wrapper element name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilizadorGrupo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SalvarUtilizadorGrupo(ByVal grupo As WSUtilizadorGrupo, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' A single Date element, sent as xs:dateTime, so its time part and Kind both reach the
        ''' service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SelectCartoesActibuidosAfterDate", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SelectCartoesActibuidosAfterDate(ByVal data As Date) As WSCartao()
        
        ''' <summary>
        ''' Parameterless query returning every WSAno the service sends.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllAno", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllAno() As WSAno()
        
        ''' <summary>
        ''' Returns the same WSProduto array type as the With/Without pair above.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllProduto", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllProduto() As WSProduto()
        
        ''' <summary>
        ''' Looks up one WSUtilizador by a String element named serial.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorBySerial", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetUtilizadorBySerial(ByVal serial As String) As WSUtilizador
        
        ''' <summary>
        ''' Request/response object pattern again, with the image payload shaped by the response
        ''' type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetImagemUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetImagemUtilizador(ByVal request As GetImagemUtilizadorRequest) As GetImagemUtilizadorResponse
        
        ''' <summary>
        ''' Plain list of WSCiclo, separate from the With/Without variants.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllCiclo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllCiclo() As WSCiclo()
        
        ''' <summary>
        ''' Parameterless query returning WSZona items.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllZonas", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllZonas() As WSZona()
        
        ''' <summary>
        ''' Parameterless query returning WSRegimeEnsino items.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllRegimeEnsino", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllRegimeEnsino() As WSRegimeEnsino()
        
        ''' <summary>
        ''' Returns WSDisciplina items under its own Action, separate from the ExternalID variants.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllDisciplina", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllDisciplina() As WSDisciplina()
        
        ''' <summary>
        ''' Shares its return type with GetListaEscaloes and the Escalao pair; only the Action
        ''' decides which runs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllEscalao", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllEscalao() As WSEscalao()
        
        ''' <summary>
        ''' Parameterless query returning WSFamilia items.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllFamilia", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllFamilia() As WSFamilia()
        
        ''' <summary>
        ''' Parameterless query returning WSPosto items.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllPosto", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllPosto() As WSPosto()
        
        ''' <summary>
        ''' Plain WSHorario list, distinct from the filtered horario queries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllHorario", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllHorario() As WSHorario()
        
        ''' <summary>
        ''' Parameterless query returning WSSala items.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllSala", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllSala() As WSSala()
        
        ''' <summary>
        ''' Plain WSTurma list under its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllTurma", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllTurma() As WSTurma()
        
        ''' <summary>
        ''' Returns full WSUtilizador objects, while GetAllUtilizadorInfo below returns the
        ''' WSSimpleUser type instead.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllUtilizador() As WSUtilizador()
        
        ''' <summary>
        ''' Reply element type is WSSimpleUser, not WSUtilizador, so the results cannot go where the
        ''' other user list's results go.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorInfo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllUtilizadorInfo() As WSSimpleUser()
        
        ''' <summary>
        ''' Same reply type as GetAllUtilizadorGrupo; the two differ on the wire only by Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllGrupo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllGrupo() As WSUtilizadorGrupo()
        
        ''' <summary>
        ''' Twin of GetAllGrupo in signature.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorGrupo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllUtilizadorGrupo() As WSUtilizadorGrupo()
        
        ''' <summary>
        ''' Parameterless query returning WSRefeitorio items.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllRefeitorio", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllRefeitorio() As WSRefeitorio()
        
        ''' <summary>
        ''' The id is a Long sent as xs:long in an element named id; it returns one WSAno.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAno", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAno(ByVal id As Long) As WSAno
        
        ''' <summary>
        ''' Single-object lookup by Long id, returning a WSCiclo.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetCiclo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetCiclo(ByVal id As Long) As WSCiclo
        
        ''' <summary>
        ''' Looks up one WSDisciplina by a Long id.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetDisciplina", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetDisciplina(ByVal id As Long) As WSDisciplina
        
        ''' <summary>
        ''' Looks up one WSEscalao by a Long id.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetEscalao", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetEscalao(ByVal id As Long) As WSEscalao
        
        ''' <summary>
        ''' Looks up one WSHorario by a Long id.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetHorario", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetHorario(ByVal id As Long) As WSHorario
        
        ''' <summary>
        ''' Looks up one WSSala by a Long id.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetSala", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetSala(ByVal id As Long) As WSSala
        
        ''' <summary>
        ''' The parameter is all lowercase externalid, and that exact casing becomes the request
        ''' element name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetSalaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetSalaByExternalID(ByVal externalid As String) As WSSala
        
        ''' <summary>
        ''' Looks up one WSUtilizadorGrupo by a Long id.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorGrupo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetUtilizadorGrupo(ByVal id As Long) As WSUtilizadorGrupo
        
        ''' <summary>
        ''' Looks up one WSTurma by a Long id.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTurma", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetTurma(ByVal id As Long) As WSTurma
        
        ''' <summary>
        ''' Looks up one WSProduto by a Long id.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProduto", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProduto(ByVal id As Long) As WSProduto
        
        ''' <summary>
        ''' One of four String lookups returning WSProduto, all with an element named codigo. Only
        ''' the Action picks which the service runs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetByCodigo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetByCodigo(ByVal codigo As String) As WSProduto
        
        ''' <summary>
        ''' Same signature as GetByCodigo under a different Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoByCodigo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProdutoByCodigo(ByVal codigo As String) As WSProduto
        
        ''' <summary>
        ''' Despite the method name, the request element is named codigo because that is the
        ''' parameter name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetByExternalID(ByVal codigo As String) As WSProduto
        
        ''' <summary>
        ''' Also sends its key in an element named codigo, matching the three lookups above.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProdutoByExternalID(ByVal codigo As String) As WSProduto
        
        ''' <summary>
        ''' Looks up one WSUtilizador by a Long id.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetUtilizador(ByVal id As Long) As WSUtilizador
        
        ''' <summary>
        ''' Two Long ids in a row, so swapping UtilizadorID and EscalaoID compiles and is sent under
        ''' the wrong element names.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetEscalao", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SetEscalao(ByVal UtilizadorID As Long, ByVal EscalaoID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Two Long ids of the same type, whose order the compiler cannot check.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UtilizadorAdicionarTurma", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UtilizadorAdicionarTurma(ByVal UtilizadorID As Long, ByVal TurmaID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Same two-Long signature as UtilizadorAdicionarTurma; only the Action distinguishes add
        ''' from remove.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UtilizadorRemoverTurma", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UtilizadorRemoverTurma(ByVal UtilizadorID As Long, ByVal TurmaID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Returns the same WSEscalao array type as GetAllEscalao under a different Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetListaEscaloes", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetListaEscaloes() As WSEscalao()
        
        ''' <summary>
        ''' A parameterless Sub that is still request-reply, so the call returns only after the
        ''' service replies and raises any fault to the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ApagarHorarios", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub ApagarHorarios()
        
        ''' <summary>
        ''' The Date bounds are named datahorai and datahoraf and carry their time part. The
        ''' external class key goes last, after the two dates.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAssiduidadeSalasFiltroTurma", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAssiduidadeSalasFiltroTurma(ByVal externalprofessor As String, ByVal datahorai As Date, ByVal datahoraf As Date, ByVal externalturma As String) As WSAcessoSala()
        
        ''' <summary>
        ''' Same as GetAssiduidadeSalasFiltroTurma without the trailing externalturma element.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAssiduidadeSalas", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAssiduidadeSalas(ByVal externalprofessor As String, ByVal datahorai As Date, ByVal datahoraf As Date) As WSAcessoSala()
        
        ''' <summary>
        ''' Takes a Long ID and reports the outcome in a ResultOfBoolean.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ApagarHorario", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ApagarHorario(ByVal ID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Same ResultOfBoolean reply as ApagarHorario, but keyed by a String element named
        ''' externalid.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ApagarHorarioByUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ApagarHorarioByUtilizador(ByVal externalid As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Mirror of ApagarHorario in signature, with its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/DesapagarHorario", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function DesapagarHorario(ByVal ID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' The bounds travel as elements named inicio and fim, unlike the dataInicio and dataFim
        ''' used elsewhere.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetDocumentosSubsidiadosByDatas", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetDocumentosSubsidiadosByDatas(ByVal inicio As Date, ByVal fim As Date) As WSDocumento()
        
        ''' <summary>
        ''' Date range plus a Long PostoID, written in that order.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetFechoCaixaByDatasPosto", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetFechoCaixaByDatasPosto(ByVal inicio As Date, ByVal fim As Date, ByVal PostoID As Long) As WSFechoCaixa()
        
        ''' <summary>
        ''' tipoConta is written as the ContaTipos member name, so the client enum names must match
        ''' the service. The dates come after it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetMovimentos", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetMovimentos(ByVal UtilizadorID As Long, ByVal tipoConta As ContaTipos, ByVal DataInicio As Date, ByVal DataFim As Date) As WSMovimento()
        
        ''' <summary>
        ''' Long user id followed by a date range, returning WSRefeicao items.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetRefeicoes", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetRefeicoes(ByVal UtilizadorID As Long, ByVal DataInicio As Date, ByVal DataFim As Date) As WSRefeicao()
        
        ''' <summary>
        ''' A single Date element named Data and the same WSRefeicao array reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetRefeicoes2", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetRefeicoes2(ByVal Data As Date) As WSRefeicao()
        
        ''' <summary>
        ''' Same signature as GetRefeicoes2; only the Action differs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetRefeicoesByDias", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetRefeicoesByDias(ByVal Data As Date) As WSRefeicao()
        
        ''' <summary>
        ''' A single Date in, with WSTotaisRefeicao items in the reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisRefeicoesByDia", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetTotaisRefeicoesByDia(ByVal Data As Date) As WSTotaisRefeicao()
        
        ''' <summary>
        ''' The Date comes first, then the two Long ids, which can be swapped without a compile
        ''' error.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetByDatesEscalaoCiclo", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetByDatesEscalaoCiclo(ByVal Data As Date, ByVal idEscalao As Long, ByVal idCiclo As Long) As WSRefeicao()
        
        ''' <summary>
        ''' valor is a Decimal sent as xs:decimal, so an amount like 0.1 travels exactly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetSaldoSubsidio", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SetSaldoSubsidio(ByVal UtilizadorID As Long, ByVal valor As Decimal) As ResultOfBoolean
        
        ''' <summary>
        ''' Takes only the user id and reports the outcome in a ResultOfBoolean.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/RetornarSaldoSubsidio", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function RetornarSaldoSubsidio(ByVal UtilizadorID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Same shape as SetSaldoSubsidio, with a Decimal amount, under its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetSaldoManuais", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SetSaldoManuais(ByVal UtilizadorID As Long, ByVal valor As Decimal) As ResultOfBoolean
        
        ''' <summary>
        ''' Same shape as RetornarSaldoSubsidio, under its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/RetornarSaldoManuais", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function RetornarSaldoManuais(ByVal UtilizadorID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Returns a bare array of Long values read from the reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/QuemEstaNaEscola", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function QuemEstaNaEscola(ByVal TurmaID As Long) As Long()
        
        ''' <summary>
        ''' Returns a plain Decimal for the given PostoID and Date, with no result wrapper.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetVendasNormaisByPostoData", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetVendasNormaisByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal
        
        ''' <summary>
        ''' Same signature as GetVendasNormaisByPostoData; only the Action separates them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetVendasSubsidiadasByPostoData", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetVendasSubsidiadasByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal
        
        ''' <summary>
        ''' Decimal total query sharing its signature with the two above.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetVendasRefeicoesByPostoData", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetVendasRefeicoesByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal
        
        ''' <summary>
        ''' Fourth PostoID/Date query returning a Decimal.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetMultasRefeicoesByPostoData", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetMultasRefeicoesByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal
        
        ''' <summary>
        ''' Keyed by a Long UtilizadorID, while Venda below takes an Integer Processo. Valor is an
        ''' exact Decimal.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Multa", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function Multa(ByVal UtilizadorID As Long, ByVal Valor As Decimal, ByVal descricao As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Processo is Integer. Under Option Strict Off a Long argument converts implicitly, so
        ''' passing 3000000000 throws OverflowException before any request is sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Venda", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function Venda(ByVal Processo As Integer, ByVal Valor As Decimal, ByVal descricao As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Two Long ids in user, group order; the compiler cannot check the order.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AddGroupToUser", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function AddGroupToUser(ByVal UtilizadorID As Long, ByVal GrupoID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Same signature as AddGroupToUser; only the Action decides between adding and removing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/RemoveGroupFromUser", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function RemoveGroupFromUser(ByVal UtilizadorID As Long, ByVal GrupoID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' With half of the Ano pair: empty request, WSAno array reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllAnoWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllAnoWithExternalID() As WSAno()
        
        ''' <summary>
        ''' Without half of the Ano pair, differing only in Action and wrapper name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllAnoWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllAnoWithoutExternalID() As WSAno()
        
        ''' <summary>
        ''' Parameterless query returning WSEstablecimento items.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllEstablecimento", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllEstablecimento() As WSEstablecimento()
        
        ''' <summary>
        ''' With counterpart of GetAllCicloWithoutExternalID at the top of the interface: same empty
        ''' request shape and WSCiclo array reply, separate Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllCicloWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase)),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllCicloWithExternalID() As WSCiclo()
    End Interface
    
End Namespace
