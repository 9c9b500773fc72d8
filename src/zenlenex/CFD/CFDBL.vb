Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Serialization

Namespace zenlenex.CFD

''' <summary>
''' Encryption, private key decoding and generation of the sealed CFD/CFDI XML for wsCrypt4BL.
''' Strings that wsCrypt4BL stored are decrypted here under the same wsCrypt4BL.dataPassword.
''' </summary>
Public Class CFDBL

    Public Property TimbreFiscalURL As String
    Public Property TimbreFiscalCertB64encrypted As String
    Public Property TimbreFiscalCertPasswordB64encrypted As String

    ''' <summary>
    ''' AES with a key hashed from strKey and a random IV kept in front of the ciphertext. A block
    ''' of zeros goes before the data, so a wrong key is found when that block does not come back.
    ''' </summary>
    Public Shared Function Encrypt(ByVal strKey As String, ByVal strData As String) As String
        Using oAes As Aes = Aes.Create()
            oAes.Key = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(strKey))
            Dim data() As Byte = New Byte(15) {}.Concat(Encoding.UTF8.GetBytes(strData)).ToArray()
            Return Convert.ToBase64String(oAes.IV.Concat(oAes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length)).ToArray())
        End Using
    End Function

    ''' <summary>
    ''' An empty string decrypts to an empty string; a wrong key or text that is no such ciphertext
    ''' throws.
    ''' </summary>
    Public Shared Function Decrypt(ByVal strKey As String, ByVal strData As String) As String
        If strData.Length = 0 Then Return ""
        Dim b() As Byte = Convert.FromBase64String(strData)
        Using oAes As Aes = Aes.Create()
            oAes.Key = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(strKey))
            oAes.IV = b.Take(16).ToArray()
            Dim data() As Byte = oAes.CreateDecryptor().TransformFinalBlock(b, 16, b.Length - 16)
            If data.Length < 16 OrElse data.Take(16).Any(Function(x) x <> 0) Then Throw New CryptographicException("Llave de cifrado incorrecta")
            Return Encoding.UTF8.GetString(data, 16, data.Length - 16)
        End Using
    End Function

    ''' <summary>
    ''' Each pair of hex digits becomes the character of that code; "3330303031" gives "30001".
    ''' </summary>
    Public Shared Function Hex2ASCII(ByVal hex As String) As String
        Dim sb As New StringBuilder
        For i As Integer = 0 To hex.Length - 2 Step 2
            sb.Append(ChrW(Convert.ToInt32(hex.Substring(i, 2), 16)))
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Decodes a DER PKCS#8 EncryptedPrivateKeyInfo (.key file); Nothing when the data or the
    ''' password is wrong.
    ''' </summary>
    Public Function DecodeEncryptedPrivateKeyInfo(ByVal encpkcs8 As Byte(), ByVal secpswd As Security.SecureString) As RSACryptoServiceProvider
        Try
            Dim pswd() As Char = New Net.NetworkCredential("", secpswd).Password.ToCharArray()
            Dim oKey = CType(Org.BouncyCastle.Security.PrivateKeyFactory.DecryptKey(pswd, encpkcs8), Org.BouncyCastle.Crypto.Parameters.RsaPrivateCrtKeyParameters)
            Dim rsa As New RSACryptoServiceProvider
            rsa.ImportParameters(Org.BouncyCastle.Security.DotNetUtilities.ToRSAParameters(oKey))
            Return rsa
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Seals oCFD with the stored key: the cadena original goes into oCFD.Cadena and its SHA-1 RSA
    ''' signature into oCFD.sello. The XML is validated when XSDpath is given, and with ProveedorCFD
    ''' 1 it is stamped at TimbreFiscalURL and the TimbreFiscalDigital is added to Complemento.
    ''' </summary>
    Public Function CFDGenerar(ByVal ProveedorCFD As Integer, ByVal XSDpath As String, ByVal certB64encrypted As String, ByVal pkB64encrypted As String, ByVal PKPasswordB64encrypted As String, ByVal oCFD As Comprobante) As String
        Dim SecurePassword As New Security.SecureString
        For Each c As Char In Decrypt(wsCrypt4BL.dataPassword, PKPasswordB64encrypted)
            SecurePassword.AppendChar(c)
        Next
        Dim PrivateKey As RSACryptoServiceProvider = DecodeEncryptedPrivateKeyInfo(Convert.FromBase64String(Decrypt(wsCrypt4BL.dataPassword, pkB64encrypted)), SecurePassword)
        If IsNothing(PrivateKey) Then Throw New ApplicationException("Llave privada o contraseña de llave privada no son validos")

        Dim strXML As String = WriteXML(oCFD.GetCFDbase())
        oCFD.Cadena = CadenaOriginal(strXML)
        oCFD.sello = Convert.ToBase64String(PrivateKey.SignData(Encoding.UTF8.GetBytes(oCFD.Cadena), "SHA1"))
        strXML = WriteXML(oCFD.GetCFDbase())

        If XSDpath <> "" Then
            Dim oSettings As New Xml.XmlReaderSettings
            oSettings.Schemas.Add(Nothing, XSDpath)
            oSettings.ValidationType = Xml.ValidationType.Schema
            AddHandler oSettings.ValidationEventHandler, Sub(sender, e) Throw New ApplicationException(e.Message, e.Exception)
            Using oReader As Xml.XmlReader = Xml.XmlReader.Create(New IO.StringReader(strXML), oSettings)
                While oReader.Read()
                End While
            End Using
        End If

        If ProveedorCFD = 1 Then
            Dim oWS As New TimbreFiscalWS.TimbradoCFDI
            oWS.Url = TimbreFiscalURL
            oWS.ClientCertificates.Add(New X509Certificates.X509Certificate2(Convert.FromBase64String(Decrypt(wsCrypt4BL.dataPassword, TimbreFiscalCertB64encrypted)), Decrypt(wsCrypt4BL.dataPassword, TimbreFiscalCertPasswordB64encrypted)))
            Dim oReq As New TimbreFiscalWS.RequestTimbradoCFD
            oReq.Documento = New TimbreFiscalWS.DocumentoType
            oReq.Documento.archivo = Encoding.UTF8.GetBytes(strXML.Replace("encoding=""utf-16""", "encoding=""utf-8"""))
            oReq.Documento.tipo = TimbreFiscalWS.DocumentoTypeTipo.XML
            Dim oTFD As TimbreFiscalWS.TimbreFiscalDigital = oWS.timbradoCFD(oReq)
            Dim oDoc As New Xml.XmlDocument
            Dim ns As New XmlSerializerNamespaces
            ns.Add("tfd", "http://www.sat.gob.mx/TimbreFiscalDigital")
            Dim oSerializer As New XmlSerializer(GetType(TimbreFiscalWS.TimbreFiscalDigital))
            Using oWriter As Xml.XmlWriter = oDoc.CreateNavigator().AppendChild()
                oSerializer.Serialize(oWriter, oTFD, ns)
            End Using
            If IsNothing(oCFD.Complemento) Then oCFD.Complemento = New ComprobanteComplemento
            oCFD.Complemento.Any = If(oCFD.Complemento.Any, {}).Concat({oDoc.DocumentElement}).ToArray()
            strXML = WriteXML(oCFD.GetCFDbase())
        End If
        Return strXML
    End Function

    ''' <summary>
    ''' Writes the version's object with its namespace as the default one and xsi declared.
    ''' </summary>
    Private Function WriteXML(ByVal v As Object) As String
        Dim ns As New XmlSerializerNamespaces
        ns.Add("", CType(Attribute.GetCustomAttribute(v.GetType(), GetType(XmlRootAttribute)), XmlRootAttribute).Namespace)
        ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
        Dim sw As New IO.StringWriter
        Dim oSerializer As New XmlSerializer(v.GetType())
        oSerializer.Serialize(sw, v, ns)
        Return sw.ToString
    End Function

    ''' <summary>
    ''' "||", the attribute values of every element in document order joined by "|", then "||".
    ''' Values are trimmed with runs of white space made one; sello, noCertificado, certificado,
    ''' xsi:schemaLocation and everything under Addenda are left out.
    ''' </summary>
    Private Function CadenaOriginal(ByVal strXML As String) As String
        Dim oDoc As New Xml.XmlDocument
        oDoc.LoadXml(strXML)
        Dim valores As New List(Of String)
        For Each oNode As Xml.XmlElement In oDoc.SelectNodes("//*[not(ancestor-or-self::*[local-name()='Addenda'])]")
            For Each oAttr As Xml.XmlAttribute In oNode.Attributes
                If oAttr.NamespaceURI <> "http://www.w3.org/2000/xmlns/" AndAlso Not {"sello", "noCertificado", "certificado", "xsi:schemaLocation"}.Contains(oAttr.Name) Then
                    valores.Add(RegularExpressions.Regex.Replace(oAttr.Value.Trim(), "\s+", " "))
                End If
            Next
        Next
        Return "||" & String.Join("|", valores) & "||"
    End Function

End Class

End Namespace
