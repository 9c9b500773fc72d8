Imports wsCrypt4.zenlenex.CFDv32
Imports System.Reflection

Namespace zenlenex.CFD


Public Class Comprobante

    Public Property xsiSchemaLocation As String


    ''' <summary>
    ''' Backing field for version. It starts as an empty string, which matches none of the cases in
    ''' the setter or in GetCFDbase.
    ''' </summary>
    Private _version As String = ""
    Public Property version() As String
        Get
            Return _version
        End Get
        Set(ByVal value As String)
            _version = value

            ' The Select reads the value just stored. For a known version it creates a throwaway
            ' instance of that version's class only to read its default xsiSchemaLocation. Any
            ' other value leaves xsiSchemaLocation unchanged.
            Select Case version
                Case "3.2"
                    xsiSchemaLocation = New wsCrypt4.zenlenex.CFDv32.Comprobante().xsiSchemaLocation
                Case "2.2"
                    xsiSchemaLocation = New wsCrypt4.zenlenex.CFDv22.Comprobante().xsiSchemaLocation
                Case "3.0"
                    xsiSchemaLocation = New wsCrypt4.zenlenex.CFDv3.Comprobante().xsiSchemaLocation
                Case "2.0"
                    xsiSchemaLocation = New wsCrypt4.zenlenex.CFDv2.Comprobante().xsiSchemaLocation
            End Select
        End Set
    End Property

    Public Property Cadena As String = ""
    Public Property ImporteIEPS As Decimal = 0.0
    Public Property ImporteIVA As Object = 0
    Public Property RetencionIVA As Object = 0
    Public Property RetencionISR As Object = 0
    Public Property noCertificado As String
    Public Property certificado As String
    Public Property sello As String

    Public Property condicionesDePago As String
    Public Property folio As String
    Public Property serie As String
    Public Property serieSpecified As Boolean
    Public Property fecha As Date
    Public Property formaDePago As String
    Public Property tipoDeComprobante As ComprobanteTipoDeComprobante
    Public Property subTotal As Decimal
    Public Property descuento As Decimal
    Public Property total As Decimal

    Public Property Emisor As ComprobanteEmisor
    Public Property Receptor As ComprobanteReceptor
    Public Property Conceptos As ComprobanteConcepto()
    Public Property Impuestos As ComprobanteImpuestos
    Public Property Complemento As ComprobanteComplemento
    Public Property Addenda As ComprobanteAddenda  ' no va  implementar el sax de la addendad
    Public Property noAprobacion As String
    Public Property anoAprobacion As String


    Public Property Moneda As String  'c_Moneda Moneda
    Public Property TipoCambio As String  'x_double TipoCambio
    Public Property metodoDePago As String
    Public Property NumCtaPago As String
    Public Property LugarExpedicion As String


    ''' <summary>
    ''' Set version to one of the four known values before calling. Any other value throws an
    ''' ApplicationException that names it.
    ''' </summary>
    Public Function GetCFDbase() As Object

        Dim v As Object = Nothing

        Select Case version
            Case "3.2"
                v = New wsCrypt4.zenlenex.CFDv32.Comprobante
            Case "2.2"
                v = New wsCrypt4.zenlenex.CFDv22.Comprobante
            Case "3.0"
                v = New wsCrypt4.zenlenex.CFDv3.Comprobante
            Case "2.0"
                v = New wsCrypt4.zenlenex.CFDv2.Comprobante
            Case Else
                Throw New ApplicationException("Version de CFD no soportada: " & version)
        End Select

        ' Only properties with the same name on both classes are copied. Properties of the target
        ' that Me lacks keep the values the new instance gave them.
        CopyProps(Me, v)
        Return v

    End Function

    ''' <summary>
    ''' Fills Me from XML text without knowing its version in advance. It picks the serializer from
    ''' a short window of text after the version attribute and then copies the deserialized object's
    ''' properties into Me.
    ''' </summary>
    Public Sub SetFromCFDbase(strXML As String)
        Dim _idx As Integer
        Dim _serializer As Xml.Serialization.XmlSerializer = Nothing
        Dim _obj As Object = Nothing
        ' InStr is 1-based and returns 0 when the text is not found, so XML without "<Comprobante"
        ' leaves Me untouched. Searching for version= only after this point skips the version in
        ' the XML declaration.
        _idx = InStr(strXML, "<Comprobante")
        If _idx > 0 Then
            _idx = InStr(_idx + 1, strXML, "version=")
            If _idx > 0 Then
                ' InStr gives the 1-based position p of the letter v, and Substring is 0-based, so
                ' the window starts at "ersion=". For example, it checks 20 characters such as
                ' ersion="3.2" plus the text that follows. At least 20 characters must remain
                ' after p, or Substring throws.
                If strXML.Substring(_idx, 20).Contains("3.2") Then
                    _serializer = New Xml.Serialization.XmlSerializer(GetType(wsCrypt4.zenlenex.CFDv32.Comprobante))
                ElseIf strXML.Substring(_idx, 20).Contains("2.2") Then
                    _serializer = New Xml.Serialization.XmlSerializer(GetType(wsCrypt4.zenlenex.CFDv22.Comprobante))
                ElseIf strXML.Substring(_idx, 20).Contains("3.0") Then
                    _serializer = New Xml.Serialization.XmlSerializer(GetType(wsCrypt4.zenlenex.CFDv3.Comprobante))
                ElseIf strXML.Substring(_idx, 20).Contains("2.0") Then
                    _serializer = New Xml.Serialization.XmlSerializer(GetType(wsCrypt4.zenlenex.CFDv2.Comprobante))
                End If
                ' A version matching none of the four cases leaves the serializer as Nothing, and
                ' Me stays unchanged.
                If Not IsNothing(_serializer) Then
                    Dim _stringReader As New System.IO.StringReader(strXML)
                    Dim _xmlReader As New System.Xml.XmlTextReader(_stringReader)
                    ' With no resolver, external DTDs and entities referenced by the XML are not
                    ' fetched while reading.
                    _xmlReader.XmlResolver = Nothing
                    _obj = _serializer.Deserialize(_xmlReader)
                    _xmlReader.Close()
                    _stringReader.Close()
                    ' If the deserialized class has a writable version property, assigning it
                    ' through reflection runs the version setter above. That setter also resets
                    ' xsiSchemaLocation.
                    CopyProps(_obj, Me)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies values by property name, driven by the writable properties of the target. Source
    ''' properties that are missing or hold Nothing are skipped. Nested objects and arrays get new
    ''' instances of the target's own types, so both classes need public parameterless constructors.
    ''' </summary>
    Private Sub CopyProps(oFrom As Object, oTo As Object)

        Dim _flds As PropertyInfo()
        Dim _fld As PropertyInfo, _f As PropertyInfo
        Dim _n As String
        Dim _t As Type
        Dim _v As Object, _o As Object
        Dim _i, _ii As Integer
        Dim _item As Object, _child As Object
        _flds = oTo.GetType().GetProperties()
        For Each _fld In _flds
            If _fld.CanWrite = True Then
                _n = _fld.Name
                _t = _fld.PropertyType
                _f = oFrom.GetType().GetProperty(_n)
                If Not IsNothing(_f) Then
                    _v = _f.GetValue(oFrom, Nothing)
                    If Not IsNothing(_v) Then
                        ' The test is made on the source type, but the element type comes from the
                        ' target, so the target property must also be an array.
                        If _f.PropertyType.IsArray Then
                            'La propiedad es un array
                            _o = Array.CreateInstance(_t.GetElementType(), CType(_v, Array).Length)
                            'Si el array es de XmlElement se copia 1 a 1
                            If _t.GetElementType().Name = "XmlElement" Then
                                For _i = 0 To CType(_v, Array).Length - 1
                                    _o(_i) = _v.GetValue(_i)
                                Next
                            Else
                                ' Each element is built as the target's element type and filled
                                ' recursively. A Nothing element in the source would reach
                                ' CopyProps as oFrom and fail on GetType.
                                For _ii = 0 To CType(_v, Array).Length - 1
                                    _item = Activator.CreateInstance(_t.GetElementType())
                                    _o(_ii) = _item
                                    CopyProps(_v.GetValue(_ii), _item)
                                Next
                            End If
                            _fld.SetValue(oTo, _o, Nothing)
                        Else
                            ' A Decimal such as subTotal has TypeCode.Decimal and is assigned
                            ' directly, and an enum value is first converted to the target's enum
                            ' type. An Emisor object has TypeCode.Object, so a new instance of
                            ' the target property's type is created, attached, and then filled
                            ' recursively.
                            If Not Convert.GetTypeCode(_v) = TypeCode.Object Then
                                _fld.SetValue(oTo, If(_t.IsEnum, [Enum].ToObject(_t, _v), _v), Nothing)
                            Else

                                _child = Activator.CreateInstance(_t)
                                _fld.SetValue(oTo, _child, Nothing)

                                CopyProps(_v, _child)
                            End If
                        End If
                    End If
                End If
            End If
        Next

    End Sub

End Class

End Namespace
