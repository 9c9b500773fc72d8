Namespace zenlenex.CFD

    ''' <summary>
    ''' CopyProps pairs properties only by name. Names here that have no match on the other class
    ''' are left unset.
    ''' </summary>
    Public Class ComprobanteEmisor
        Public Property rfc As String
        Public Property nombre As String
        Public Property ExpedidoEn As t_Ubicacion
        Public Property DomicilioFiscal As t_UbicacionFiscal
        ''' <summary>
        ''' As an array, each element is created through its parameterless constructor and filled
        ''' recursively by CopyProps.
        ''' </summary>
        Public Property RegimenFiscal As ComprobanteEmisorRegimenFiscal()
    End Class

    Public Class t_UbicacionFiscal
        Public Property calle As String
        Public Property noExterior As String
        Public Property noInterior As String
        Public Property colonia As String
        Public Property localidad As String
        Public Property referencia As String
        Public Property municipio As String
        Public Property estado As String
        Public Property pais As String
        Public Property codigoPostal As String
    End Class

End Namespace
