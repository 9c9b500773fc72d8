' Stand-in for the stamping (timbrado) web service, for the tests and the example only: it is not
' the real service. It answers a sealed CFDI 3.x Comprobante with a TimbreFiscalDigital signed with
' the certificate and key of a .pfx, and anything else with a SOAP fault.
' Start: mono TimbradoStub.exe http://127.0.0.1:8085/ timbrado.pfx password
Imports System.Net
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml

Public Module TimbradoStub

    Sub Main(ByVal args As String())
        Start(args(0), New X509Certificate2(args(1), args(2)))
        Console.WriteLine("Timbrado stand-in listening on " & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Listens on prefix (such as http://127.0.0.1:8085/) in a background thread until the listener
    ''' it returns is stopped.
    ''' </summary>
    Public Function Start(ByVal prefix As String, ByVal certSAT As X509Certificate2) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add(prefix)
        listener.Start()
        Dim t As New Threading.Thread(Sub() Serve(listener, certSAT))
        t.IsBackground = True
        t.Start()
        Return listener
    End Function

    Private Sub Serve(ByVal listener As HttpListener, ByVal certSAT As X509Certificate2)
        While listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Dim body As String
            Try
                body = Timbrar(ctx.Request.InputStream, certSAT)
                ctx.Response.StatusCode = 200
            Catch ex As Exception
                body = "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" & System.Security.SecurityElement.Escape(ex.Message) & "</faultstring><detail /></soap:Fault>"
                ctx.Response.StatusCode = 500
            End Try
            Dim b() As Byte = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & body & "</soap:Body></soap:Envelope>")
            ctx.Response.ContentType = "text/xml; charset=utf-8"
            ctx.Response.OutputStream.Write(b, 0, b.Length)
            ctx.Response.Close()
        End While
    End Sub

    ''' <summary>
    ''' Reads the Documento of the SOAP request and gives the TimbreFiscalDigital element for it.
    ''' </summary>
    Private Function Timbrar(ByVal request As IO.Stream, ByVal certSAT As X509Certificate2) As String
        Dim soap As New XmlDocument
        soap.Load(request)
        Dim documento As XmlElement = soap.GetElementsByTagName("Documento", "http://www.buzonfiscal.com/ns/xsd/bf/RequestTimbraCFDI")(0)
        If documento Is Nothing Then Throw New ApplicationException("La solicitud no tiene Documento")
        Dim cfdi As New XmlDocument
        cfdi.Load(New IO.MemoryStream(Convert.FromBase64String(documento.GetAttribute("archivo"))))
        Dim root As XmlElement = cfdi.DocumentElement
        If root.LocalName <> "Comprobante" OrElse root.NamespaceURI <> "http://www.sat.gob.mx/cfd/3" OrElse Not root.GetAttribute("version").StartsWith("3.") OrElse root.GetAttribute("sello") = "" Then
            Throw New ApplicationException("El documento no es un CFDI 3.x sellado")
        End If
        Dim noCertificadoSAT As New StringBuilder
        For i As Integer = 0 To certSAT.SerialNumber.Length - 2 Step 2
            noCertificadoSAT.Append(ChrW(Convert.ToInt32(certSAT.SerialNumber.Substring(i, 2), 16)))
        Next
        Dim valores() As String = {"1.0", Guid.NewGuid().ToString().ToUpper(), Now.ToString("yyyy-MM-ddTHH:mm:ss"), root.GetAttribute("sello"), noCertificadoSAT.ToString}
        Dim cadena As String = "||" & String.Join("|", valores) & "||"
        Dim selloSAT As String = Convert.ToBase64String(certSAT.GetRSAPrivateKey().SignData(Encoding.UTF8.GetBytes(cadena), HashAlgorithmName.SHA1, RSASignaturePadding.Pkcs1))
        Return String.Format("<tfd:TimbreFiscalDigital xmlns:tfd=""http://www.sat.gob.mx/TimbreFiscalDigital"" version=""{0}"" UUID=""{1}"" FechaTimbrado=""{2}"" selloCFD=""{3}"" noCertificadoSAT=""{4}"" selloSAT=""{5}"" />", valores(0), valores(1), valores(2), valores(3), valores(4), selloSAT)
    End Function

End Module
