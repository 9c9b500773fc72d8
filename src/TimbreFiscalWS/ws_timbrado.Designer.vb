Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TimbreFiscalWS
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3")>  _
    Public Enum ComprobanteImpuestosRetencionImpuesto
        
        '''<remarks/>
        ISR
        
        '''<remarks/>
        IVA
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")>  _
    Public Enum ComprobanteImpuestosTrasladoImpuesto
        
        '''<remarks/>
        IVA
        
        '''<remarks/>
        IEPS
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/3"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")>  _
    Public Enum ComprobanteTipoDeComprobante
        
        '''<remarks/>
        ingreso
        
        '''<remarks/>
        egreso
        
        '''<remarks/>
        traslado
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.buzonfiscal.com/ns/xsd/bf/RequestTimbraCFDI")>  _
    Public Enum DocumentoTypeTipo
        
        '''<remarks/>
        ZIP
        
        '''<remarks/>
        XML
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="TimbradoCFDIBinding", [Namespace]:="http://www.buzonfiscal.com/ns/xsd/bf/RequestTimbraCFDI")>  _
    Partial Public Class TimbradoCFDI
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("timbradoCFD", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function timbradoCFD(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.buzonfiscal.com/ns/xsd/bf/RequestTimbraCFDI")> ByVal RequestTimbradoCFD As RequestTimbradoCFD) As <System.Xml.Serialization.XmlElementAttribute("TimbreFiscalDigital", [Namespace]:="http://www.sat.gob.mx/TimbreFiscalDigital")> TimbreFiscalDigital
            Dim results() As Object = Me.Invoke("timbradoCFD", New Object() {RequestTimbradoCFD})
            Return CType(results(0),TimbreFiscalDigital)
        End Function
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.buzonfiscal.com/ns/xsd/bf/RequestTimbraCFDI")>  _
    Partial Public Class RequestTimbradoCFD
        Public Property Documento As DocumentoType
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.buzonfiscal.com/ns/xsd/bf/RequestTimbraCFDI")>  _
    Partial Public Class DocumentoType
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="base64Binary")> Public Property archivo As Byte()
        <System.Xml.Serialization.XmlAttributeAttribute()> Public Property tipo As DocumentoTypeTipo
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/TimbreFiscalDigital"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.sat.gob.mx/TimbreFiscalDigital", IsNullable:=False)>  _
    Partial Public Class TimbreFiscalDigital
        <System.Xml.Serialization.XmlAttributeAttribute()> Public Property version As String
        <System.Xml.Serialization.XmlAttributeAttribute()> Public Property UUID As String
        <System.Xml.Serialization.XmlAttributeAttribute()> Public Property FechaTimbrado As Date
        <System.Xml.Serialization.XmlAttributeAttribute()> Public Property selloCFD As String
        <System.Xml.Serialization.XmlAttributeAttribute()> Public Property noCertificadoSAT As String
        <System.Xml.Serialization.XmlAttributeAttribute()> Public Property selloSAT As String
    End Class
    
    '''<remarks/>
    Partial Public Class timbradoCFDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As TimbreFiscalDigital
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),TimbreFiscalDigital)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub timbradoCFDCompletedEventHandler(ByVal sender As Object, ByVal e As timbradoCFDCompletedEventArgs)
    
End Namespace
