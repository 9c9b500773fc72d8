Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Exposes certificate handling and invoice generation to COM callers, and passes encryption and
''' XML building on to zenlenex.CFD.CFDBL. Certificate and key files enter through CertificadoUpdate
''' or TFChkCert, which check them and return copies encrypted under dataPassword. CheckCertificado,
''' TFCertText and CFDGenerar later decrypt those strings with the same constant. A caller builds a
''' Comprobante by calling each ...Set method to size an array and then the matching ...Add method
''' to fill its slots, before handing the object to CFDGenerar. No state is kept between calls;
''' dataPassword is the only value all methods share.
''' </summary>
<ComClass(wsCrypt4BL.ClassId, wsCrypt4BL.InterfaceId, wsCrypt4BL.EventsId)> _
Public Class wsCrypt4BL

    ''' <summary>
    ''' ComClass takes these three GUIDs as the class, interface and events identifiers, so changing
    ''' one changes the COM identity that registered clients bind to.
    ''' </summary>
    Public Const ClassId As String = "3d67ee52-d17c-4d28-b88f-57f1b04bdbb3"

    Public Const InterfaceId As String = "8ee73431-cd87-42aa-85c9-8badae4b822e"

    Public Const EventsId As String = "2c0c2b4d-bf1e-4a10-8080-922e1b02ed71"


    ''' <summary>
    ''' CertificadoUpdate and TFChkCert encrypt under this key, and the other methods decrypt with
    ''' it, so both sides must keep the same value for stored strings to be readable.
    ''' </summary>
    Friend Const dataPassword As String = "DATA_PASSWORD_PLACEHOLDER"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Pass-through to the shared CFDBL routine, which lets a COM caller supply its own key rather
    ''' than dataPassword.
    ''' </summary>
    Public Function Encrypt(ByVal strKey As String, ByVal strData As String) As String

        Return zenlenex.CFD.CFDBL.Encrypt(strKey, strData)

    End Function

    Public Function Decrypt(ByVal strKey As String, ByVal strData As String) As String

        Return zenlenex.CFD.CFDBL.Decrypt(strKey, strData)


    End Function

    Public Function CFDGenerar(ByVal ProveedorCFD As Integer, ByVal XSDpath As String, ByVal certB64encrypted As String, ByVal pkB64encrypted As String, ByVal PKPasswordB64encrypted As String, ByVal oCFD As zenlenex.CFD.Comprobante, ByVal TimbreFiscalURL As String, ByVal TimbreFiscalCertB64encrypted As String, ByVal TimbreFiscalCertPasswordB64encrypted As String) As String

        Dim CFDXMLstring As String
        Dim oBL As New zenlenex.CFD.CFDBL
        oBL.TimbreFiscalURL = TimbreFiscalURL
        oBL.TimbreFiscalCertB64encrypted = TimbreFiscalCertB64encrypted
        oBL.TimbreFiscalCertPasswordB64encrypted = TimbreFiscalCertPasswordB64encrypted
        Dim oCert As CCertificado
        ' The certificate is decoded here so that its serial number and base64 text can be written
        ' into the Comprobante before generation; Status is not consulted at this point.
        oCert = CheckCertificado(oCFD.Emisor.nombre, oCFD.Emisor.rfc, certB64encrypted, pkB64encrypted, PKPasswordB64encrypted)
        'hasta que se redeserialize actualizo los datos de certificado
        oCFD.noCertificado = oCert.SerialNumber
        oCFD.certificado = oCert.certB64
        CFDXMLstring = oBL.CFDGenerar(ProveedorCFD, XSDpath, certB64encrypted, pkB64encrypted, PKPasswordB64encrypted, oCFD)
        ' The generated declaration is rewritten from utf-16 to utf-8, and surrounding whitespace
        ' is trimmed from the returned text.
        CFDXMLstring = CFDXMLstring.Replace("encoding=""utf-16""", "encoding=""utf-8""").Trim
        Return CFDXMLstring
    End Function

    Public Sub CertificadoUpdate(ByVal EmpresaRFC As String, ByRef CertFileContent As Byte(), ByRef PKFileContent As Byte(), ByVal PKPassword As String, ByRef certB64encrypted As String, ByRef pkB64encrypted As String, ByRef PKPasswordB64encrypted As String)

        ' The ByRef outputs are cleared first, so any exception thrown below leaves the caller
        ' holding empty strings rather than stale values.
        certB64encrypted = ""
        pkB64encrypted = ""
        PKPasswordB64encrypted = ""
        Dim certX509 As X509Certificates.X509Certificate2
        Dim SecurePassword As New Security.SecureString
        Dim PrivateKey As System.Security.Cryptography.RSACryptoServiceProvider
        For Each c As Char In PKPassword
            SecurePassword.AppendChar(c)
        Next

        Dim oBL As New zenlenex.CFD.CFDBL
        ' The key is decoded with the plain password copied into a SecureString; Nothing means the
        ' .key data or the password was rejected.
        PrivateKey = oBL.DecodeEncryptedPrivateKeyInfo(PKFileContent, SecurePassword)
        If IsNothing(PrivateKey) Then Throw New ApplicationException("Archivo .key no es valido ó la constraseña es incorrecta")
        Try
            certX509 = New X509Certificates.X509Certificate2(CertFileContent)
        Catch ex As Exception
            Throw New ApplicationException("Archivo .cer no es valido.", ex)
        End Try
        Try
            ' The public part of the decoded key is compared with the certificate's public key, and
            ' a key that does not belong to this certificate throws here.
            If PrivateKey.ToXmlString(False) <> certX509.PublicKey.Key.ToXmlString(False) Then Throw New CryptographicException()
        Catch ex As Exception
            Throw New ApplicationException("La llave publica del certificado no concuerda con el valor especificado.", ex)
        End Try
        'todo listo, actualizo los campos
        Dim SEPARATOR As String() = New String(0) {Environment.NewLine}
        Dim NuevoNombre() As String
        ' The subject is decoded one attribute per line without quotes, and each line is then
        ' split at '=' into a name and a value.
        NuevoNombre = certX509.SubjectName.Decode(X509Certificates.X500DistinguishedNameFlags.DoNotUseQuotes Or X509Certificates.X500DistinguishedNameFlags.UseNewLines).Split(SEPARATOR, StringSplitOptions.RemoveEmptyEntries)
        For Each strOIDvalue As String In NuevoNombre
            Dim OIDValues() As String = strOIDvalue.Split(New Char() {"="c})
            If OIDValues(0) = "OID.2.5.4.45" Then
                If OIDValues(1).Contains(EmpresaRFC.ToUpper()) = False Then Throw New ApplicationException("El RFC del certificado no coincide con el RFC de la empresa .")
                Exit For 'ya no checo
            End If
        Next
        certB64encrypted = zenlenex.CFD.CFDBL.Encrypt(dataPassword, Convert.ToBase64String(CertFileContent))
        pkB64encrypted = zenlenex.CFD.CFDBL.Encrypt(dataPassword, Convert.ToBase64String(PKFileContent))
        PKPasswordB64encrypted = zenlenex.CFD.CFDBL.Encrypt(dataPassword, PKPassword)

    End Sub

    Public Function CheckCertificado(ByVal RazonSocial As String, ByVal RFC As String, ByVal certB64encrypted As String, ByVal pkB64encrypted As String, ByVal PKPasswordB64encrypted As String) As CCertificado

        ' The expiry test compares today's date at midnight with NotAfter. For example, with
        ' NotAfter at 10 Jan 14:00 the certificate counts as expired only from 11 Jan.
        Dim Today As DateTime = Now()
        Dim res As New CCertificado
        Try

            ' Status codes set below: 5 means empty name or RFC, 4 means an empty decrypted
            ' certificate, 0 means good, 6 means expired, 3 means the key did not decode and 2
            ' means any exception.
            If RazonSocial.Length = 0 Or RFC.Length = 0 Then
                res.Status = 5
                Return res
            End If

            Dim certB64 As String
            certB64 = zenlenex.CFD.CFDBL.Decrypt(dataPassword, certB64encrypted)
            If certB64.Length = 0 Then
                res.Status = 4
                Return res
            Else
                res.Status = 0
                res.certB64 = certB64
            End If
            Dim certB8(), pkB8() As Byte
            certB8 = Convert.FromBase64String(certB64)
            Dim certX509 As X509Certificates.X509Certificate2
            certX509 = New X509Certificates.X509Certificate2(certB8)
            ' SerialNumber stores the Hex2ASCII result rather than the raw hex serial; CFDGenerar
            ' copies it into noCertificado.
            res.SerialNumber = zenlenex.CFD.CFDBL.Hex2ASCII(certX509.SerialNumber)
            res.NotBefore = certX509.NotBefore
            res.NotAfter = certX509.NotAfter
            If Today.Date > certX509.NotAfter Then res.Status = 6
            'Checando PK
            Dim PK64, PKPassword As String
            PK64 = zenlenex.CFD.CFDBL.Decrypt(dataPassword, pkB64encrypted)
            PKPassword = zenlenex.CFD.CFDBL.Decrypt(dataPassword, PKPasswordB64encrypted)
            pkB8 = Convert.FromBase64String(PK64)
            Dim SecurePassword As New Security.SecureString
            For Each c As Char In PKPassword
                SecurePassword.AppendChar(c)
            Next
            Dim PrivateKey As System.Security.Cryptography.RSACryptoServiceProvider
            Dim oBL As New zenlenex.CFD.CFDBL
            PrivateKey = oBL.DecodeEncryptedPrivateKeyInfo(pkB8, SecurePassword)
            ' This check comes after the expiry check, so a certificate that is both expired and
            ' has an unreadable key ends with status 3, not 6.
            If IsNothing(PrivateKey) Then res.Status = 3
            'checo los datos
            Dim SEPARATOR As String() = New String(0) {Environment.NewLine}
            Dim NuevoNombre() As String
            NuevoNombre = certX509.IssuerName.Decode(X509Certificates.X500DistinguishedNameFlags.DoNotUseQuotes Or X509Certificates.X500DistinguishedNameFlags.UseNewLines).Split(SEPARATOR, StringSplitOptions.RemoveEmptyEntries)
            Dim i As Integer
            ' Two slots are sized per attribute line, name then value. For example, three lines
            ' give indexes 0 to 5, with "CN=X" filling slot 0 with "CN" and slot 1 with "X".
            ReDim res.Issuer((NuevoNombre.Length * 2) - 1)
            i = 0
            For Each strOIDvalue As String In NuevoNombre
                Dim OIDValues() As String = strOIDvalue.Split(New Char() {"="c})
                res.Issuer(i) = OIDValues(0)
                res.Issuer(i + 1) = OIDValues(1)
                i += 2
            Next
            'Checo el nombre
            NuevoNombre = certX509.SubjectName.Decode(X509Certificates.X500DistinguishedNameFlags.DoNotUseQuotes Or X509Certificates.X500DistinguishedNameFlags.UseNewLines).Split(SEPARATOR, StringSplitOptions.RemoveEmptyEntries)
            ' Subject is filled in the same name/value layout as Issuer.
            ReDim res.Subject((NuevoNombre.Length * 2) - 1)
            i = 0
            For Each strOIDvalue As String In NuevoNombre
                Dim OIDValues() As String = strOIDvalue.Split(New Char() {"="c})
                res.Subject(i) = OIDValues(0)
                res.Subject(i + 1) = OIDValues(1)
                i += 2
            Next

            Return res


        Catch ex As Exception
            res.Status = 2 'error desconocido al checar
        End Try
        Return res

    End Function

    Public Sub TFChkCert(ByRef CertFileContent As Byte(), ByRef CertPassword As String, ByRef certB64encrypted As String, ByRef CertPasswordB64encrypted As String)

        ' As in CertificadoUpdate, the outputs are emptied first so that a failed load returns
        ' nothing usable.
        certB64encrypted = ""
        CertPasswordB64encrypted = ""
        Dim certX509 As X509Certificates.X509Certificate2
        Try
            ' The bytes are loaded together with the password, so a password-protected .pfx is
            ' opened and checked here, and a wrong password throws.
            certX509 = New X509Certificates.X509Certificate2(CertFileContent, CertPassword)
        Catch ex As Exception
            Throw New ApplicationException("Archivo .cer/.pfx no es valido. (" & ex.Message & ")", ex)
        End Try
        If certX509 Is Nothing Then Throw New ApplicationException("No se pudo abrir el archivo. Posible contraseña no válida")
        certB64encrypted = zenlenex.CFD.CFDBL.Encrypt(dataPassword, Convert.ToBase64String(CertFileContent))
        CertPasswordB64encrypted = zenlenex.CFD.CFDBL.Encrypt(dataPassword, CertPassword)

    End Sub



    Public Function TFCertText(ByVal TimbreFiscalCertB64encrypted As String, ByVal TimbreFiscalCertPasswordB64encrypted As String) As String

        'Ahora pasamos a mostrar los datos del certificado
        Dim CertSeparator() As String = New String(0) {Environment.NewLine}
        Dim sArray() As String
        Dim sHT As New StringBuilder
        Dim CertStringB64, CertPassword As String
        Dim certB8 As Byte()
        Dim certSS As Security.SecureString
        Dim certX509 As X509Certificates.X509Certificate2
        ' Any failure while decrypting, base64-decoding or copying the password returns an empty
        ' string rather than throwing.
        Try
            CertStringB64 = zenlenex.CFD.CFDBL.Decrypt(dataPassword, TimbreFiscalCertB64encrypted)
            CertPassword = zenlenex.CFD.CFDBL.Decrypt(dataPassword, TimbreFiscalCertPasswordB64encrypted)
            certB8 = Convert.FromBase64String(CertStringB64)
            certSS = New Security.SecureString
            For Each c As Char In CertPassword
                certSS.AppendChar(c)
            Next
        Catch ex As Exception
            Return sHT.ToString
        End Try

        ' Empty certificate bytes or an empty password also yield an empty string, so callers
        ' treat "" as "nothing to show".
        If certB8.Length = 0 Or certSS.Length = 0 Then
            Return sHT.ToString
        End If

        ' This call sits outside the Try, so a certificate that cannot be opened with the stored
        ' password raises to the caller.
        certX509 = New X509Certificates.X509Certificate2(certB8, certSS)

        Dim Today As DateTime = Now()
        If Today.Date > certX509.NotAfter Then sHT.Append("CERTIFICADO EXPIRADO" & vbNewLine)
        sHT.Append("Emitido para (Subject): " & vbNewLine)
        sArray = certX509.SubjectName.Decode(X509Certificates.X500DistinguishedNameFlags.DoNotUseQuotes Or X509Certificates.X500DistinguishedNameFlags.UseNewLines).Split(CertSeparator, StringSplitOptions.RemoveEmptyEntries)
        For Each strOIDvalue As String In sArray
            sHT.Append(strOIDvalue & vbNewLine)
        Next
        sHT.Append(vbNewLine)
        sHT.Append("Emitido por (Issuer): " & vbNewLine)
        sArray = certX509.IssuerName.Decode(X509Certificates.X500DistinguishedNameFlags.DoNotUseQuotes Or X509Certificates.X500DistinguishedNameFlags.UseNewLines).Split(CertSeparator, StringSplitOptions.RemoveEmptyEntries)
        For Each strOIDvalue As String In sArray
            sHT.Append(strOIDvalue & vbNewLine)
        Next
        sHT.Append(vbNewLine)
        sHT.Append("Número de Serie: " & certX509.SerialNumber & vbNewLine)
        ' MMM gives the month abbreviation of the current culture, so the text differs between
        ' locales.
        sHT.Append("Válido de: " & Format(certX509.NotBefore, "dd/MMM/yyyy") & " a " & _
                   Format(certX509.NotAfter, "dd/MMM/yyyy") & vbNewLine)
        Return sHT.ToString

    End Function



    Public Sub cfdConceptosSet(ByVal iCount As Integer, ByRef oCFD As zenlenex.CFD.Comprobante)

        ' ReDim without Preserve replaces the array, which drops any concepts already added; a
        ' count of zero or less leaves the existing array, possibly Nothing, unchanged.
        If iCount > 0 Then
            ReDim oCFD.Conceptos(iCount - 1)
        End If

    End Sub

    Public Sub cfdRegimenFiscalSet(ByVal iCount As Integer, ByRef oCFD As zenlenex.CFD.Comprobante)

        If iCount > 0 Then
            ReDim oCFD.Emisor.RegimenFiscal(iCount - 1)
        End If

    End Sub

    Public Sub cfdRegimenFiscalAdd(ByVal iIndex As Integer, ByVal oRegimenFiscal As zenlenex.CFD.ComprobanteEmisorRegimenFiscal, ByRef oCFD As zenlenex.CFD.Comprobante)

        ' cfdRegimenFiscalSet must run first, because reading Length on a Nothing array throws; an
        ' index out of range is silently ignored.
        If iIndex >= 0 And iIndex < oCFD.Emisor.RegimenFiscal.Length Then
            oCFD.Emisor.RegimenFiscal(iIndex) = oRegimenFiscal
        End If

    End Sub

    Public Sub cfdConceptosAdd(ByVal iIndex As Integer, ByVal oConcepto As zenlenex.CFD.ComprobanteConcepto, ByRef oCFD As zenlenex.CFD.Comprobante)

        ' An index outside 0 to Length-1 is ignored, so a concept added past the size chosen in
        ' cfdConceptosSet is lost without an error.
        If iIndex >= 0 And iIndex < oCFD.Conceptos.Length Then
            oCFD.Conceptos(iIndex) = oConcepto
        End If

    End Sub

    Public Function cfdConceptosGet(ByVal iIndex As Integer, ByRef oCFD As zenlenex.CFD.Comprobante) As zenlenex.CFD.ComprobanteConcepto

        If Not IsNothing(oCFD) Then
            If Not IsNothing(oCFD.Conceptos) Then
                If iIndex >= 0 And iIndex < oCFD.Conceptos.Length Then
                    Return oCFD.Conceptos(iIndex)
                End If
            Else
                Throw New ApplicationException("oCFD.Conceptos is nothing:" & iIndex)
            End If
        Else
            Throw New ApplicationException("oCFD is nothing:" & iIndex)
        End If
        ' Reached only for an out-of-range index. For example, index 3 with three concepts throws
        ' "No Object: 3 / 3".
        Throw New ApplicationException("No Object: " & iIndex & " / " & oCFD.Conceptos.Count)

    End Function
    Public Sub cfdImpuestosSet(ByRef oCFD As zenlenex.CFD.Comprobante)
        ' This call replaces any existing Impuestos object and must come before the Traslados and
        ' Retenciones Set calls, which dereference it.
        oCFD.Impuestos = New zenlenex.CFD.ComprobanteImpuestos
    End Sub
    Public Sub cfdImpTrasladosSet(ByVal iCount As Integer, ByRef oCFD As zenlenex.CFD.Comprobante)
        If iCount > 0 Then
            ' This follows the same rule as the other Set methods: the array is replaced only when
            ' the count is positive.
            ReDim oCFD.Impuestos.Traslados(iCount - 1)
        End If

    End Sub
    ''' <summary>
    ''' oCFD is passed ByVal here, but Comprobante is a reference type, so the caller's object still
    ''' receives the tax entry.
    ''' </summary>
    Public Sub cfdImpTrasladosAdd(ByVal iIndex As Integer, ByVal oImp As zenlenex.CFD.ComprobanteImpuestosTraslado, ByVal oCFD As zenlenex.CFD.Comprobante)
        If iIndex >= 0 And iIndex < oCFD.Impuestos.Traslados.Length Then
            oCFD.Impuestos.Traslados(iIndex) = oImp
        End If
    End Sub

    Public Sub cfdImpRetencionesSet(ByVal iCount As Integer, ByRef oCFD As zenlenex.CFD.Comprobante)
        If iCount > 0 Then
            ReDim oCFD.Impuestos.Retenciones(iCount - 1)
        End If
    End Sub

    ''' <summary>
    ''' This requires a prior cfdImpRetencionesSet call, and an index outside the sized array is
    ''' ignored.
    ''' </summary>
    Public Sub cfdImpRetencionesAdd(ByVal iIndex As Integer, ByVal oImp As zenlenex.CFD.ComprobanteImpuestosRetencion, ByVal oCFD As zenlenex.CFD.Comprobante)
        If iIndex >= 0 And iIndex < oCFD.Impuestos.Retenciones.Length Then
            oCFD.Impuestos.Retenciones(iIndex) = oImp
        End If
    End Sub
End Class
