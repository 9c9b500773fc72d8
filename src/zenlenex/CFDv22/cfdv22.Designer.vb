Imports Microsoft.VisualBasic
Imports System
Imports System.Xml.Serialization

Namespace zenlenex.CFDv22

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Public Enum ComprobanteImpuestosRetencionImpuesto

    '''<remarks/>
    ISR

    '''<remarks/>
    IVA
End Enum

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Public Enum ComprobanteImpuestosTrasladoImpuesto

    '''<remarks/>
    IVA

    '''<remarks/>
    IEPS
End Enum

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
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
