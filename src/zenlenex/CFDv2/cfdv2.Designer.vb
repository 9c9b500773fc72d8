Imports Microsoft.VisualBasic
Imports System
Imports System.Xml.Serialization

Namespace zenlenex.CFDv2

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum ComprobanteImpuestosRetencionImpuesto

    '''<remarks/>
    ISR

    '''<remarks/>
    IVA
End Enum

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum ComprobanteImpuestosTrasladoImpuesto

    '''<remarks/>
    IVA

    '''<remarks/>
    IEPS
End Enum

''' <remarks/>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Public Enum ComprobanteTipoDeComprobante

    '''<remarks/>
    ingreso

    '''<remarks/>
    egreso

    '''<remarks/>
    traslado
End Enum

End Namespace
