' Holds the SOAP data and message shapes for Horario entries and for image and photo transfers.
' UpdatableEntityOfHorario adds ID and ExternalID on top of its inherited EntityWrapperOfHorario,
' and WSHorario extends that with Disciplina, DiaDaSemanda, HoraInicio, HoraFim, Utilizador, Turma
' and Apagado. Every property setter first stores the value in its backing field and then passes
' the property name to the inherited RaisePropertyChanged. Four request and response pairs carry
' the inputs and results of GetImagemProduto, AlterarFotoUtilizadorByExternalID, AlterarFoto and
' GetImagemUtilizador. Image bytes travel as base64 text, and the two photo-changing operations
' answer with a ResultOfInt64.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports System.ServiceModel

Namespace Sige3ws36
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WSHorario))>  _
    Partial Public Class UpdatableEntityOfHorario
        Inherits EntityWrapperOfHorario
        
        ''' <summary>
        ''' Long is a value type, so ID is 0 until it is set or deserialized, and it is still
        ''' written to the XML when it is 0.
        ''' </summary>
        Private idField As Long
        
        ''' <summary>
        ''' ExternalID stays Nothing until assigned, and XmlSerializer leaves a Nothing string
        ''' element out of the output entirely.
        ''' </summary>
        Private externalIDField As String
        
        ''' <summary>
        ''' The Order values fix the element sequence on the wire, so renumbering or reordering them
        ''' changes the XML that the service receives.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ID() As Long
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                ' The notification fires on every assignment, even when the value is unchanged,
                ' and only after the field is updated, so a listener that reads ID gets the new
                ' value.
                Me.RaisePropertyChanged("ID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property ExternalID() As String
            Get
                Return Me.externalIDField
            End Get
            Set
                Me.externalIDField = value
                ' The name is a plain string literal that nothing checks against the property, so
                ' renaming ExternalID also requires changing this string.
                Me.RaisePropertyChanged("ExternalID")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSHorario
        Inherits UpdatableEntityOfHorario
        
        ''' <summary>
        ''' A Nothing Disciplina is omitted from the serialized element list rather than sent as an
        ''' empty element.
        ''' </summary>
        Private disciplinaField As WSDisciplina
        
        Private diaDaSemandaField As DiasSemana
        
        ''' <summary>
        ''' Date is a value type, so an unset HoraInicio holds Date.MinValue rather than Nothing and
        ''' is still serialized as a full date-time value.
        ''' </summary>
        Private horaInicioField As Date
        
        ''' <summary>
        ''' Nothing links HoraFim to HoraInicio, and the setters accept an end time that is earlier
        ''' than the start time.
        ''' </summary>
        Private horaFimField As Date
        
        Private utilizadorField As WSUtilizador
        
        Private turmaField As WSTurma
        
        ''' <summary>
        ''' Apagado defaults to False, so an entry that is built locally and never marked is sent
        ''' with Apagado set to false.
        ''' </summary>
        Private apagadoField As Boolean
        
        ''' <summary>
        ''' Order restarts at 0 for WSHorario's own elements, because XmlSerializer writes the
        ''' inherited ID and ExternalID before any of these.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Disciplina() As WSDisciplina
            Get
                Return Me.disciplinaField
            End Get
            Set
                Me.disciplinaField = value
                Me.RaisePropertyChanged("Disciplina")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property DiaDaSemanda() As DiasSemana
            Get
                Return Me.diaDaSemandaField
            End Get
            Set
                Me.diaDaSemandaField = value
                Me.RaisePropertyChanged("DiaDaSemanda")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property HoraInicio() As Date
            Get
                Return Me.horaInicioField
            End Get
            Set
                ' This setter follows the same store-then-notify pattern as the others, and the
                ' notification is raised only after horaInicioField already holds the new value.
                Me.horaInicioField = value
                Me.RaisePropertyChanged("HoraInicio")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property HoraFim() As Date
            Get
                Return Me.horaFimField
            End Get
            Set
                Me.horaFimField = value
                Me.RaisePropertyChanged("HoraFim")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property Utilizador() As WSUtilizador
            Get
                Return Me.utilizadorField
            End Get
            Set
                Me.utilizadorField = value
                Me.RaisePropertyChanged("Utilizador")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property Turma() As WSTurma
            Get
                Return Me.turmaField
            End Get
            Set
                Me.turmaField = value
                Me.RaisePropertyChanged("Turma")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property Apagado() As Boolean
            Get
                Return Me.apagadoField
            End Get
            Set
                Me.apagadoField = value
                ' Apagado is the last element on the wire (Order 6), and like every other setter
                ' it notifies under its own literal name.
                Me.RaisePropertyChanged("Apagado")
            End Set
        End Property
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetImagemProduto", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class GetImagemProdutoRequest
        
        ''' <summary>
        ''' With IsWrapped true, produto is written inside a GetImagemProduto wrapper element in the
        ''' tempuri.org namespace, not as a bare body element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public produto As WSProduto
        
        ''' <summary>
        ''' The parameterless constructor lets the message formatter create the object before it
        ''' fills in produto from the incoming body.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The argument is stored as given, so a Nothing produto is not rejected here and goes out
        ''' as an absent element.
        ''' </summary>
        Public Sub New(ByVal produto As WSProduto)
            MyBase.New
            Me.produto = produto
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetImagemProdutoResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class GetImagemProdutoResponse
        
        ''' <summary>
        ''' Because the DataType is base64Binary, the array is written as a single text element, and
        ''' every 3 bytes become 4 characters, so a 300-byte image is sent as 400 characters.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public GetImagemProdutoResult() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Only the array reference is assigned, so later changes to the caller's array also show
        ''' through this response object.
        ''' </summary>
        Public Sub New(ByVal GetImagemProdutoResult() As Byte)
            MyBase.New
            Me.GetImagemProdutoResult = GetImagemProdutoResult
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="AlterarFotoUtilizadorByExternalID", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class AlterarFotoUtilizadorByExternalIDRequest
        
        ''' <summary>
        ''' This request names the user by a string external identifier, whereas AlterarFotoRequest
        ''' uses the numeric UtilizadorID.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public UtilizadorExternalID As String
        
        ''' <summary>
        ''' Order 1 places foto after UtilizadorExternalID inside the wrapper, and swapping the two
        ''' orders would change the message layout.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public foto() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Neither argument is checked, so a Nothing identifier or an empty photo array passes
        ''' straight into the message.
        ''' </summary>
        Public Sub New(ByVal UtilizadorExternalID As String, ByVal foto() As Byte)
            MyBase.New
            Me.UtilizadorExternalID = UtilizadorExternalID
            Me.foto = foto
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="AlterarFotoUtilizadorByExternalIDResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class AlterarFotoUtilizadorByExternalIDResponse
        
        ''' <summary>
        ''' The result has the same ResultOfInt64 type as AlterarFotoResult, so both photo
        ''' operations answer in one shape.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AlterarFotoUtilizadorByExternalIDResult As ResultOfInt64
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal AlterarFotoUtilizadorByExternalIDResult As ResultOfInt64)
            MyBase.New
            Me.AlterarFotoUtilizadorByExternalIDResult = AlterarFotoUtilizadorByExternalIDResult
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="AlterarFoto", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class AlterarFotoRequest
        
        ''' <summary>
        ''' Long makes UtilizadorID 0 when it is not set, and 0 is still sent because value types
        ''' are never omitted.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public UtilizadorID As Long
        
        ''' <summary>
        ''' The photo is sent as base64 text after UtilizadorID, so a 6-byte array goes out as 8
        ''' characters.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public foto() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameter names match the fields, so Me is needed to tell each field apart from the
        ''' argument it copies.
        ''' </summary>
        Public Sub New(ByVal UtilizadorID As Long, ByVal foto() As Byte)
            MyBase.New
            Me.UtilizadorID = UtilizadorID
            Me.foto = foto
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="AlterarFotoResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class AlterarFotoResponse
        
        ''' <summary>
        ''' The wrapper element name AlterarFotoResponse and the member order must match the
        ''' service's reply, or the result stays Nothing after parsing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AlterarFotoResult As ResultOfInt64
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal AlterarFotoResult As ResultOfInt64)
            MyBase.New
            Me.AlterarFotoResult = AlterarFotoResult
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetImagemUtilizador", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class GetImagemUtilizadorRequest
        
        ''' <summary>
        ''' Serial is the only input of GetImagemUtilizador, and unlike the photo-changing requests,
        ''' no user identifier field is sent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Serial As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Serial As String)
            MyBase.New
            Me.Serial = Serial
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetImagemUtilizadorResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class GetImagemUtilizadorResponse
        
        ''' <summary>
        ''' If the reply has no result element, this field stays Nothing, so reading its Length
        ''' would throw.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public GetImagemUtilizadorResult() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This constructor assigns the received array reference directly, without copying the
        ''' bytes.
        ''' </summary>
        Public Sub New(ByVal GetImagemUtilizadorResult() As Byte)
            MyBase.New
            Me.GetImagemUtilizadorResult = GetImagemUtilizadorResult
        End Sub
    End Class
End Namespace
