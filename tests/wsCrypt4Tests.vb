' xUnit tests for wsCrypt4BL that read their certificates, keys, .pfx and schema from the data
' folder and drive the whole path: CertificadoUpdate and TFChkCert turn the files into the stored
' strings, and CheckCertificado and TFCertText read them back. NuevoCFD builds a comprobante
' through the cfd...Set/Add calls, and Generar seals it. The last tests stamp it against
' TimbradoStub on a free loopback port and convert between Comprobante and each version's object.
' Each test builds its own comprobante, so no test depends on another's changes.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports wsCrypt4.zenlenex.CFD
Imports Xunit

Public Class wsCrypt4Tests

    ''' <summary>
    ''' xUnit makes a new class instance for each test, so each test gets its own BL.
    ''' </summary>
    Private ReadOnly BL As New wsCrypt4BL

    Private Shared Function Data(ByVal name As String) As Byte()
        ' Files come from a data folder beside the test assembly, so sat.cer, sat.key, otro.key,
        ' expirado.cer, timbrado.pfx and comprobante.xsd must be copied there.
        Return File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name))
    End Function

    Private Sub Credenciales(ByRef cert As String, ByRef pk As String, ByRef pw As String, Optional ByVal cer As String = "sat.cer")
        ' The lower-case RFC must be accepted, since a different RFC makes the same call throw in
        ' the CertificadoUpdate test.
        BL.CertificadoUpdate("aaa010101aaa", Data(cer), Data("sat.key"), "12345678a", cert, pk, pw)
    End Sub

    ''' <summary>A comprobante built with the cfd...Set/Add calls, as the invoicing program does.</summary>
    Private Function NuevoCFD(ByVal version As String) As Comprobante
        Dim o As New Comprobante
        o.version = version
        ' A fixed date keeps the cadena original the same on every run, as the cadena test
        ' expects.
        o.serie = "A" : o.folio = "125" : o.fecha = New Date(2012, 3, 1, 10, 30, 0)
        o.formaDePago = "PAGO EN UNA SOLA EXHIBICION" : o.metodoDePago = "EFECTIVO"
        o.tipoDeComprobante = ComprobanteTipoDeComprobante.egreso
        ' The totals follow the pieces below: 150 + 50 gives the subtotal 200, and 200 + 32
        ' trasladado - 16 retenido gives 216.
        o.subTotal = 200D : o.total = 216D : o.noAprobacion = "49" : o.anoAprobacion = "2012"
        o.LugarExpedicion = "MEXICO, DF" : o.Moneda = "MXN"
        o.Emisor = New ComprobanteEmisor With {.rfc = "AAA010101AAA", .nombre = "EMPRESA DE PRUEBA SA DE CV",
            .DomicilioFiscal = New t_UbicacionFiscal With {.calle = "REFORMA", .municipio = "CUAUHTEMOC", .estado = "DF", .pais = "MEXICO", .codigoPostal = "06600"}}
        o.Receptor = New ComprobanteReceptor With {.rfc = "XAXX010101000", .nombre = "PUBLICO EN GENERAL"}
        BL.cfdConceptosSet(2, o)
        ' The extra spaces check that the cadena trims the value and makes each run of spaces one:
        ' "Servicio de prueba".
        BL.cfdConceptosAdd(0, New ComprobanteConcepto With {.cantidad = 1D, .unidad = "PIEZA", .descripcion = "  Servicio   de prueba ", .valorUnitario = 150D, .importe = 150D}, o)
        BL.cfdConceptosAdd(1, New ComprobanteConcepto With {.cantidad = 2D, .unidad = "PIEZA", .descripcion = "Tornillo", .valorUnitario = 25D, .importe = 50D}, o)
        BL.cfdRegimenFiscalSet(1, o)
        BL.cfdRegimenFiscalAdd(0, New ComprobanteEmisorRegimenFiscal With {.Regimen = "REGIMEN GENERAL"}, o)
        BL.cfdImpuestosSet(o)
        BL.cfdImpTrasladosSet(1, o)
        BL.cfdImpTrasladosAdd(0, New ComprobanteImpuestosTraslado With {.impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS, .tasa = 16D, .importe = 32D}, o)
        BL.cfdImpRetencionesSet(1, o)
        BL.cfdImpRetencionesAdd(0, New ComprobanteImpuestosRetencion With {.impuesto = ComprobanteImpuestosRetencionImpuesto.IVA, .importe = 16D}, o)
        ' Only the trasladados total is marked Specified, so the retenidos total is left out of
        ' the XML.
        o.Impuestos.totalImpuestosTrasladados = 32D : o.Impuestos.totalImpuestosTrasladadosSpecified = True
        Return o
    End Function

    Private Function Generar(ByVal o As Comprobante, Optional ByVal XSDpath As String = "") As String
        Dim cert As String = Nothing, pk As String = Nothing, pw As String = Nothing
        Credenciales(cert, pk, pw)
        ' Provider 0 with no stamping address or .pfx only seals; it does not stamp.
        Return BL.CFDGenerar(0, XSDpath, cert, pk, pw, o, "", "", "")
    End Function

    <Fact> Public Sub EncryptDecrypt_GiveTheTextBack_AndAWrongKeyThrows()
        Dim s As String = BL.Encrypt("clave", "Razón social ñ | 123")
        Assert.Equal("Razón social ñ | 123", BL.Decrypt("clave", s))
        ' An empty text must come back as an empty string after the round trip.
        Assert.Equal("", BL.Decrypt("clave", BL.Encrypt("clave", "")))
        Assert.ThrowsAny(Of Exception)(Function() BL.Decrypt("otra clave", s))
        ' Text that Encrypt did not produce must throw rather than return garbage.
        Assert.ThrowsAny(Of Exception)(Function() BL.Decrypt("clave", "bm8gY2lmcmFkbw=="))
    End Sub

    <Fact> Public Sub CertificadoUpdate_GoodFilesGiveThreeStrings_EachFaultThrowsItsOwn()
        Dim cert As String = Nothing, pk As String = Nothing, pw As String = Nothing
        Credenciales(cert, pk, pw)
        Assert.True(cert.Length > 0 AndAlso pk.Length > 0 AndAlso pw.Length > 0)
        ' Each row gives an RFC, a .cer, a .key, a password and the start of the message expected.
        ' The last row passes the schema file as a certificate.
        Dim casos = {({"AAA010101AAA", "sat.cer", "sat.key", "malaclave", "Archivo .key no es valido"}),
                     ({"AAA010101AAA", "sat.cer", "otro.key", "12345678a", "La llave publica del certificado no concuerda"}),
                     ({"BBB010101BBB", "sat.cer", "sat.key", "12345678a", "El RFC del certificado no coincide"}),
                     ({"AAA010101AAA", "comprobante.xsd", "sat.key", "12345678a", "Archivo .cer no es valido."})}
        For Each c In casos
            Dim ex = Assert.Throws(Of ApplicationException)(Sub() BL.CertificadoUpdate(c(0), Data(c(1)), Data(c(2)), c(3), cert, pk, pw))
            Assert.StartsWith(c(4), ex.Message)
            ' cert, pk and pw still hold good values from Credenciales, so this proves each
            ' failure also clears all three outputs.
            Assert.Equal("", cert & pk & pw)
        Next
    End Sub

    <Fact> Public Sub CheckCertificado_ReadsTheCertificate_AndGivesEachStatus()
        Dim cert As String = Nothing, pk As String = Nothing, pw As String = Nothing
        Credenciales(cert, pk, pw)
        Dim oCert As CCertificado = BL.CheckCertificado("EMPRESA", "AAA010101AAA", cert, pk, pw)
        Dim x509 As New X509Certificate2(Data("sat.cer"))
        Assert.Equal(0, oCert.Status)
        Assert.Equal("30001000000300023708", oCert.SerialNumber)
        Assert.Equal(x509.NotBefore, oCert.NotBefore)
        Assert.Equal(x509.NotAfter, oCert.NotAfter)
        ' Subject is an array of alternating attribute names and values.
        Assert.Equal({"CN", "EMPRESA DE PRUEBA SA DE CV", "OID.2.5.4.45", "AAA010101AAA / HEGT7610034S2"}, oCert.Subject)
        ' The test certificate's issuer and subject are the same, so both arrays must match.
        Assert.Equal(oCert.Subject, oCert.Issuer)
        Dim tfCert As String = Nothing, tfPw As String = Nothing
        BL.TFChkCert(Data("timbrado.pfx"), "tfpass", tfCert, tfPw)
        ' A password that decrypts but does not open the key gives 3; the .pfx password string
        ' serves for that.
        Assert.Equal(3, BL.CheckCertificado("EMPRESA", "AAA010101AAA", cert, pk, tfPw).Status)
        Assert.Equal(5, BL.CheckCertificado("", "AAA010101AAA", cert, pk, pw).Status)
        Assert.Equal(4, BL.CheckCertificado("EMPRESA", "AAA010101AAA", "", pk, pw).Status)
        ' Text that is not one of the stored encrypted strings gives status 2, while an empty
        ' certificate gives 4.
        Assert.Equal(2, BL.CheckCertificado("EMPRESA", "AAA010101AAA", "no cifrado", pk, pw).Status)
        Credenciales(cert, pk, pw, "expirado.cer")
        oCert = BL.CheckCertificado("EMPRESA", "AAA010101AAA", cert, pk, pw)
        Assert.Equal(6, oCert.Status)
        Assert.Equal("El certifiado ha expirado.", oCert.StatusText)
        ' The texts are compared exactly, trailing space included.
        Dim textos = {"", "En Proceso de Validacion", "Certificado no es valido", "Llave privada o contraseña de llave privada no son validos ", "No ha sido proporcionado", "Falta Información de Razon Social"}
        For i As Integer = 0 To 5
            ' Setting Status changes StatusText, so the text follows the code rather than being
            ' stored apart.
            oCert.Status = i
            Assert.Equal(textos(i), oCert.StatusText)
        Next
    End Sub

    <Fact> Public Sub TFChkCert_TakesThePfx_TFCertTextShowsIt()
        Dim tfCert As String = Nothing, tfPw As String = Nothing
        ' A wrong .pfx password throws and leaves both outputs empty.
        Assert.Throws(Of ApplicationException)(Sub() BL.TFChkCert(Data("timbrado.pfx"), "mala", tfCert, tfPw))
        Assert.Equal("", tfCert & tfPw)
        BL.TFChkCert(Data("timbrado.pfx"), "tfpass", tfCert, tfPw)
        Dim s As String = BL.TFCertText(tfCert, tfPw)
        ' Each label is followed by a new line and then the value.
        Assert.Contains("Emitido para (Subject): " & vbNewLine & "CN=OTRA EMPRESA", s)
        Assert.Contains("Emitido por (Issuer): " & vbNewLine & "CN=OTRA EMPRESA", s)
        Assert.Contains("Número de Serie: 3330303031303030303030333030303233373039", s)
        Assert.Contains("Válido de: ", s)
        ' Empty inputs give empty text rather than an exception.
        Assert.Equal("", BL.TFCertText("", ""))
    End Sub

    <Fact> Public Sub Builder_PutsThePiecesInTheComprobante()
        Dim o As Comprobante = NuevoCFD("3.2")
        ' With two conceptos, index 2 is past the end, and -1 is below it; both Adds are ignored,
        ' and the counts checked below stay the same.
        BL.cfdConceptosAdd(2, New ComprobanteConcepto, o)
        BL.cfdImpTrasladosAdd(-1, New ComprobanteImpuestosTraslado, o)
        Assert.Equal("Tornillo", BL.cfdConceptosGet(1, o).descripcion)
        Assert.Equal(2, o.Conceptos.Length)
        Assert.Equal("REGIMEN GENERAL", o.Emisor.RegimenFiscal(0).Regimen)
        Assert.Equal(ComprobanteImpuestosTrasladoImpuesto.IEPS, o.Impuestos.Traslados.Single().impuesto)
        Assert.Equal(16D, o.Impuestos.Retenciones.Single().importe)
        ' Get past the end throws with the index and the array length in the message.
        Assert.Equal("No Object: 2 / 2", Assert.Throws(Of ApplicationException)(Function() BL.cfdConceptosGet(2, o)).Message)
    End Sub

    ''' <summary>
    ''' The 2.x versions must land in the cfd/2 namespace, and the 3.x versions in cfd/3.
    ''' </summary>
    <Theory, InlineData("2.0", "cfd/2"), InlineData("2.2", "cfd/2"), InlineData("3.0", "cfd/3"), InlineData("3.2", "cfd/3")>
    Public Sub CFDGenerar_GivesSealedXmlOfTheVersion(ByVal version As String, ByVal ns As String)
        Dim o As Comprobante = NuevoCFD(version)
        Dim xml As String = Generar(o)
        Assert.StartsWith("<?xml version=""1.0"" encoding=""utf-8""?>", xml)
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(xml)
        Dim root As Xml.XmlElement = doc.DocumentElement
        Assert.Equal("http://www.sat.gob.mx/" & ns, root.NamespaceURI)
        Assert.Equal(version, root.GetAttribute("version"))
        Assert.Equal("30001000000300023708", root.GetAttribute("noCertificado"))
        Assert.Equal(Convert.ToBase64String(Data("sat.cer")), root.GetAttribute("certificado"))
        Dim rsa = New X509Certificate2(Data("sat.cer")).GetRSAPublicKey()
        ' o.Cadena is read back from the caller's object, so CFDGenerar must leave the cadena
        ' there, and the seal must verify as SHA-1 PKCS#1 over its UTF-8 bytes with the
        ' certificate's public key.
        Assert.True(rsa.VerifyData(Text.Encoding.UTF8.GetBytes(o.Cadena), Convert.FromBase64String(root.GetAttribute("sello")), HashAlgorithmName.SHA1, RSASignaturePadding.Pkcs1))
        Dim leido As New Comprobante
        ' Reading the sealed XML back must give the same fields, including the fecha and enum
        ' values.
        leido.SetFromCFDbase(xml)
        Assert.Equal(version, leido.version)
        Assert.Equal(o.sello, leido.sello)
        Assert.Equal(New Date(2012, 3, 1, 10, 30, 0), leido.fecha)
        Assert.Equal(ComprobanteTipoDeComprobante.egreso, leido.tipoDeComprobante)
        Assert.Equal("Tornillo", leido.Conceptos(1).descripcion)
        Assert.Equal(ComprobanteImpuestosRetencionImpuesto.IVA, leido.Impuestos.Retenciones(0).impuesto)
    End Sub

    <Fact> Public Sub Cadena_TakesAttributesInOrder_LeavesOutSealAndAddenda()
        Dim o As Comprobante = NuevoCFD("3.2")
        Dim addenda As New Xml.XmlDocument
        addenda.LoadXml("<Pedido numero=""PED-77"" />")
        o.Addenda = New ComprobanteAddenda With {.Any = {addenda.DocumentElement}}
        Generar(o)
        ' Values come in the order the serializer writes the attributes, not alphabetically, and
        ' the root's noCertificado is skipped.
        Assert.StartsWith("||3.2|A|125|2012-03-01T10:30:00|PAGO EN UNA SOLA EXHIBICION|200|0|MXN|216|egreso|EFECTIVO|MEXICO, DF|AAA010101AAA|", o.Cadena)
        Assert.Contains("|1|PIEZA|Servicio de prueba|150|150|", o.Cadena)
        ' The retención's attributes come before the traslado's because Retenciones comes first in
        ' document order.
        Assert.EndsWith("|IVA|16|IEPS|16|32||", o.Cadena)
        Assert.DoesNotContain("30001000000300023708", o.Cadena)
        ' The addenda's attribute is left out because everything under Addenda is skipped.
        Assert.DoesNotContain("PED-77", o.Cadena)
    End Sub

    <Fact> Public Sub CFDGenerar_ValidatesAgainstTheSchema()
        Dim xsd As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "comprobante.xsd")
        ' With a schema path the XML is read through a validating reader.
        Assert.Contains("folio=""125""", Generar(NuevoCFD("3.2"), xsd))
        Dim o As Comprobante = NuevoCFD("3.2")
        o.folio = "A-125"
        ' The validation handler throws an ApplicationException carrying the schema message, which
        ' names the attribute that failed.
        Assert.Contains("folio", Assert.Throws(Of ApplicationException)(Function() Generar(o, xsd)).Message)
    End Sub

    <Fact> Public Sub CFDGenerar_HasACFDIStamped_AndARefusalThrows()
        Dim port As Integer
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        ' Binding to port 0 gets a free port from the system, which is released for the listener
        ' to take.
        probe.Start() : port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port : probe.Stop()
        Dim url As String = "http://127.0.0.1:" & port & "/"
        Dim listener = TimbradoStub.TimbradoStub.Start(url, New X509Certificate2(Data("timbrado.pfx"), "tfpass"))
        Try
            Dim cert As String = Nothing, pk As String = Nothing, pw As String = Nothing, tfCert As String = Nothing, tfPw As String = Nothing
            Credenciales(cert, pk, pw)
            BL.TFChkCert(Data("timbrado.pfx"), "tfpass", tfCert, tfPw)
            Dim o As Comprobante = NuevoCFD("3.2")
            Dim doc As New Xml.XmlDocument
            ' Provider 1 sends the sealed 3.2 XML to the listener and adds the answer under
            ' Complemento.
            doc.LoadXml(BL.CFDGenerar(1, "", cert, pk, pw, o, url, tfCert, tfPw))
            Dim tfd = CType(doc.GetElementsByTagName("TimbreFiscalDigital", "http://www.sat.gob.mx/TimbreFiscalDigital")(0), Xml.XmlElement)
            Assert.Equal("Complemento", tfd.ParentNode.LocalName)
            Assert.Equal(o.sello, tfd.GetAttribute("selloCFD"))
            ' The UUID is a Guid written with hyphens, 36 characters.
            Assert.Equal(36, tfd.GetAttribute("UUID").Length)
            ' A 2.2 document is in the cfd/2 namespace, so the service answers with a SOAP fault,
            ' whose text reaches the caller in the exception. ThrowsAny is used because the client
            ' library chooses the exception type.
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() BL.CFDGenerar(1, "", cert, pk, pw, NuevoCFD("2.2"), url, tfCert, tfPw))
            Assert.Contains("no es un CFDI 3.x sellado", ex.Message)
        Finally
            ' Stopping the listener makes GetContext fail, which ends the serving thread's loop.
            listener.Stop()
        End Try
    End Sub

    <Theory, InlineData("2.0", GetType(zenlenex.CFDv2.Comprobante)), InlineData("2.2", GetType(zenlenex.CFDv22.Comprobante)),
     InlineData("3.0", GetType(zenlenex.CFDv3.Comprobante)), InlineData("3.2", GetType(zenlenex.CFDv32.Comprobante))>
    Public Sub GetCFDbase_GivesTheVersionsObject(ByVal version As String, ByVal tipo As Type)
        Dim o As Comprobante = NuevoCFD(version)
        ' GetCFDbase returns an Object, so the member calls below are late-bound against the
        ' version's own type.
        Dim v As Object = o.GetCFDbase()
        Assert.IsType(tipo, v)
        Assert.Equal(o.xsiSchemaLocation, v.xsiSchemaLocation)
        Assert.Equal("EMPRESA DE PRUEBA SA DE CV", v.Emisor.nombre)
        Assert.Equal("egreso", v.tipoDeComprobante.ToString())
        Assert.Equal("IEPS", v.Impuestos.Traslados(0).impuesto.ToString())
        Dim sw As New StringWriter
        Call New Xml.Serialization.XmlSerializer(tipo).Serialize(sw, v)
        ' noAprobacion must appear only in the 2.x forms, and Regimen only in 2.2 and 3.2.
        Assert.Equal(version.StartsWith("2"), sw.ToString().Contains("noAprobacion=""49"""))
        Assert.Equal(version.EndsWith("2"), sw.ToString().Contains("Regimen=""REGIMEN GENERAL"""))
    End Sub

    <Fact> Public Sub SetFromCFDbase_LeavesItUnchangedForOtherText()
        Dim o As New Comprobante With {.folio = "9"}
        ' Both calls must be ignored: the first has the wrong root element, and the second has the
        ' right element but a version that is neither 2.x nor 3.x.
        o.SetFromCFDbase("<Factura folio=""1"" version=""3.2"" />")
        o.SetFromCFDbase("<Comprobante xmlns=""http://www.sat.gob.mx/cfd/3"" version=""1.0"" folio=""1"" />")
        Assert.Equal("9", o.folio)
        Assert.Equal("", o.version)
    End Sub

End Class
