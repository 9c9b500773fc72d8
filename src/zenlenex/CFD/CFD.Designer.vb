Imports Microsoft.VisualBasic
Imports System
Imports System.Xml.Serialization

Namespace zenlenex.CFD

''' <remarks/>
Public Enum ComprobanteImpuestosRetencionImpuesto

    '''<remarks/>
    ISR

    '''<remarks/>
    IVA
End Enum

''' <remarks/>
Public Enum ComprobanteImpuestosTrasladoImpuesto

    '''<remarks/>
    IVA

    '''<remarks/>
    IEPS
End Enum

''' <remarks/>
Public Enum ComprobanteTipoDeComprobante

    '''<remarks/>
    ingreso

    '''<remarks/>
    egreso

    '''<remarks/>
    traslado
End Enum

End Namespace
