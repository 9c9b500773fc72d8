''' <summary>
''' The three GUID constants fix the COM identity of the class, its interface and its events, so
''' changing them breaks clients registered against the old values.
''' </summary>
<ComClass(CCertificado.ClassId, CCertificado.InterfaceId, CCertificado.EventsId)> _
Public Class CCertificado

    Public Const ClassId As String = "de7c648d-36e9-4061-bd74-70b005b81264"
    Public Const InterfaceId As String = "e91ef637-48c3-442b-a813-4b8f8f22dc55"
    Public Const EventsId As String = "90ba8a45-84c9-4cc0-bc97-6d17d696d093"

    ''' <summary>
    ''' Issuer and Subject start as Nothing. Their getters return the stored array itself, so a
    ''' caller's changes to its elements show up in this object.
    ''' </summary>
    Private mIssuer() As String
    Private mSubject() As String
    Private mSerialNumber As String = ""
    Private mNotAfter As Date = #1/1/1970# ' Fecha de vencimiento del certificado
    Private mNotBefore As Date = #1/1/1970#  ' Fecha de vigencia del certificado
    Private mStatusText As String = ""
    Private mcertB64 As String = ""
    ''' <summary>
    ''' Status starts at 4, so a new object reports the "not provided" message until Status is set.
    ''' </summary>
    Private mStatus As Integer = 4

    Public Property Issuer() As String()
        Get
            Return mIssuer
        End Get
        Set(ByVal Value As String())
            mIssuer = Value
        End Set
    End Property

    Public Property Subject() As String()
        Get
            Return mSubject
        End Get
        Set(ByVal Value As String())
            mSubject = Value
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            Return mSerialNumber
        End Get
        Set(ByVal Value As String)
            mSerialNumber = Value
        End Set
    End Property

    Public Property NotAfter() As Date
        Get
            Return mNotAfter
        End Get
        Set(ByVal Value As Date)
            mNotAfter = Value
        End Set
    End Property

    Public Property NotBefore() As Date
        Get
            Return mNotBefore
        End Get
        Set(ByVal Value As Date)
            mNotBefore = Value
        End Set
    End Property

    Public Property StatusText() As String
        Get
            ' Any non-empty text set through StatusText overrides the status-based message, and
            ' setting Status later does not change what is returned. To get the message for Status
            ' again, set StatusText to an empty string. For example, with Status 6 and no text
            ' set, the getter returns the expiry message.
            If mStatusText.Length > 0 Then Return mStatusText
            Select Case mStatus
                Case 1 : Return "En Proceso de Validacion"
                Case 2 : Return "Certificado no es valido"
                Case 3 : Return "Llave privada o contraseña de llave privada no son validos "
                Case 4 : Return "No ha sido proporcionado"
                Case 5 : Return "Falta Información de Razon Social"
                Case 6 : Return "El certifiado ha expirado."
                Case 7 : Return "No hay folios disponibles."
                ' Codes outside 1 to 7, such as 0 or 8, give an empty string.
                Case Else : Return ""
            End Select
        End Get
        Set(ByVal Value As String)
            mStatusText = Value
        End Set
    End Property

    Public Property certB64() As String
        Get
            Return mcertB64
        End Get
        Set(ByVal Value As String)
            mcertB64 = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return mStatus
        End Get
        Set(ByVal Value As Integer)
            ' There is no range check, so any Integer is stored, and values outside 1 to 7 read
            ' back through StatusText as an empty string.
            mStatus = Value
        End Set
    End Property

End Class
