' The invoicing program's part, as a COM client calls wsCrypt4BL: takes in the certificate, key and
' password, checks them, builds a comprobante and prints its sealed XML, stamped when a stamping
' address, a .pfx and its password are given.
Imports wsCrypt4.zenlenex.CFD

''' <summary>
''' Builds a sample comprobante from the command line and prints its sealed XML, stamping it as well
''' when eight arguments are given. The .cer, .key and password go to CertificadoUpdate together
''' with cert, pk and pw, and those same variables are then passed to CheckCertificado and
''' CFDGenerar. Each concept, traslado, retención and régimen list is first sized by its Set call,
''' then filled by Add at indexes 0 to count−1.
''' </summary>
Module Example

    Sub Main(ByVal args As String())
        ' Five arguments only seal; arguments six to eight are the stamping URL, the .pfx file and
        ' its password.
        If args.Length <> 5 And args.Length <> 8 Then
            Console.WriteLine("Uso: Example.exe archivo.cer archivo.key contraseña RFC versión [URL-timbrado archivo.pfx contraseña-pfx]")
            Return
        End If
        Dim oBL As New wsCrypt4.wsCrypt4BL
        Dim cert As String = "", pk As String = "", pw As String = ""
        oBL.CertificadoUpdate(args(3), IO.File.ReadAllBytes(args(0)), IO.File.ReadAllBytes(args(1)), args(2), cert, pk, pw)
        Dim oCert As wsCrypt4.CCertificado = oBL.CheckCertificado("EMPRESA DE EJEMPLO", args(3), cert, pk, pw)
        Console.WriteLine("Status: " & oCert.Status & " " & oCert.StatusText)
        Console.WriteLine("SerialNumber: " & oCert.SerialNumber)
        Console.WriteLine("NotAfter: " & oCert.NotAfter)

        Dim oCFD As New Comprobante
        oCFD.version = args(4)
        oCFD.serie = "A" : oCFD.folio = "1"
        Dim ahora As Date = Now
        ' Rebuilt from its parts so that fractions of a second are dropped and fecha carries whole
        ' seconds.
        oCFD.fecha = New Date(ahora.Year, ahora.Month, ahora.Day, ahora.Hour, ahora.Minute, ahora.Second)
        oCFD.formaDePago = "PAGO EN UNA SOLA EXHIBICION" : oCFD.metodoDePago = "EFECTIVO"
        oCFD.tipoDeComprobante = ComprobanteTipoDeComprobante.ingreso
        oCFD.noAprobacion = "1" : oCFD.anoAprobacion = Now.Year.ToString
        oCFD.LugarExpedicion = "MEXICO, DF" : oCFD.Moneda = "MXN"
        ' 300 = 200 + 4 × 25 from the two concepts, and 318 = 300 + 48 IVA (16% of 300) − 30 ISR
        ' withheld.
        oCFD.subTotal = 300D : oCFD.total = 318D
        oCFD.Emisor = New ComprobanteEmisor With {.rfc = args(3), .nombre = "EMPRESA DE EJEMPLO"}
        oCFD.Emisor.DomicilioFiscal = New t_UbicacionFiscal With {.calle = "REFORMA", .municipio = "CUAUHTEMOC", .estado = "DF", .pais = "MEXICO", .codigoPostal = "06600"}
        oCFD.Receptor = New ComprobanteReceptor With {.rfc = "XAXX010101000", .nombre = "PUBLICO EN GENERAL"}
        oBL.cfdConceptosSet(2, oCFD)
        oBL.cfdConceptosAdd(0, New ComprobanteConcepto With {.cantidad = 1D, .unidad = "SERVICIO", .descripcion = "Consultoria", .valorUnitario = 200D, .importe = 200D}, oCFD)
        oBL.cfdConceptosAdd(1, New ComprobanteConcepto With {.cantidad = 4D, .unidad = "PIEZA", .descripcion = "Manual", .valorUnitario = 25D, .importe = 100D}, oCFD)
        oBL.cfdImpuestosSet(oCFD)
        oBL.cfdImpTrasladosSet(1, oCFD)
        oBL.cfdImpTrasladosAdd(0, New ComprobanteImpuestosTraslado With {.impuesto = ComprobanteImpuestosTrasladoImpuesto.IVA, .tasa = 16D, .importe = 48D}, oCFD)
        oBL.cfdImpRetencionesSet(1, oCFD)
        oBL.cfdImpRetencionesAdd(0, New ComprobanteImpuestosRetencion With {.impuesto = ComprobanteImpuestosRetencionImpuesto.ISR, .importe = 30D}, oCFD)
        oCFD.Impuestos.totalImpuestosTrasladados = 48D : oCFD.Impuestos.totalImpuestosTrasladadosSpecified = True
        oCFD.Impuestos.totalImpuestosRetenidos = 30D : oCFD.Impuestos.totalImpuestosRetenidosSpecified = True
        ' Only versions 2.2 and 3.2 get a RegimenFiscal entry.
        If args(4) = "2.2" Or args(4) = "3.2" Then
            oBL.cfdRegimenFiscalSet(1, oCFD)
            oBL.cfdRegimenFiscalAdd(0, New ComprobanteEmisorRegimenFiscal With {.Regimen = "REGIMEN GENERAL DE LEY"}, oCFD)
        End If

        If args.Length = 5 Then
            ' Provider 0 with empty stamping URL and .pfx values.
            Console.WriteLine(oBL.CFDGenerar(0, "", cert, pk, pw, oCFD, "", "", ""))
        Else
            Dim tfCert As String = "", tfPw As String = ""
            ' tfCert and tfPw are given here and then passed unchanged to TFCertText and
            ' CFDGenerar.
            oBL.TFChkCert(IO.File.ReadAllBytes(args(6)), args(7), tfCert, tfPw)
            Console.WriteLine(oBL.TFCertText(tfCert, tfPw))
            ' Provider 1 uses args(5) as the stamping URL with the .pfx values from TFChkCert.
            Console.WriteLine(oBL.CFDGenerar(1, "", cert, pk, pw, oCFD, args(5), tfCert, tfPw))
        End If
    End Sub

End Module
