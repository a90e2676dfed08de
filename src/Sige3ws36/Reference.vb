' Declares XML-serializable types in the tempuri.org namespace, forming a chain from WSBase
' through EntityWrapperOfTurmaCiclo and UpdatableEntityOfTurmaCiclo to WSCiclo. Each property
' setter stores its value and then calls RaisePropertyChanged with the property's name, even when
' the new value equals the old one. XmlElement Order values fix the element sequence within each
' class. The XmlInclude attributes let the serializer recognise the derived types when a
' base-typed value is written or read.
Option Strict Off
Option Explicit On

Namespace Sige3ws36
'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Partial Public Class WSCiclo
    Inherits UpdatableEntityOfTurmaCiclo
    
    ''' <summary>
    ''' Order:=0 starts again in each class; XmlSerializer writes base-class members first, so a
    ''' WSCiclo comes out as ID, ExternalID, then Nome.
    ''' </summary>
    Private nomeField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
    Public Property Nome() As String
        Get
            Return Me.nomeField
        End Get
        Set
            Me.nomeField = value
            ' The notification comes after the store, so a handler that reads Nome sees the new
            ' value.
            Me.RaisePropertyChanged("Nome")
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(WSCiclo)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Partial Public Class UpdatableEntityOfTurmaCiclo
    Inherits EntityWrapperOfTurmaCiclo
    
    ''' <summary>
    ''' A Long, so IDs above Integer.MaxValue fit here; narrowing one into an Integer key would
    ''' overflow.
    ''' </summary>
    Private idField As Long
    
    Private externalIDField As String
    
    '''<remarks/>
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
    
    '''<remarks/>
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
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(WSCiclo)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(UpdatableEntityOfTurmaCiclo)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Partial Public Class EntityWrapperOfTurmaCiclo
    Inherits WSBase
End Class
End Namespace
