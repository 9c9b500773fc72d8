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
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub timbradoCFDCompletedEventHandler(ByVal sender As Object, ByVal e As timbradoCFDCompletedEventArgs)
    
End Namespace
