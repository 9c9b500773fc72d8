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

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.sat.gob.mx/cfd/2", IsNullable:=False)> _
Partial Public Class Comprobante
    Public Property Emisor As ComprobanteEmisor
    Public Property Receptor As ComprobanteReceptor
    <XmlArrayItem("Concepto", IsNullable:=False)> Public Property Conceptos As ComprobanteConcepto()
    Public Property Impuestos As ComprobanteImpuestos
    Public Property Complemento As ComprobanteComplemento
    Public Property Addenda As ComprobanteAddenda
    <XmlAttribute("schemaLocation", Namespace:="http://www.w3.org/2001/XMLSchema-instance")> Public Property xsiSchemaLocation As String = "http://www.sat.gob.mx/cfd/2 http://www.sat.gob.mx/sitio_internet/cfd/2/cfdv2.xsd"
    <XmlAttribute()> Public Property version As String = "2.0"
    <XmlAttribute()> Public Property serie As String
    <XmlAttribute()> Public Property folio As String
    <XmlAttribute()> Public Property fecha As Date
    <XmlAttribute()> Public Property sello As String
    <XmlAttribute(DataType:="integer")> Public Property noAprobacion As String
    <XmlAttribute(DataType:="integer")> Public Property anoAprobacion As String
    <XmlAttribute()> Public Property formaDePago As String
    <XmlAttribute()> Public Property noCertificado As String
    <XmlAttribute()> Public Property certificado As String
    <XmlAttribute()> Public Property condicionesDePago As String
    <XmlAttribute()> Public Property subTotal As Decimal
    <XmlAttribute()> Public Property descuento As Decimal
    <XmlAttribute()> Public Property total As Decimal
    <XmlAttribute()> Public Property metodoDePago As String
    <XmlAttribute()> Public Property tipoDeComprobante As ComprobanteTipoDeComprobante
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class ComprobanteEmisor
    Public Property DomicilioFiscal As t_UbicacionFiscal
    Public Property ExpedidoEn As t_Ubicacion
    <XmlAttribute()> Public Property rfc As String
    <XmlAttribute()> Public Property nombre As String
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class ComprobanteReceptor
    Public Property Domicilio As t_Ubicacion
    <XmlAttribute()> Public Property rfc As String
    <XmlAttribute()> Public Property nombre As String
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class ComprobanteConcepto
    <XmlAttribute()> Public Property cantidad As Decimal
    <XmlAttribute()> Public Property unidad As String
    <XmlAttribute()> Public Property noIdentificacion As String
    <XmlAttribute()> Public Property descripcion As String
    <XmlAttribute()> Public Property valorUnitario As Decimal
    <XmlAttribute()> Public Property importe As Decimal
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class ComprobanteImpuestos
    <XmlArrayItem("Retencion", IsNullable:=False)> Public Property Retenciones As ComprobanteImpuestosRetencion()
    <XmlArrayItem("Traslado", IsNullable:=False)> Public Property Traslados As ComprobanteImpuestosTraslado()
    <XmlAttribute()> Public Property totalImpuestosRetenidos As Decimal
    <XmlIgnore()> Public Property totalImpuestosRetenidosSpecified As Boolean
    <XmlAttribute()> Public Property totalImpuestosTrasladados As Decimal
    <XmlIgnore()> Public Property totalImpuestosTrasladadosSpecified As Boolean
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class ComprobanteImpuestosRetencion
    <XmlAttribute()> Public Property impuesto As ComprobanteImpuestosRetencionImpuesto
    <XmlAttribute()> Public Property importe As Decimal
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class ComprobanteImpuestosTraslado
    <XmlAttribute()> Public Property impuesto As ComprobanteImpuestosTrasladoImpuesto
    <XmlAttribute()> Public Property tasa As Decimal
    <XmlAttribute()> Public Property importe As Decimal
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class ComprobanteComplemento
    <XmlAnyElement()> Public Property Any As System.Xml.XmlElement()
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class ComprobanteAddenda
    <XmlAnyElement()> Public Property Any As System.Xml.XmlElement()
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class t_UbicacionFiscal
    <XmlAttribute()> Public Property calle As String
    <XmlAttribute()> Public Property noExterior As String
    <XmlAttribute()> Public Property noInterior As String
    <XmlAttribute()> Public Property colonia As String
    <XmlAttribute()> Public Property localidad As String
    <XmlAttribute()> Public Property referencia As String
    <XmlAttribute()> Public Property municipio As String
    <XmlAttribute()> Public Property estado As String
    <XmlAttribute()> Public Property pais As String
    <XmlAttribute()> Public Property codigoPostal As String
End Class

''' <remarks/>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.sat.gob.mx/cfd/2")> _
Partial Public Class t_Ubicacion
    <XmlAttribute()> Public Property calle As String
    <XmlAttribute()> Public Property noExterior As String
    <XmlAttribute()> Public Property noInterior As String
    <XmlAttribute()> Public Property colonia As String
    <XmlAttribute()> Public Property localidad As String
    <XmlAttribute()> Public Property referencia As String
    <XmlAttribute()> Public Property municipio As String
    <XmlAttribute()> Public Property estado As String
    <XmlAttribute()> Public Property pais As String
    <XmlAttribute()> Public Property codigoPostal As String
End Class

End Namespace
