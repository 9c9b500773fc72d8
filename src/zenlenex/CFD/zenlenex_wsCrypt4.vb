Namespace zenlenex.CFD
''' <summary>
''' Holds customs details. fecha is a value type, so it reads as DateTime.MinValue until it is set,
''' while the string fields read as Nothing.
''' </summary>
Public Class t_InformacionAduanera
    Public Property numero() As String
    Public Property fecha() As System.DateTime
    Public Property aduana() As String
End Class

Public Class t_Ubicacion
    Public Property calle() As String
    Public Property noExterior() As String
    Public Property noInterior() As String
    Public Property colonia() As String
    Public Property localidad() As String
    Public Property referencia() As String
    Public Property municipio() As String
    Public Property estado() As String
    Public Property pais() As String
    Public Property codigoPostal() As String
End Class

Public Class ComprobanteReceptor
    ''' <summary>
    ''' Domicilio starts as Nothing, and nothing here creates the nested t_Ubicacion, so callers
    ''' must assign one before setting its fields.
    ''' </summary>
    Public Property Domicilio() As wsCrypt4.zenlenex.CFD.t_Ubicacion
    Public Property rfc() As String
    Public Property nombre() As String
End Class

Public Class ComprobanteConcepto
    Public Property cantidad() As Decimal
    Public Property unidad() As String
    Public Property noIdentificacion() As String
    Public Property descripcion() As String
    Public Property valorUnitario() As Decimal
    Public Property importe() As Decimal
    ''' <summary>
    ''' Items is typed Object(), so nothing here restricts what its elements are, and readers must
    ''' test each element's type before using it.
    ''' </summary>
    Public Property Items() As Object()
End Class

Public Class ComprobanteConceptoCuentaPredial
    Public Property numero() As String
End Class

Public Class ComprobanteImpuestos
    Public Property Retenciones() As wsCrypt4.zenlenex.CFD.ComprobanteImpuestosRetencion()
    Public Property Traslados() As wsCrypt4.zenlenex.CFD.ComprobanteImpuestosTraslado()
    Public Property totalImpuestosRetenidos() As Decimal
    Public Property totalImpuestosTrasladados() As Decimal
    ''' <summary>
    ''' The Decimal totals default to 0, so these flags are the only way to tell an unset total from
    ''' a zero one. Setting a total never sets its flag, so both must be assigned together.
    ''' </summary>
    Public Property totalImpuestosRetenidosSpecified() As Boolean
    Public Property totalImpuestosTrasladadosSpecified() As Boolean
End Class

Public Class ComprobanteImpuestosRetencion
    Public Property impuesto() As wsCrypt4.zenlenex.CFD.ComprobanteImpuestosRetencionImpuesto
    Public Property importe() As Decimal
End Class

Public Class ComprobanteImpuestosTraslado
    Public Property impuesto() As wsCrypt4.zenlenex.CFD.ComprobanteImpuestosTrasladoImpuesto
    Public Property tasa() As Decimal
    Public Property importe() As Decimal
End Class

Public Class ComprobanteComplemento
    ''' <summary>
    ''' Any holds raw XML elements and starts as Nothing until a caller assigns an array.
    ''' </summary>
    Public Property Any() As System.Xml.XmlElement()
End Class

Public Class ComprobanteAddenda
    ''' <summary>
    ''' Any and innerText are independent properties, and nothing here keeps them consistent with
    ''' each other.
    ''' </summary>
    Public Property Any() As System.Xml.XmlElement()
    Public Property innerText() As String
End Class

Public Class ComprobanteEmisorRegimenFiscal
    Public Property Regimen As String
End Class
End Namespace
