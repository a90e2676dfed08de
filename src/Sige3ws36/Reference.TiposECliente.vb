Option Strict Off
Option Explicit On

Imports System

Namespace Sige3ws36
    
    ''' <summary>
    ''' The rest of the generated proxy of the SIGE3 web service, beside Reference.vb, Reference.HorarioEImagens.vb and
    ''' SIGE3WebServiceSoap.vb: the base class of the data types, the data types, results and enums
    ''' that the contract and the Sige3 services use, and the client. Each data type carries only the
    ''' members that the code reads or writes; XmlSerializer ignores any other element the server sends.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSBase
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Applies to the event's hidden backing delegate field, so binary serialization of a data
        ''' object (the class is Serializable) leaves out any handlers attached to it. Without it,
        ''' serializing an object that has a subscriber would pull the subscriber into the
        ''' serialized graph, and that fails if the subscriber's type is not serializable.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each property setter of the WSBase types below calls this after storing the new value,
        ''' passing the property's own name as a literal. It is Protected, so only the data types
        ''' themselves announce changes.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' PropertyChangedEvent is the backing field Visual Basic creates for the
            ' PropertyChanged event. Copying it to a local means a handler removed by another
            ' thread between the test and the call cannot leave the call with a null delegate.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' Not binds more loosely than Is, so this reads as "the local is not Nothing". With no
            ' subscribers the raise is skipped, and setters still work on objects nobody listens
            ' to.
            If (Not (propertyChanged) Is Nothing) Then
                ' The sender is the object whose property changed, and the name is the property
                ' name rather than the field name, which is what data binding matches on. The
                ' setters never compare the old and new values, so assigning the same value again
                ' still raises the event.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WSHorario)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(UpdatableEntityOfHorario)),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class EntityWrapperOfHorario
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSAno
        Inherits WSBase
        
        ''' <summary>
        ''' The backing fields start at their type defaults. ID is 0 and the strings are Nothing
        ''' until a setter runs, which is also what a reply without that element leaves behind.
        ''' </summary>
        Private idField As Long
        
        Private externalIDField As String
        
        Private nomeField As String
        
        ''' <summary>
        ''' Order fixes each element's position in the XML: ID, then ExternalID, then Nome. Once one
        ''' member of a type uses Order, XmlSerializer requires it on every serialized member of
        ''' that type, so a property added later needs its own Order, here the next one, 3.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ID() As Long
            Get
                ' Reading a property never raises the change event; only the setter does.
                Return Me.idField
            End Get
            Set
                ' The field is set before the event is raised, so a handler that reads ID back
                ' from the sender already sees the new value.
                Me.idField = value
                ' XmlSerializer fills a reply object through these same setters, so the event also
                ' fires during deserialization. The object is brand new at that point and has no
                ' handlers yet.
                Me.RaisePropertyChanged("ID")
            End Set
        End Property
        
        ''' <summary>
        ''' The attribute gives no ElementName, so the element is named after the property,
        ''' ExternalID. Renaming the property renames the element in the XML, and the contract would
        ''' then no longer match it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property ExternalID() As String
            Get
                Return Me.externalIDField
            End Get
            Set
                ' XmlSerializer writes a Nothing string as no element at all, and reading a reply
                ' that lacks the element leaves Nothing here. An ExternalID that is absent and one
                ' that was never set therefore look the same.
                Me.externalIDField = value
                Me.RaisePropertyChanged("ExternalID")
            End Set
        End Property
        
        ''' <summary>
        ''' Nome takes the last position in the sequence, 2.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSTurma
        Inherits WSBase
        
        ''' <summary>
        ''' WSTurma keeps the same ID, ExternalID and Nome sequence as WSAno in positions 0 to 2. It
        ''' adds the establishment id and three nested objects after them.
        ''' </summary>
        Private idField As Long
        
        Private externalIDField As String
        
        Private nomeField As String
        
        Private establecimentoIDField As Long
        
        ''' <summary>
        ''' The three nested fields (ano, ciclo, regime) are references that stay Nothing until set.
        ''' When serialized, each becomes a child element holding its own members, and a Nothing
        ''' reference is written as no element.
        ''' </summary>
        Private anoField As WSAno
        
        Private cicloField As WSCiclo
        
        Private regimeField As WSRegimeEnsino
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ID() As Long
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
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
                Me.RaisePropertyChanged("ExternalID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
        
        ''' <summary>
        ''' The property keeps the spelling EstablecimentoID because the element name is taken from
        ''' it. A property spelled differently would send an element under a name the contract does
        ''' not use, and its value would not reach the server's field.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property EstablecimentoID() As Long
            Get
                Return Me.establecimentoIDField
            End Get
            Set
                Me.establecimentoIDField = value
                Me.RaisePropertyChanged("EstablecimentoID")
            End Set
        End Property
        
        ''' <summary>
        ''' Replacing the WSAno raises Ano on the turma. Changing a property inside the nested WSAno
        ''' raises only that WSAno's own event, not the turma's.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property Ano() As WSAno
            Get
                Return Me.anoField
            End Get
            Set
                Me.anoField = value
                Me.RaisePropertyChanged("Ano")
            End Set
        End Property
        
        ''' <summary>
        ''' Ciclo sits at position 5, between Ano and Regime.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property Ciclo() As WSCiclo
            Get
                Return Me.cicloField
            End Get
            Set
                Me.cicloField = value
                Me.RaisePropertyChanged("Ciclo")
            End Set
        End Property
        
        ''' <summary>
        ''' Regime is the last element of a turma, at position 6.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property Regime() As WSRegimeEnsino
            Get
                Return Me.regimeField
            End Get
            Set
                Me.regimeField = value
                Me.RaisePropertyChanged("Regime")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSRegimeEnsino
        Inherits WSBase
        
        ''' <summary>
        ''' WSRegimeEnsino has only ID and Nome, in positions 0 and 1. GetAllRegimeEnsino returns an
        ''' array of these, and WSTurma.Regime holds one.
        ''' </summary>
        Private idField As Long
        
        Private nomeField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ID() As Long
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                Me.RaisePropertyChanged("ID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSEscalao
        Inherits WSBase
        
        ''' <summary>
        ''' WSEscalao has the same two-member shape as WSRegimeEnsino. WSUtilizador.Escalao holds
        ''' one, and GetAllEscalao, GetEscalao, SalvarEscalao and SalvarEscalaoExternalID carry it.
        ''' </summary>
        Private idField As Long
        
        Private nomeField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ID() As Long
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                Me.RaisePropertyChanged("ID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSUtilizador
        Inherits WSBase
        
        ''' <summary>
        ''' The twenty fields below map one to one onto the properties numbered Order 0 to 19. Value
        ''' types start at their defaults, so a fresh WSUtilizador has Processo 0, every flag False
        ''' and DataNascimento at Date.MinValue.
        ''' </summary>
        Private idField As Long
        
        Private externalIDField As String
        
        Private nomeField As String
        
        Private processoField As Integer
        
        ''' <summary>
        ''' DataNascimento is a Date, a value type, so it can never be Nothing. A reply without the
        ''' element leaves Date.MinValue here, and serializing always writes the date, even
        ''' Date.MinValue, instead of leaving the element out.
        ''' </summary>
        Private dataNascimentoField As Date
        
        Private nContribuinteField As String
        
        ''' <summary>
        ''' Sexo is a Boolean here and is written as true or false. SalvarAluno sends Sexo as a
        ''' String, so a caller that fills both needs its own mapping between the two forms.
        ''' </summary>
        Private sexoField As Boolean
        
        Private moradaField As String
        
        Private saidaLivreField As Boolean
        
        Private saidaUltimoTempoField As Boolean
        
        ''' <summary>
        ''' AutorizaSaidaAlmoco and the seven per-day flags that follow are independent Booleans,
        ''' and each is serialized as its own element. Nothing here keeps the general flag
        ''' consistent with the day flags.
        ''' </summary>
        Private autorizaSaidaAlmocoField As Boolean
        
        Private autorizaSaidaAlmocoSegField As Boolean
        
        Private autorizaSaidaAlmocoTerField As Boolean
        
        Private autorizaSaidaAlmocoQuaField As Boolean
        
        Private autorizaSaidaAlmocoQuiField As Boolean
        
        Private autorizaSaidaAlmocoSexField As Boolean
        
        Private autorizaSaidaAlmocoSabField As Boolean
        
        Private autorizaSaidaAlmocoDomField As Boolean
        
        ''' <summary>
        ''' EstablecimentoID is a Long, the same type as WSTurma.EstablecimentoID and
        ''' WSEstablecimento.ID.
        ''' </summary>
        Private establecimentoIDField As Long
        
        ''' <summary>
        ''' Escalao nests a whole WSEscalao, written as a child element with its ID and Nome.
        ''' </summary>
        Private escalaoField As WSEscalao
        
        ''' <summary>
        ''' Order runs from 0 here to 19 at Escalao. Putting a new element between two of them means
        ''' renumbering the ones after it, because the sequence has to match the one the contract
        ''' defines.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ID() As Long
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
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
                Me.RaisePropertyChanged("ExternalID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
        
        ''' <summary>
        ''' Processo is an Integer. GetUtilizadorByProcesso and Venda also take an Integer, while
        ''' ActualizarChaveUtilizador takes a Long, to which an Integer widens without a cast.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property Processo() As Integer
            Get
                Return Me.processoField
            End Get
            Set
                Me.processoField = value
                Me.RaisePropertyChanged("Processo")
            End Set
        End Property
        
        ''' <summary>
        ''' The Date is written as an xs:dateTime. A value whose Kind is Unspecified is written
        ''' without an offset.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property DataNascimento() As Date
            Get
                Return Me.dataNascimentoField
            End Get
            Set
                Me.dataNascimentoField = value
                Me.RaisePropertyChanged("DataNascimento")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property NContribuinte() As String
            Get
                Return Me.nContribuinteField
            End Get
            Set
                Me.nContribuinteField = value
                Me.RaisePropertyChanged("NContribuinte")
            End Set
        End Property
        
        ''' <summary>
        ''' On the wire this is an xs:boolean, true or false. The Boolean default False is also what
        ''' a reply without the element leaves, so absent and false cannot be told apart.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property Sexo() As Boolean
            Get
                Return Me.sexoField
            End Get
            Set
                Me.sexoField = value
                Me.RaisePropertyChanged("Sexo")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=7)>  _
        Public Property Morada() As String
            Get
                Return Me.moradaField
            End Get
            Set
                Me.moradaField = value
                Me.RaisePropertyChanged("Morada")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)>  _
        Public Property SaidaLivre() As Boolean
            Get
                Return Me.saidaLivreField
            End Get
            Set
                Me.saidaLivreField = value
                Me.RaisePropertyChanged("SaidaLivre")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=9)>  _
        Public Property SaidaUltimoTempo() As Boolean
            Get
                Return Me.saidaUltimoTempoField
            End Get
            Set
                Me.saidaUltimoTempoField = value
                Me.RaisePropertyChanged("SaidaUltimoTempo")
            End Set
        End Property
        
        ''' <summary>
        ''' AutorizaSaidaAlmoco is at position 10. The day flags follow in the order Seg, Ter, Qua,
        ''' Qui, Sex, Sab, Dom at 11 to 17, whereas DiasSemana begins its numbering at Domingo.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=10)>  _
        Public Property AutorizaSaidaAlmoco() As Boolean
            Get
                Return Me.autorizaSaidaAlmocoField
            End Get
            Set
                Me.autorizaSaidaAlmocoField = value
                Me.RaisePropertyChanged("AutorizaSaidaAlmoco")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=11)>  _
        Public Property AutorizaSaidaAlmocoSeg() As Boolean
            Get
                Return Me.autorizaSaidaAlmocoSegField
            End Get
            Set
                Me.autorizaSaidaAlmocoSegField = value
                Me.RaisePropertyChanged("AutorizaSaidaAlmocoSeg")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=12)>  _
        Public Property AutorizaSaidaAlmocoTer() As Boolean
            Get
                Return Me.autorizaSaidaAlmocoTerField
            End Get
            Set
                Me.autorizaSaidaAlmocoTerField = value
                Me.RaisePropertyChanged("AutorizaSaidaAlmocoTer")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=13)>  _
        Public Property AutorizaSaidaAlmocoQua() As Boolean
            Get
                Return Me.autorizaSaidaAlmocoQuaField
            End Get
            Set
                Me.autorizaSaidaAlmocoQuaField = value
                Me.RaisePropertyChanged("AutorizaSaidaAlmocoQua")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=14)>  _
        Public Property AutorizaSaidaAlmocoQui() As Boolean
            Get
                Return Me.autorizaSaidaAlmocoQuiField
            End Get
            Set
                Me.autorizaSaidaAlmocoQuiField = value
                Me.RaisePropertyChanged("AutorizaSaidaAlmocoQui")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=15)>  _
        Public Property AutorizaSaidaAlmocoSex() As Boolean
            Get
                Return Me.autorizaSaidaAlmocoSexField
            End Get
            Set
                Me.autorizaSaidaAlmocoSexField = value
                Me.RaisePropertyChanged("AutorizaSaidaAlmocoSex")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=16)>  _
        Public Property AutorizaSaidaAlmocoSab() As Boolean
            Get
                Return Me.autorizaSaidaAlmocoSabField
            End Get
            Set
                Me.autorizaSaidaAlmocoSabField = value
                Me.RaisePropertyChanged("AutorizaSaidaAlmocoSab")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=17)>  _
        Public Property AutorizaSaidaAlmocoDom() As Boolean
            Get
                Return Me.autorizaSaidaAlmocoDomField
            End Get
            Set
                Me.autorizaSaidaAlmocoDomField = value
                Me.RaisePropertyChanged("AutorizaSaidaAlmocoDom")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=18)>  _
        Public Property EstablecimentoID() As Long
            Get
                Return Me.establecimentoIDField
            End Get
            Set
                Me.establecimentoIDField = value
                Me.RaisePropertyChanged("EstablecimentoID")
            End Set
        End Property
        
        ''' <summary>
        ''' Escalao is the last element, at 19. To move a user to another escalão through this
        ''' object, the caller replaces the whole WSEscalao. SetEscalao and SetEscalaoByExternalID
        ''' on the client take ids instead.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=19)>  _
        Public Property Escalao() As WSEscalao
            Get
                Return Me.escalaoField
            End Get
            Set
                Me.escalaoField = value
                Me.RaisePropertyChanged("Escalao")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSUtilizadorGrupo
        Inherits WSBase
        
        ''' <summary>
        ''' WSUtilizadorGrupo carries just a numeric ID and a Tipo.
        ''' </summary>
        Private idField As Long
        
        ''' <summary>
        ''' tipoField starts at the enum's zero member, aluno, until a setter or the reply changes
        ''' it.
        ''' </summary>
        Private tipoField As UtilizadorGrupoTipos
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ID() As Long
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                Me.RaisePropertyChanged("ID")
            End Set
        End Property
        
        ''' <summary>
        ''' Tipo is written and read by enum member name. If a reply carries Tipo text that names no
        ''' member of UtilizadorGrupoTipos, XmlSerializer throws, and the whole call that returned
        ''' it fails, not just this field.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Tipo() As UtilizadorGrupoTipos
            Get
                Return Me.tipoField
            End Get
            Set
                Me.tipoField = value
                Me.RaisePropertyChanged("Tipo")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSEstablecimento
        Inherits WSBase
        
        ''' <summary>
        ''' WSEstablecimento pairs the numeric ID with IDMISI, which is kept as a String.
        ''' </summary>
        Private idField As Long
        
        Private iDMISIField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ID() As Long
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                Me.RaisePropertyChanged("ID")
            End Set
        End Property
        
        ''' <summary>
        ''' IDMISI is text here, while SalvarAluno takes IDMISIEscola as an Integer. A value read
        ''' from GetAllEstablecimento must be converted before it is passed there, and text with
        ''' characters other than digits will not convert.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property IDMISI() As String
            Get
                Return Me.iDMISIField
            End Get
            Set
                Me.iDMISIField = value
                Me.RaisePropertyChanged("IDMISI")
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSAcessoSala
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSArmazem
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSCancelarRefeicao
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSCartao
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSDisciplina
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSDocumento
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSEmenta
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSFamilia
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSFechoCaixa
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSMarcarRefeicao
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSMovimento
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSNotasDisciplinas
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSPeriodo
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSPosto
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSProduto
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSProdutoGrupo
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSProdutoIO
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSRefeicao
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSRefeitorio
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSSala
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSSectorIRS
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSSimpleUser
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSTotaisExternalID
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSTotaisRefeicao
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSUtilizadorFiliacao
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSUtilizadorZona
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WSZona
        Inherits WSBase
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class Result
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class ResultOfBoolean
        
        ''' <summary>
        ''' ResultOfBoolean does not inherit WSBase, so its setter raises no change event; it only
        ''' holds a reply value.
        ''' </summary>
        Private valueField As Boolean
        
        ''' <summary>
        ''' Value is the single element read from the reply. The Boolean default False is also what
        ''' a reply without the element leaves, so the two cases look the same.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Value() As Boolean
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class ResultOfInt64
        
        ''' <summary>
        ''' ResultOfInt64 has the same shape, holding a Long. SalvarTurmaExternalID,
        ''' SalvarUtilzador2 and the other Salvar operations that return it hand back this wrapper,
        ''' not a bare Long.
        ''' </summary>
        Private valueField As Long
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Value() As Long
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' XmlSerializer writes enum values by member name, not by number. Renaming a member therefore
    ''' changes the text that is sent and the text that can be read back.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum UtilizadorGrupoTipos
        
        ''' <summary>
        ''' aluno is member 0, the value any unset UtilizadorGrupoTipos field holds.
        ''' </summary>
        aluno
    End Enum
    
    ''' <summary>
    ''' The contract names these three enums but nothing calls the operations that use them, so the
    ''' server's member names are not known; the members below only let them compile.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum DiasSemana
        
        ''' <summary>
        ''' The members are numbered 0 for Domingo up to 6 for Sabado in declaration order. Only the
        ''' names travel in the XML; the numbers matter only inside this program.
        ''' </summary>
        Domingo
        
        Segunda
        
        Terca
        
        Quarta
        
        Quinta
        
        Sexta
        
        Sabado
    End Enum
    
    ''' <summary>
    ''' GetMovimentos sends a ContaTipos by name. A value that names no member, such as CType(1,
    ''' ContaTipos), makes XmlSerializer throw while it builds the request, before anything is sent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum ContaTipos
        
        ''' <summary>
        ''' Desconhecido is member 0 and the only one, so every ContaTipos variable holds it unless
        ''' a number is cast in.
        ''' </summary>
        Desconhecido
    End Enum
    
    ''' <summary>
    ''' MovimentarStock and MovimentarStockByID send their tipo argument as a ProdutoIOTipo. With
    ''' Desconhecido as the only member, that is the one value that serializes; any other number
    ''' cast in throws when the request is built.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum ProdutoIOTipo
        
        Desconhecido
    End Enum
    
    ''' <summary>
    ''' The client of the contract. New() takes the endpoint for contract "Sige3ws36.SIGE3WebServiceSoap"
    ''' from the caller's configuration (there must be exactly one); the callers then set
    ''' Endpoint.Address to the url they are given.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class SIGE3WebServiceSoapClient
        Inherits System.ServiceModel.ClientBase(Of SIGE3WebServiceSoap)
        Implements SIGE3WebServiceSoap
        
        ''' <summary>
        ''' Nothing is sent here. ClientBase opens the channel on the first operation called, and
        ''' later calls on this instance reuse it.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This constructor reads no configuration; the caller supplies both the binding and the
        ''' address. The binding must match the server's, including SOAP version and message
        ''' encoding, or the first call fails.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Every operation below passes its arguments unchanged to MyBase.Channel and returns
        ''' whatever comes back. Server faults surface as FaultException, and transport errors as
        ''' CommunicationException or TimeoutException. After such an error the channel is Faulted
        ''' and this client can make no further calls, so it must be aborted and a new one created.
        ''' </summary>
        Public Function GetAllCicloWithoutExternalID() As WSCiclo() Implements SIGE3WebServiceSoap.GetAllCicloWithoutExternalID
            Return MyBase.Channel.GetAllCicloWithoutExternalID()
        End Function
        
        ''' <summary>
        ''' The eighteen arguments are sent under the contract's parameter names in this order, so
        ''' the order here must stay as it is. Unlike WSUtilizador, this operation takes a single
        ''' SaidaAlmoco flag, a String Sexo and an Integer IDMISIEscola.
        ''' </summary>
        Public Function SalvarAluno(ByVal ExternalID As String, ByVal Nome As String, ByVal Processo As Integer, ByVal dataNascimento As Date, ByVal NIF As String, ByVal Sexo As String, ByVal Morada As String, ByVal CodigoPostal As Integer, ByVal CodigoPostalExtensao As Integer, ByVal localidade As String, ByVal SaidaLivre As Boolean, ByVal SaidaUltimoTempo As Boolean, ByVal SaidaAlmoco As Boolean, ByVal IDEscalao As Long, ByVal Ano As Integer, ByVal TipoEnsino As Integer, ByVal NomeTurma As String, ByVal IDMISIEscola As Integer) As Result Implements SIGE3WebServiceSoap.SalvarAluno
            Return MyBase.Channel.SalvarAluno(ExternalID, Nome, Processo, dataNascimento, NIF, Sexo, Morada, CodigoPostal, CodigoPostalExtensao, localidade, SaidaLivre, SaidaUltimoTempo, SaidaAlmoco, IDEscalao, Ano, TipoEnsino, NomeTurma, IDMISIEscola)
        End Function
        
        ''' <summary>
        ''' The With and Without ExternalID pairs return arrays of the same type. An empty array
        ''' element in the reply gives an empty array, but a reply with no array element gives
        ''' Nothing, so callers need to handle both.
        ''' </summary>
        Public Function GetAllDisciplinaWithExternalID() As WSDisciplina() Implements SIGE3WebServiceSoap.GetAllDisciplinaWithExternalID
            Return MyBase.Channel.GetAllDisciplinaWithExternalID()
        End Function
        
        Public Function GetAllDisciplinaWithoutExternalID() As WSDisciplina() Implements SIGE3WebServiceSoap.GetAllDisciplinaWithoutExternalID
            Return MyBase.Channel.GetAllDisciplinaWithoutExternalID()
        End Function
        
        ''' <summary>
        ''' This returns a bare Boolean rather than a ResultOfBoolean, so there is no Value property
        ''' to read.
        ''' </summary>
        Public Function PassarTodasParaSemTurma() As Boolean Implements SIGE3WebServiceSoap.PassarTodasParaSemTurma
            Return MyBase.Channel.PassarTodasParaSemTurma()
        End Function
        
        ''' <summary>
        ''' SalvarUtilzador2 and SalvarUtilzadorByExternID each take the whole WSUtilizador, so all
        ''' twenty elements are sent. Both reply with a ResultOfInt64.
        ''' </summary>
        Public Function SalvarUtilzador2(ByVal utilizador As WSUtilizador) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarUtilzador2
            Return MyBase.Channel.SalvarUtilzador2(utilizador)
        End Function
        
        Public Function SalvarUtilzadorByExternID(ByVal utilizador As WSUtilizador) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarUtilzadorByExternID
            Return MyBase.Channel.SalvarUtilzadorByExternID(utilizador)
        End Function
        
        ''' <summary>
        ''' As with the other With and Without ExternalID pairs, these two differ only in the
        ''' operation called; both return WSEscalao arrays.
        ''' </summary>
        Public Function GetAllEscalaoWithExternalID() As WSEscalao() Implements SIGE3WebServiceSoap.GetAllEscalaoWithExternalID
            Return MyBase.Channel.GetAllEscalaoWithExternalID()
        End Function
        
        Public Function GetAllEscalaoWithoutExternalID() As WSEscalao() Implements SIGE3WebServiceSoap.GetAllEscalaoWithoutExternalID
            Return MyBase.Channel.GetAllEscalaoWithoutExternalID()
        End Function
        
        Public Function GetAllTurmaWithExternalID() As WSTurma() Implements SIGE3WebServiceSoap.GetAllTurmaWithExternalID
            Return MyBase.Channel.GetAllTurmaWithExternalID()
        End Function
        
        Public Function GetAllTurmaWithoutExternalID() As WSTurma() Implements SIGE3WebServiceSoap.GetAllTurmaWithoutExternalID
            Return MyBase.Channel.GetAllTurmaWithoutExternalID()
        End Function
        
        Public Function GetAllUtilizadorWithExternalID() As WSUtilizador() Implements SIGE3WebServiceSoap.GetAllUtilizadorWithExternalID
            Return MyBase.Channel.GetAllUtilizadorWithExternalID()
        End Function
        
        Public Function GetAllUtilizadorWithoutExternalID() As WSUtilizador() Implements SIGE3WebServiceSoap.GetAllUtilizadorWithoutExternalID
            Return MyBase.Channel.GetAllUtilizadorWithoutExternalID()
        End Function
        
        Public Function GetAllUtilizadorGrupoWithExternalID() As WSUtilizadorGrupo() Implements SIGE3WebServiceSoap.GetAllUtilizadorGrupoWithExternalID
            Return MyBase.Channel.GetAllUtilizadorGrupoWithExternalID()
        End Function
        
        Public Function GetAllUtilizadorGrupoWithoutExternalID() As WSUtilizadorGrupo() Implements SIGE3WebServiceSoap.GetAllUtilizadorGrupoWithoutExternalID
            Return MyBase.Channel.GetAllUtilizadorGrupoWithoutExternalID()
        End Function
        
        ''' <summary>
        ''' WSHorario arrays come back from these two in the same way as the other GetAll pairs, and
        ''' they may be Nothing as well as empty.
        ''' </summary>
        Public Function GetAllHorarioWithExternalID() As WSHorario() Implements SIGE3WebServiceSoap.GetAllHorarioWithExternalID
            Return MyBase.Channel.GetAllHorarioWithExternalID()
        End Function
        
        Public Function GetAllHorarioWithoutExternalID() As WSHorario() Implements SIGE3WebServiceSoap.GetAllHorarioWithoutExternalID
            Return MyBase.Channel.GetAllHorarioWithoutExternalID()
        End Function
        
        ''' <summary>
        ''' GetHorarioByUtilizadorID takes the numeric Long id and GetHorarioByExternalID the string
        ''' key. Both return arrays rather than a single object.
        ''' </summary>
        Public Function GetHorarioByUtilizadorID(ByVal utilizadorID As Long) As WSHorario() Implements SIGE3WebServiceSoap.GetHorarioByUtilizadorID
            Return MyBase.Channel.GetHorarioByUtilizadorID(utilizadorID)
        End Function
        
        Public Function GetHorarioByExternalID(ByVal externalID As String) As WSHorario() Implements SIGE3WebServiceSoap.GetHorarioByExternalID
            Return MyBase.Channel.GetHorarioByExternalID(externalID)
        End Function
        
        ''' <summary>
        ''' GetDatabaseVersion and GetCodeVersion both return a plain String, with no Result
        ''' wrapper.
        ''' </summary>
        Public Function GetDatabaseVersion() As String Implements SIGE3WebServiceSoap.GetDatabaseVersion
            Return MyBase.Channel.GetDatabaseVersion()
        End Function
        
        Public Function GetCodeVersion() As String Implements SIGE3WebServiceSoap.GetCodeVersion
            Return MyBase.Channel.GetCodeVersion()
        End Function
        
        ''' <summary>
        ''' The two Date arguments are written as xs:dateTime. A Date whose Kind is Unspecified goes
        ''' without an offset, so the server reads it in its own time zone.
        ''' </summary>
        Public Function GetAllDocumentosNotExported(ByVal dataInicio As Date, ByVal dataFim As Date, ByVal UtilizadorID As Long, ByVal TerceiroID As Long) As WSDocumento() Implements SIGE3WebServiceSoap.GetAllDocumentosNotExported
            Return MyBase.Channel.GetAllDocumentosNotExported(dataInicio, dataFim, UtilizadorID, TerceiroID)
        End Function
        
        ''' <summary>
        ''' The ids are sent as one array of Long. The operation returns no value, so there is
        ''' nothing to check on a normal return.
        ''' </summary>
        Public Sub MarkDocumentosAsExported(ByVal ExportedIDs() As Long) Implements SIGE3WebServiceSoap.MarkDocumentosAsExported
            MyBase.Channel.MarkDocumentosAsExported(ExportedIDs)
        End Sub
        
        ''' <summary>
        ''' This operation takes and returns wrapper objects instead of plain parameters. The caller
        ''' builds a GetImagemProdutoRequest and reads the answer from the members of the
        ''' GetImagemProdutoResponse.
        ''' </summary>
        Public Function GetImagemProduto(ByVal request As GetImagemProdutoRequest) As GetImagemProdutoResponse Implements SIGE3WebServiceSoap.GetImagemProduto
            Return MyBase.Channel.GetImagemProduto(request)
        End Function
        
        ''' <summary>
        ''' The four GetProdutoIOBy operations differ only in the object that selects the rows,
        ''' which is serialized whole as a child element. Each is followed by the same start and end
        ''' dates.
        ''' </summary>
        Public Function GetProdutoIOByGrupoDatas(ByVal grupo As WSProdutoGrupo, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO() Implements SIGE3WebServiceSoap.GetProdutoIOByGrupoDatas
            Return MyBase.Channel.GetProdutoIOByGrupoDatas(grupo, dataInicio, dataFim)
        End Function
        
        Public Function GetProdutoIOByProdutoDatas(ByVal produto As WSProduto, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO() Implements SIGE3WebServiceSoap.GetProdutoIOByProdutoDatas
            Return MyBase.Channel.GetProdutoIOByProdutoDatas(produto, dataInicio, dataFim)
        End Function
        
        Public Function GetProdutoIOBySectorDatas(ByVal sector As WSSectorIRS, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO() Implements SIGE3WebServiceSoap.GetProdutoIOBySectorDatas
            Return MyBase.Channel.GetProdutoIOBySectorDatas(sector, dataInicio, dataFim)
        End Function
        
        Public Function GetProdutoIOByFamiliaDatas(ByVal familia As WSFamilia, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO() Implements SIGE3WebServiceSoap.GetProdutoIOByFamiliaDatas
            Return MyBase.Channel.GetProdutoIOByFamiliaDatas(familia, dataInicio, dataFim)
        End Function
        
        ''' <summary>
        ''' GetStockAData returns a bare Double. SetStockProduto and SetStockProdutoByData reply
        ''' with a ResultOfBoolean instead.
        ''' </summary>
        Public Function GetStockAData(ByVal produto As WSProduto, ByVal data As Date) As Double Implements SIGE3WebServiceSoap.GetStockAData
            Return MyBase.Channel.GetStockAData(produto, data)
        End Function
        
        Public Function SetStockProduto(ByVal produtoID As Long, ByVal armazemID As Long, ByVal descricao As String, ByVal valor As Double) As ResultOfBoolean Implements SIGE3WebServiceSoap.SetStockProduto
            Return MyBase.Channel.SetStockProduto(produtoID, armazemID, descricao, valor)
        End Function
        
        ''' <summary>
        ''' SetStockProdutoByData sends the same four values as SetStockProduto, plus a Date as its
        ''' last argument.
        ''' </summary>
        Public Function SetStockProdutoByData(ByVal produtoID As Long, ByVal armazemID As Long, ByVal descricao As String, ByVal valor As Double, ByVal data As Date) As ResultOfBoolean Implements SIGE3WebServiceSoap.SetStockProdutoByData
            Return MyBase.Channel.SetStockProdutoByData(produtoID, armazemID, descricao, valor, data)
        End Function
        
        ''' <summary>
        ''' The six GetTotais operations take no arguments, and each returns an array of
        ''' WSTotaisExternalID.
        ''' </summary>
        Public Function GetTotaisAno() As WSTotaisExternalID() Implements SIGE3WebServiceSoap.GetTotaisAno
            Return MyBase.Channel.GetTotaisAno()
        End Function
        
        Public Function GetTotaisCiclo() As WSTotaisExternalID() Implements SIGE3WebServiceSoap.GetTotaisCiclo
            Return MyBase.Channel.GetTotaisCiclo()
        End Function
        
        Public Function GetTotaisGrupo() As WSTotaisExternalID() Implements SIGE3WebServiceSoap.GetTotaisGrupo
            Return MyBase.Channel.GetTotaisGrupo()
        End Function
        
        Public Function GetTotaisHorario() As WSTotaisExternalID() Implements SIGE3WebServiceSoap.GetTotaisHorario
            Return MyBase.Channel.GetTotaisHorario()
        End Function
        
        Public Function GetTotaisTurma() As WSTotaisExternalID() Implements SIGE3WebServiceSoap.GetTotaisTurma
            Return MyBase.Channel.GetTotaisTurma()
        End Function
        
        Public Function GetTotaisUtilizador() As WSTotaisExternalID() Implements SIGE3WebServiceSoap.GetTotaisUtilizador
            Return MyBase.Channel.GetTotaisUtilizador()
        End Function
        
        ''' <summary>
        ''' Lookups by Processo, ExternalID, id or code each return a single object. A reply with no
        ''' object element gives Nothing, so check the result before using it.
        ''' </summary>
        Public Function GetUtilizadorByProcesso(ByVal Processo As Integer) As WSUtilizador Implements SIGE3WebServiceSoap.GetUtilizadorByProcesso
            Return MyBase.Channel.GetUtilizadorByProcesso(Processo)
        End Function
        
        Public Function GetUtilizadorByExternalID(ByVal ExternalID As String) As WSUtilizador Implements SIGE3WebServiceSoap.GetUtilizadorByExternalID
            Return MyBase.Channel.GetUtilizadorByExternalID(ExternalID)
        End Function
        
        Public Function GetTurmaByExternalID(ByVal ExternalID As String) As WSTurma Implements SIGE3WebServiceSoap.GetTurmaByExternalID
            Return MyBase.Channel.GetTurmaByExternalID(ExternalID)
        End Function
        
        Public Function GetCicloByExternalID(ByVal ExternalID As String) As WSCiclo Implements SIGE3WebServiceSoap.GetCicloByExternalID
            Return MyBase.Channel.GetCicloByExternalID(ExternalID)
        End Function
        
        Public Function GetDisciplinaByExternalID(ByVal ExternalID As String) As WSDisciplina Implements SIGE3WebServiceSoap.GetDisciplinaByExternalID
            Return MyBase.Channel.GetDisciplinaByExternalID(ExternalID)
        End Function
        
        Public Function GetEscalaoByExternalID(ByVal ExternalID As String) As WSEscalao Implements SIGE3WebServiceSoap.GetEscalaoByExternalID
            Return MyBase.Channel.GetEscalaoByExternalID(ExternalID)
        End Function
        
        Public Function GetAnoByExternalID(ByVal ExternalID As String) As WSAno Implements SIGE3WebServiceSoap.GetAnoByExternalID
            Return MyBase.Channel.GetAnoByExternalID(ExternalID)
        End Function
        
        ''' <summary>
        ''' Adding and removing a turma by external keys each return a ResultOfBoolean.
        ''' UtilizadorAdicionarTurma and UtilizadorRemoverTurma do the same with Long ids.
        ''' </summary>
        Public Function UtilizadorAdicionarTurmaByExternalID(ByVal UtilizadorExternalID As String, ByVal TurmaExternalID As String) As ResultOfBoolean Implements SIGE3WebServiceSoap.UtilizadorAdicionarTurmaByExternalID
            Return MyBase.Channel.UtilizadorAdicionarTurmaByExternalID(UtilizadorExternalID, TurmaExternalID)
        End Function
        
        Public Function UtilizadorRemoverTurmaByExternalID(ByVal UtilizadorExternalID As String, ByVal TurmaExternalID As String) As ResultOfBoolean Implements SIGE3WebServiceSoap.UtilizadorRemoverTurmaByExternalID
            Return MyBase.Channel.UtilizadorRemoverTurmaByExternalID(UtilizadorExternalID, TurmaExternalID)
        End Function
        
        ''' <summary>
        ''' notas is sent as one array element, keyed only by the user's external string key.
        ''' </summary>
        Public Function SalvarNotasFaltas(ByVal UtilizadorExternalID As String, ByVal notas() As WSNotasDisciplinas) As ResultOfBoolean Implements SIGE3WebServiceSoap.SalvarNotasFaltas
            Return MyBase.Channel.SalvarNotasFaltas(UtilizadorExternalID, notas)
        End Function
        
        ''' <summary>
        ''' The four SalvarExternalID operations take the whole data object and reply with a
        ''' ResultOfInt64. Unlike SalvarAno, SalvarDisciplina and the others further down, they take
        ''' no Novo flag.
        ''' </summary>
        Public Function SalvarEscalaoExternalID(ByVal escalao As WSEscalao) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarEscalaoExternalID
            Return MyBase.Channel.SalvarEscalaoExternalID(escalao)
        End Function
        
        Public Function SalvarTurmaExternalID(ByVal turma As WSTurma) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarTurmaExternalID
            Return MyBase.Channel.SalvarTurmaExternalID(turma)
        End Function
        
        Public Function SalvarAnoExternalID(ByVal ano As WSAno) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarAnoExternalID
            Return MyBase.Channel.SalvarAnoExternalID(ano)
        End Function
        
        Public Function SalvarDisciplinaExternalID(ByVal disciplina As WSDisciplina) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarDisciplinaExternalID
            Return MyBase.Channel.SalvarDisciplinaExternalID(disciplina)
        End Function
        
        Public Function SalvarHorarioExternalID(ByVal horario As WSHorario) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarHorarioExternalID
            Return MyBase.Channel.SalvarHorarioExternalID(horario)
        End Function
        
        Public Function GetAllProdutoWithExternalID() As WSProduto() Implements SIGE3WebServiceSoap.GetAllProdutoWithExternalID
            Return MyBase.Channel.GetAllProdutoWithExternalID()
        End Function
        
        Public Function GetAllProdutoWithoutExternalID() As WSProduto() Implements SIGE3WebServiceSoap.GetAllProdutoWithoutExternalID
            Return MyBase.Channel.GetAllProdutoWithoutExternalID()
        End Function
        
        Public Function GetUtilizadorGrupoByExternalID(ByVal externalID As String) As WSUtilizadorGrupo Implements SIGE3WebServiceSoap.GetUtilizadorGrupoByExternalID
            Return MyBase.Channel.GetUtilizadorGrupoByExternalID(externalID)
        End Function
        
        Public Function SalvarUtilizadorGrupoByExternalID(ByVal grupo As WSUtilizadorGrupo) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarUtilizadorGrupoByExternalID
            Return MyBase.Channel.SalvarUtilizadorGrupoByExternalID(grupo)
        End Function
        
        ''' <summary>
        ''' SetEscalaoByExternalID links a user and an escalão by two string keys, where SetEscalao
        ''' uses two Long ids.
        ''' </summary>
        Public Function SetEscalaoByExternalID(ByVal UtilizadorExternalID As String, ByVal EscalaoExternalID As String) As ResultOfBoolean Implements SIGE3WebServiceSoap.SetEscalaoByExternalID
            Return MyBase.Channel.SetEscalaoByExternalID(UtilizadorExternalID, EscalaoExternalID)
        End Function
        
        ''' <summary>
        ''' Like GetImagemProduto, this operation uses request and response wrapper objects;
        ''' AlterarFoto and GetImagemUtilizador do the same.
        ''' </summary>
        Public Function AlterarFotoUtilizadorByExternalID(ByVal request As AlterarFotoUtilizadorByExternalIDRequest) As AlterarFotoUtilizadorByExternalIDResponse Implements SIGE3WebServiceSoap.AlterarFotoUtilizadorByExternalID
            Return MyBase.Channel.AlterarFotoUtilizadorByExternalID(request)
        End Function
        
        ''' <summary>
        ''' This returns a bare Boolean. Its processo argument is a Long, unlike the Integer
        ''' Processo of WSUtilizador.
        ''' </summary>
        Public Function ActualizarChaveUtilizador(ByVal processo As Long, ByVal ExternalID As String) As Boolean Implements SIGE3WebServiceSoap.ActualizarChaveUtilizador
            Return MyBase.Channel.ActualizarChaveUtilizador(processo, ExternalID)
        End Function
        
        ''' <summary>
        ''' The two colours are sent as plain Integers, with the id as a Long.
        ''' </summary>
        Public Function MudarCoresDaDisciplina(ByVal ID As Long, ByVal corBack As Integer, ByVal corText As Integer) As Result Implements SIGE3WebServiceSoap.MudarCoresDaDisciplina
            Return MyBase.Channel.MudarCoresDaDisciplina(ID, corBack, corText)
        End Function
        
        ''' <summary>
        ''' quant goes as a Single, which keeps only about seven significant digits, so a quantity
        ''' with more digits is rounded before it is sent. precounitario goes as a Decimal and keeps
        ''' its digits; tipo is written by name.
        ''' </summary>
        Public Function MovimentarStock(ByVal produtoExternalID As String, ByVal tipo As ProdutoIOTipo, ByVal quant As Single, ByVal armazemExternalID As String, ByVal descricao As String, ByVal precounitario As Decimal) As Result Implements SIGE3WebServiceSoap.MovimentarStock
            Return MyBase.Channel.MovimentarStock(produtoExternalID, tipo, quant, armazemExternalID, descricao, precounitario)
        End Function
        
        ''' <summary>
        ''' The ByID form names the product and the warehouse by Long ids, where MovimentarStock
        ''' uses external string keys. Otherwise the arguments match.
        ''' </summary>
        Public Function MovimentarStockByID(ByVal produtoID As Long, ByVal tipo As ProdutoIOTipo, ByVal quant As Single, ByVal idArmazem As Long, ByVal descricao As String, ByVal precounitario As Decimal) As Result Implements SIGE3WebServiceSoap.MovimentarStockByID
            Return MyBase.Channel.MovimentarStockByID(produtoID, tipo, quant, idArmazem, descricao, precounitario)
        End Function
        
        Public Function GetAllPeriodo() As WSPeriodo() Implements SIGE3WebServiceSoap.GetAllPeriodo
            Return MyBase.Channel.GetAllPeriodo()
        End Function
        
        Public Function GetEmentasByDatas(ByVal dataInicio As Date, ByVal dataFim As Date) As WSEmenta() Implements SIGE3WebServiceSoap.GetEmentasByDatas
            Return MyBase.Channel.GetEmentasByDatas(dataInicio, dataFim)
        End Function
        
        Public Function GetAllArmazem() As WSArmazem() Implements SIGE3WebServiceSoap.GetAllArmazem
            Return MyBase.Channel.GetAllArmazem()
        End Function
        
        ''' <summary>
        ''' SetRefeicaoExportada and MarcarRefeicaoCustoZero take the same userid and
        ''' WSMarcarRefeicao array, and both return an array of Result. CancelarRefeicaoCustoZero
        ''' takes WSCancelarRefeicao items instead.
        ''' </summary>
        Public Function SetRefeicaoExportada(ByVal userid As Long, ByVal refeicoes() As WSMarcarRefeicao) As Result() Implements SIGE3WebServiceSoap.SetRefeicaoExportada
            Return MyBase.Channel.SetRefeicaoExportada(userid, refeicoes)
        End Function
        
        ''' <summary>
        ''' GetRefeicaoNaoExportada selects by a start and an end Date, and returns WSMarcarRefeicao
        ''' items of the same type that SetRefeicaoExportada accepts.
        ''' </summary>
        Public Function GetRefeicaoNaoExportada(ByVal datai As Date, ByVal dataf As Date) As WSMarcarRefeicao() Implements SIGE3WebServiceSoap.GetRefeicaoNaoExportada
            Return MyBase.Channel.GetRefeicaoNaoExportada(datai, dataf)
        End Function
        
        Public Function MarcarRefeicaoCustoZero(ByVal userid As Long, ByVal refeicoes() As WSMarcarRefeicao) As Result() Implements SIGE3WebServiceSoap.MarcarRefeicaoCustoZero
            Return MyBase.Channel.MarcarRefeicaoCustoZero(userid, refeicoes)
        End Function
        
        ''' <summary>
        ''' The zones go as one array, and the reply is an array of Result rather than a single one.
        ''' </summary>
        Public Function SalvarUtilizadorZona(ByVal zonas() As WSUtilizadorZona) As Result() Implements SIGE3WebServiceSoap.SalvarUtilizadorZona
            Return MyBase.Channel.SalvarUtilizadorZona(zonas)
        End Function
        
        Public Function CancelarRefeicaoCustoZero(ByVal userid As Long, ByVal refeicoes() As WSCancelarRefeicao) As Result() Implements SIGE3WebServiceSoap.CancelarRefeicaoCustoZero
            Return MyBase.Channel.CancelarRefeicaoCustoZero(userid, refeicoes)
        End Function
        
        ''' <summary>
        ''' user and Pass travel as plain string parameters in the message body. Whether the
        ''' transport encrypts them depends on the binding taken from configuration, not on anything
        ''' in this code.
        ''' </summary>
        Public Function CheckLogin(ByVal user As String, ByVal Pass As String, ByVal aluno As Boolean) As Result Implements SIGE3WebServiceSoap.CheckLogin
            Return MyBase.Channel.CheckLogin(user, Pass, aluno)
        End Function
        
        ''' <summary>
        ''' Novo is sent alongside the object, and the client does not check it against the object's
        ''' ID; the same holds for the other Salvar operations that take Novo.
        ''' </summary>
        Public Function SalvarAno(ByVal ano As WSAno, ByVal Novo As Boolean) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarAno
            Return MyBase.Channel.SalvarAno(ano, Novo)
        End Function
        
        Public Function SalvarDisciplina(ByVal disciplina As WSDisciplina, ByVal Novo As Boolean) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarDisciplina
            Return MyBase.Channel.SalvarDisciplina(disciplina, Novo)
        End Function
        
        Public Function AlterarFoto(ByVal request As AlterarFotoRequest) As AlterarFotoResponse Implements SIGE3WebServiceSoap.AlterarFoto
            Return MyBase.Channel.AlterarFoto(request)
        End Function
        
        Public Function SalvarEscalao(ByVal escalao As WSEscalao, ByVal Novo As Boolean) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarEscalao
            Return MyBase.Channel.SalvarEscalao(escalao, Novo)
        End Function
        
        Public Function SalvarHorario(ByVal horario As WSHorario, ByVal Novo As Boolean) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarHorario
            Return MyBase.Channel.SalvarHorario(horario, Novo)
        End Function
        
        ''' <summary>
        ''' The horario and sala go as whole objects, and the professor is named only by an external
        ''' string key.
        ''' </summary>
        Public Function SalvarHorarioSalaProfessor(ByVal horario As WSHorario, ByVal sala As WSSala, ByVal ProfessorExternalID As String) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarHorarioSalaProfessor
            Return MyBase.Channel.SalvarHorarioSalaProfessor(horario, sala, ProfessorExternalID)
        End Function
        
        ''' <summary>
        ''' utilizadores is an array of Long ids sent with the horario and the Novo flag. The reply
        ''' is a ResultOfBoolean rather than an id.
        ''' </summary>
        Public Function SalvarHorarioMultiUtilizador(ByVal horario As WSHorario, ByVal utilizadores() As Long, ByVal Novo As Boolean) As ResultOfBoolean Implements SIGE3WebServiceSoap.SalvarHorarioMultiUtilizador
            Return MyBase.Channel.SalvarHorarioMultiUtilizador(horario, utilizadores, Novo)
        End Function
        
        Public Function SalvarTurma(ByVal turma As WSTurma, ByVal Novo As Boolean) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarTurma
            Return MyBase.Channel.SalvarTurma(turma, Novo)
        End Function
        
        Public Function SalvarProduto(ByVal produto As WSProduto, ByVal Novo As Boolean) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarProduto
            Return MyBase.Channel.SalvarProduto(produto, Novo)
        End Function
        
        Public Function SalvarUtilzador(ByVal utilizador As WSUtilizador, ByVal Novo As Boolean) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarUtilzador
            Return MyBase.Channel.SalvarUtilzador(utilizador, Novo)
        End Function
        
        Public Function SalvarUtilzadorFiliacao(ByVal ut As WSUtilizadorFiliacao) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarUtilzadorFiliacao
            Return MyBase.Channel.SalvarUtilzadorFiliacao(ut)
        End Function
        
        Public Function SalvarGrupo(ByVal grupo As WSUtilizadorGrupo, ByVal Novo As Boolean) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarGrupo
            Return MyBase.Channel.SalvarGrupo(grupo, Novo)
        End Function
        
        Public Function SalvarUtilizadorGrupo(ByVal grupo As WSUtilizadorGrupo, ByVal Novo As Boolean) As ResultOfInt64 Implements SIGE3WebServiceSoap.SalvarUtilizadorGrupo
            Return MyBase.Channel.SalvarUtilizadorGrupo(grupo, Novo)
        End Function
        
        ''' <summary>
        ''' The single Date argument is sent as an xs:dateTime, and the reply is an array of
        ''' WSCartao.
        ''' </summary>
        Public Function SelectCartoesActibuidosAfterDate(ByVal data As Date) As WSCartao() Implements SIGE3WebServiceSoap.SelectCartoesActibuidosAfterDate
            Return MyBase.Channel.SelectCartoesActibuidosAfterDate(data)
        End Function
        
        Public Function GetAllAno() As WSAno() Implements SIGE3WebServiceSoap.GetAllAno
            Return MyBase.Channel.GetAllAno()
        End Function
        
        Public Function GetAllProduto() As WSProduto() Implements SIGE3WebServiceSoap.GetAllProduto
            Return MyBase.Channel.GetAllProduto()
        End Function
        
        ''' <summary>
        ''' GetUtilizadorBySerial looks up a user by a string serial and returns a single
        ''' WSUtilizador, or Nothing when the reply carries none.
        ''' </summary>
        Public Function GetUtilizadorBySerial(ByVal serial As String) As WSUtilizador Implements SIGE3WebServiceSoap.GetUtilizadorBySerial
            Return MyBase.Channel.GetUtilizadorBySerial(serial)
        End Function
        
        ''' <summary>
        ''' This is another wrapper-object operation, built and read the same way as
        ''' GetImagemProduto.
        ''' </summary>
        Public Function GetImagemUtilizador(ByVal request As GetImagemUtilizadorRequest) As GetImagemUtilizadorResponse Implements SIGE3WebServiceSoap.GetImagemUtilizador
            Return MyBase.Channel.GetImagemUtilizador(request)
        End Function
        
        Public Function GetAllCiclo() As WSCiclo() Implements SIGE3WebServiceSoap.GetAllCiclo
            Return MyBase.Channel.GetAllCiclo()
        End Function
        
        Public Function GetAllZonas() As WSZona() Implements SIGE3WebServiceSoap.GetAllZonas
            Return MyBase.Channel.GetAllZonas()
        End Function
        
        Public Function GetAllRegimeEnsino() As WSRegimeEnsino() Implements SIGE3WebServiceSoap.GetAllRegimeEnsino
            Return MyBase.Channel.GetAllRegimeEnsino()
        End Function
        
        Public Function GetAllDisciplina() As WSDisciplina() Implements SIGE3WebServiceSoap.GetAllDisciplina
            Return MyBase.Channel.GetAllDisciplina()
        End Function
        
        Public Function GetAllEscalao() As WSEscalao() Implements SIGE3WebServiceSoap.GetAllEscalao
            Return MyBase.Channel.GetAllEscalao()
        End Function
        
        Public Function GetAllFamilia() As WSFamilia() Implements SIGE3WebServiceSoap.GetAllFamilia
            Return MyBase.Channel.GetAllFamilia()
        End Function
        
        Public Function GetAllPosto() As WSPosto() Implements SIGE3WebServiceSoap.GetAllPosto
            Return MyBase.Channel.GetAllPosto()
        End Function
        
        Public Function GetAllHorario() As WSHorario() Implements SIGE3WebServiceSoap.GetAllHorario
            Return MyBase.Channel.GetAllHorario()
        End Function
        
        Public Function GetAllSala() As WSSala() Implements SIGE3WebServiceSoap.GetAllSala
            Return MyBase.Channel.GetAllSala()
        End Function
        
        Public Function GetAllTurma() As WSTurma() Implements SIGE3WebServiceSoap.GetAllTurma
            Return MyBase.Channel.GetAllTurma()
        End Function
        
        Public Function GetAllUtilizador() As WSUtilizador() Implements SIGE3WebServiceSoap.GetAllUtilizador
            Return MyBase.Channel.GetAllUtilizador()
        End Function
        
        Public Function GetAllUtilizadorInfo() As WSSimpleUser() Implements SIGE3WebServiceSoap.GetAllUtilizadorInfo
            Return MyBase.Channel.GetAllUtilizadorInfo()
        End Function
        
        Public Function GetAllGrupo() As WSUtilizadorGrupo() Implements SIGE3WebServiceSoap.GetAllGrupo
            Return MyBase.Channel.GetAllGrupo()
        End Function
        
        Public Function GetAllUtilizadorGrupo() As WSUtilizadorGrupo() Implements SIGE3WebServiceSoap.GetAllUtilizadorGrupo
            Return MyBase.Channel.GetAllUtilizadorGrupo()
        End Function
        
        Public Function GetAllRefeitorio() As WSRefeitorio() Implements SIGE3WebServiceSoap.GetAllRefeitorio
            Return MyBase.Channel.GetAllRefeitorio()
        End Function
        
        ''' <summary>
        ''' The single-object Get operations from here down take a Long id, except the ones whose
        ''' names end in ByExternalID or ByCodigo, which take a string.
        ''' </summary>
        Public Function GetAno(ByVal id As Long) As WSAno Implements SIGE3WebServiceSoap.GetAno
            Return MyBase.Channel.GetAno(id)
        End Function
        
        Public Function GetCiclo(ByVal id As Long) As WSCiclo Implements SIGE3WebServiceSoap.GetCiclo
            Return MyBase.Channel.GetCiclo(id)
        End Function
        
        Public Function GetDisciplina(ByVal id As Long) As WSDisciplina Implements SIGE3WebServiceSoap.GetDisciplina
            Return MyBase.Channel.GetDisciplina(id)
        End Function
        
        Public Function GetEscalao(ByVal id As Long) As WSEscalao Implements SIGE3WebServiceSoap.GetEscalao
            Return MyBase.Channel.GetEscalao(id)
        End Function
        
        Public Function GetHorario(ByVal id As Long) As WSHorario Implements SIGE3WebServiceSoap.GetHorario
            Return MyBase.Channel.GetHorario(id)
        End Function
        
        Public Function GetSala(ByVal id As Long) As WSSala Implements SIGE3WebServiceSoap.GetSala
            Return MyBase.Channel.GetSala(id)
        End Function
        
        Public Function GetSalaByExternalID(ByVal externalid As String) As WSSala Implements SIGE3WebServiceSoap.GetSalaByExternalID
            Return MyBase.Channel.GetSalaByExternalID(externalid)
        End Function
        
        Public Function GetUtilizadorGrupo(ByVal id As Long) As WSUtilizadorGrupo Implements SIGE3WebServiceSoap.GetUtilizadorGrupo
            Return MyBase.Channel.GetUtilizadorGrupo(id)
        End Function
        
        Public Function GetTurma(ByVal id As Long) As WSTurma Implements SIGE3WebServiceSoap.GetTurma
            Return MyBase.Channel.GetTurma(id)
        End Function
        
        Public Function GetProduto(ByVal id As Long) As WSProduto Implements SIGE3WebServiceSoap.GetProduto
            Return MyBase.Channel.GetProduto(id)
        End Function
        
        ''' <summary>
        ''' Four operations return a WSProduto from a string: two look up by codigo and two by
        ''' external key. In GetByExternalID and GetProdutoByExternalID, the parameter named codigo
        ''' is passed on as it is given.
        ''' </summary>
        Public Function GetByCodigo(ByVal codigo As String) As WSProduto Implements SIGE3WebServiceSoap.GetByCodigo
            Return MyBase.Channel.GetByCodigo(codigo)
        End Function
        
        Public Function GetProdutoByCodigo(ByVal codigo As String) As WSProduto Implements SIGE3WebServiceSoap.GetProdutoByCodigo
            Return MyBase.Channel.GetProdutoByCodigo(codigo)
        End Function
        
        Public Function GetByExternalID(ByVal codigo As String) As WSProduto Implements SIGE3WebServiceSoap.GetByExternalID
            Return MyBase.Channel.GetByExternalID(codigo)
        End Function
        
        Public Function GetProdutoByExternalID(ByVal codigo As String) As WSProduto Implements SIGE3WebServiceSoap.GetProdutoByExternalID
            Return MyBase.Channel.GetProdutoByExternalID(codigo)
        End Function
        
        Public Function GetUtilizador(ByVal id As Long) As WSUtilizador Implements SIGE3WebServiceSoap.GetUtilizador
            Return MyBase.Channel.GetUtilizador(id)
        End Function
        
        ''' <summary>
        ''' SetEscalao links a user and an escalão by Long ids and replies with a ResultOfBoolean.
        ''' </summary>
        Public Function SetEscalao(ByVal UtilizadorID As Long, ByVal EscalaoID As Long) As ResultOfBoolean Implements SIGE3WebServiceSoap.SetEscalao
            Return MyBase.Channel.SetEscalao(UtilizadorID, EscalaoID)
        End Function
        
        Public Function UtilizadorAdicionarTurma(ByVal UtilizadorID As Long, ByVal TurmaID As Long) As ResultOfBoolean Implements SIGE3WebServiceSoap.UtilizadorAdicionarTurma
            Return MyBase.Channel.UtilizadorAdicionarTurma(UtilizadorID, TurmaID)
        End Function
        
        Public Function UtilizadorRemoverTurma(ByVal UtilizadorID As Long, ByVal TurmaID As Long) As ResultOfBoolean Implements SIGE3WebServiceSoap.UtilizadorRemoverTurma
            Return MyBase.Channel.UtilizadorRemoverTurma(UtilizadorID, TurmaID)
        End Function
        
        Public Function GetListaEscaloes() As WSEscalao() Implements SIGE3WebServiceSoap.GetListaEscaloes
            Return MyBase.Channel.GetListaEscaloes()
        End Function
        
        ''' <summary>
        ''' ApagarHorarios takes no arguments and returns no value, so on a normal return there is
        ''' no count or result to check.
        ''' </summary>
        Public Sub ApagarHorarios() Implements SIGE3WebServiceSoap.ApagarHorarios
            MyBase.Channel.ApagarHorarios()
        End Sub
        
        ''' <summary>
        ''' Both assiduidade calls take an external professor key and a start and end date-time. The
        ''' FiltroTurma form adds an external turma key as its fourth argument.
        ''' </summary>
        Public Function GetAssiduidadeSalasFiltroTurma(ByVal externalprofessor As String, ByVal datahorai As Date, ByVal datahoraf As Date, ByVal externalturma As String) As WSAcessoSala() Implements SIGE3WebServiceSoap.GetAssiduidadeSalasFiltroTurma
            Return MyBase.Channel.GetAssiduidadeSalasFiltroTurma(externalprofessor, datahorai, datahoraf, externalturma)
        End Function
        
        Public Function GetAssiduidadeSalas(ByVal externalprofessor As String, ByVal datahorai As Date, ByVal datahoraf As Date) As WSAcessoSala() Implements SIGE3WebServiceSoap.GetAssiduidadeSalas
            Return MyBase.Channel.GetAssiduidadeSalas(externalprofessor, datahorai, datahoraf)
        End Function
        
        ''' <summary>
        ''' ApagarHorario and DesapagarHorario take the same Long id and each reply with a
        ''' ResultOfBoolean. ApagarHorarioByUtilizador takes an external string key instead.
        ''' </summary>
        Public Function ApagarHorario(ByVal ID As Long) As ResultOfBoolean Implements SIGE3WebServiceSoap.ApagarHorario
            Return MyBase.Channel.ApagarHorario(ID)
        End Function
        
        Public Function ApagarHorarioByUtilizador(ByVal externalid As String) As ResultOfBoolean Implements SIGE3WebServiceSoap.ApagarHorarioByUtilizador
            Return MyBase.Channel.ApagarHorarioByUtilizador(externalid)
        End Function
        
        Public Function DesapagarHorario(ByVal ID As Long) As ResultOfBoolean Implements SIGE3WebServiceSoap.DesapagarHorario
            Return MyBase.Channel.DesapagarHorario(ID)
        End Function
        
        ''' <summary>
        ''' The two document and cash-close queries take a start and end Date;
        ''' GetFechoCaixaByDatasPosto also takes a posto id.
        ''' </summary>
        Public Function GetDocumentosSubsidiadosByDatas(ByVal inicio As Date, ByVal fim As Date) As WSDocumento() Implements SIGE3WebServiceSoap.GetDocumentosSubsidiadosByDatas
            Return MyBase.Channel.GetDocumentosSubsidiadosByDatas(inicio, fim)
        End Function
        
        Public Function GetFechoCaixaByDatasPosto(ByVal inicio As Date, ByVal fim As Date, ByVal PostoID As Long) As WSFechoCaixa() Implements SIGE3WebServiceSoap.GetFechoCaixaByDatasPosto
            Return MyBase.Channel.GetFechoCaixaByDatasPosto(inicio, fim, PostoID)
        End Function
        
        ''' <summary>
        ''' tipoConta must be a named member of ContaTipos for the request to serialize. The date
        ''' pair follows it.
        ''' </summary>
        Public Function GetMovimentos(ByVal UtilizadorID As Long, ByVal tipoConta As ContaTipos, ByVal DataInicio As Date, ByVal DataFim As Date) As WSMovimento() Implements SIGE3WebServiceSoap.GetMovimentos
            Return MyBase.Channel.GetMovimentos(UtilizadorID, tipoConta, DataInicio, DataFim)
        End Function
        
        ''' <summary>
        ''' GetRefeicoes selects by a user id and a date range. GetRefeicoes2 and GetRefeicoesByDias
        ''' take a single Date.
        ''' </summary>
        Public Function GetRefeicoes(ByVal UtilizadorID As Long, ByVal DataInicio As Date, ByVal DataFim As Date) As WSRefeicao() Implements SIGE3WebServiceSoap.GetRefeicoes
            Return MyBase.Channel.GetRefeicoes(UtilizadorID, DataInicio, DataFim)
        End Function
        
        Public Function GetRefeicoes2(ByVal Data As Date) As WSRefeicao() Implements SIGE3WebServiceSoap.GetRefeicoes2
            Return MyBase.Channel.GetRefeicoes2(Data)
        End Function
        
        Public Function GetRefeicoesByDias(ByVal Data As Date) As WSRefeicao() Implements SIGE3WebServiceSoap.GetRefeicoesByDias
            Return MyBase.Channel.GetRefeicoesByDias(Data)
        End Function
        
        Public Function GetTotaisRefeicoesByDia(ByVal Data As Date) As WSTotaisRefeicao() Implements SIGE3WebServiceSoap.GetTotaisRefeicoesByDia
            Return MyBase.Channel.GetTotaisRefeicoesByDia(Data)
        End Function
        
        Public Function GetByDatesEscalaoCiclo(ByVal Data As Date, ByVal idEscalao As Long, ByVal idCiclo As Long) As WSRefeicao() Implements SIGE3WebServiceSoap.GetByDatesEscalaoCiclo
            Return MyBase.Channel.GetByDatesEscalaoCiclo(Data, idEscalao, idCiclo)
        End Function
        
        ''' <summary>
        ''' The two Set saldo operations send a Decimal value for a Long user id. The two Retornar
        ''' operations take only the id.
        ''' </summary>
        Public Function SetSaldoSubsidio(ByVal UtilizadorID As Long, ByVal valor As Decimal) As ResultOfBoolean Implements SIGE3WebServiceSoap.SetSaldoSubsidio
            Return MyBase.Channel.SetSaldoSubsidio(UtilizadorID, valor)
        End Function
        
        Public Function RetornarSaldoSubsidio(ByVal UtilizadorID As Long) As ResultOfBoolean Implements SIGE3WebServiceSoap.RetornarSaldoSubsidio
            Return MyBase.Channel.RetornarSaldoSubsidio(UtilizadorID)
        End Function
        
        Public Function SetSaldoManuais(ByVal UtilizadorID As Long, ByVal valor As Decimal) As ResultOfBoolean Implements SIGE3WebServiceSoap.SetSaldoManuais
            Return MyBase.Channel.SetSaldoManuais(UtilizadorID, valor)
        End Function
        
        Public Function RetornarSaldoManuais(ByVal UtilizadorID As Long) As ResultOfBoolean Implements SIGE3WebServiceSoap.RetornarSaldoManuais
            Return MyBase.Channel.RetornarSaldoManuais(UtilizadorID)
        End Function
        
        ''' <summary>
        ''' QuemEstaNaEscola returns a bare array of Long ids, and it may be Nothing when the reply
        ''' has no array element.
        ''' </summary>
        Public Function QuemEstaNaEscola(ByVal TurmaID As Long) As Long() Implements SIGE3WebServiceSoap.QuemEstaNaEscola
            Return MyBase.Channel.QuemEstaNaEscola(TurmaID)
        End Function
        
        ''' <summary>
        ''' Each of the four sales totals comes back as a single Decimal for one posto and one Date.
        ''' </summary>
        Public Function GetVendasNormaisByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal Implements SIGE3WebServiceSoap.GetVendasNormaisByPostoData
            Return MyBase.Channel.GetVendasNormaisByPostoData(PostoID, data)
        End Function
        
        Public Function GetVendasSubsidiadasByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal Implements SIGE3WebServiceSoap.GetVendasSubsidiadasByPostoData
            Return MyBase.Channel.GetVendasSubsidiadasByPostoData(PostoID, data)
        End Function
        
        Public Function GetVendasRefeicoesByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal Implements SIGE3WebServiceSoap.GetVendasRefeicoesByPostoData
            Return MyBase.Channel.GetVendasRefeicoesByPostoData(PostoID, data)
        End Function
        
        Public Function GetMultasRefeicoesByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal Implements SIGE3WebServiceSoap.GetMultasRefeicoesByPostoData
            Return MyBase.Channel.GetMultasRefeicoesByPostoData(PostoID, data)
        End Function
        
        ''' <summary>
        ''' Multa names the user by the Long UtilizadorID, whereas Venda names it by the Integer
        ''' Processo.
        ''' </summary>
        Public Function Multa(ByVal UtilizadorID As Long, ByVal Valor As Decimal, ByVal descricao As String) As ResultOfBoolean Implements SIGE3WebServiceSoap.Multa
            Return MyBase.Channel.Multa(UtilizadorID, Valor, descricao)
        End Function
        
        Public Function Venda(ByVal Processo As Integer, ByVal Valor As Decimal, ByVal descricao As String) As ResultOfBoolean Implements SIGE3WebServiceSoap.Venda
            Return MyBase.Channel.Venda(Processo, Valor, descricao)
        End Function
        
        ''' <summary>
        ''' AddGroupToUser and RemoveGroupFromUser both take a Long user id and a Long group id, and
        ''' reply with a ResultOfBoolean.
        ''' </summary>
        Public Function AddGroupToUser(ByVal UtilizadorID As Long, ByVal GrupoID As Long) As ResultOfBoolean Implements SIGE3WebServiceSoap.AddGroupToUser
            Return MyBase.Channel.AddGroupToUser(UtilizadorID, GrupoID)
        End Function
        
        Public Function RemoveGroupFromUser(ByVal UtilizadorID As Long, ByVal GrupoID As Long) As ResultOfBoolean Implements SIGE3WebServiceSoap.RemoveGroupFromUser
            Return MyBase.Channel.RemoveGroupFromUser(UtilizadorID, GrupoID)
        End Function
        
        Public Function GetAllAnoWithExternalID() As WSAno() Implements SIGE3WebServiceSoap.GetAllAnoWithExternalID
            Return MyBase.Channel.GetAllAnoWithExternalID()
        End Function
        
        Public Function GetAllAnoWithoutExternalID() As WSAno() Implements SIGE3WebServiceSoap.GetAllAnoWithoutExternalID
            Return MyBase.Channel.GetAllAnoWithoutExternalID()
        End Function
        
        ''' <summary>
        ''' GetAllEstablecimento returns the WSEstablecimento array whose IDMISI text is converted
        ''' before it goes to SalvarAluno.
        ''' </summary>
        Public Function GetAllEstablecimento() As WSEstablecimento() Implements SIGE3WebServiceSoap.GetAllEstablecimento
            Return MyBase.Channel.GetAllEstablecimento()
        End Function
        
        Public Function GetAllCicloWithExternalID() As WSCiclo() Implements SIGE3WebServiceSoap.GetAllCicloWithExternalID
            Return MyBase.Channel.GetAllCicloWithExternalID()
        End Function
    End Class
End Namespace
